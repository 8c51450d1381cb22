' Holds the state and controls of a tray-icon window that shows the month, day of week and date of
' month as five notification-area icons, and that sets the desktop wallpaper and runs a wallpaper
' slideshow through the Win32 SystemParametersInfo call. Field initializers fill in values at
' construction: the start time, the OS description, the account file path and the uptime text
' pattern. The constructor then builds the controls. Dispose releases the component container and
' then each tray icon one by one.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    Public CDSSLIB As New ZALDEMEX_ClassLibrary.ZALDEMEX_Libary ''New Library Class

#Region "Control Declarations"
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'declarations
    ' Declare variables
    Private sFileName As String = Nothing
    Private nLastIndex As Int32
    'variables for saving the font set by the user
    Private sFontName As String
    Private fFontSize As Single
    Private bFontBold As Boolean
    Private bFontItalic As Boolean
    Private bIgnored As Boolean = True
    Friend WithEvents cboTrayIconColors As System.Windows.Forms.ComboBox
    Friend WithEvents lblTrayICOColors As System.Windows.Forms.Label

    Dim bLoading As Boolean = True 'is form loading ?
    Dim arlCategoryList As New ArrayList ''Initialize new arraylist
    Private arrImageList() As String
    Private lWPICount As Long
    Private lWPInterval As Long
    Private lWallpaperPointer As Long
    Dim sWindDir As String = Nothing 'windows directory
    Dim sSysDir As String = Nothing 'system32 dir
    Dim sSysTimeUp As String
    ''' <summary>
    ''' Pattern for String.Format, with {0} to {3} filled by days, hours, minutes and seconds. Given
    ''' 1, 2, 3, 4 it yields "Windows has been running for 1 days 2 hrs 3 mins 4 secs". The wording
    ''' does not change for singular values.
    ''' </summary>
    Dim sTime As String = "Windows has been running for {0} days {1} hrs {2} mins {3} secs"
    ''' <summary>
    ''' Set once, when the form instance is constructed, so it records when this form was created
    ''' rather than when Windows started.
    ''' </summary>
    Dim dtStartDate As Date = Now()
    '*******************************************''
    '49 media days limit calc stuff
    Dim sRegDate As String = Nothing, nNumDaysLeft As Int32 = Nothing, b64bit As Boolean = Nothing
    Dim regVersion As Microsoft.Win32.RegistryKey
    ''' <summary>
    ''' Declared As Object but holds the OperatingSystem value from Environment.OSVersion. ToString
    ''' on it gives the platform name followed by the version numbers, and the result is taken once
    ''' at construction.
    ''' </summary>
    Dim sOSVersion As Object = Environment.OSVersion
    Dim sOS As String = sOSVersion.ToString()
    '****************************************''
    Friend WithEvents btnSlideShow As System.Windows.Forms.Button
    Friend WithEvents cboSlideShowInterval As System.Windows.Forms.ComboBox
    Friend WithEvents lblSlideShowInterval As System.Windows.Forms.Label
    Public WithEvents TimerSlideShow As System.Windows.Forms.Timer
    Dim dtWP As Date = Now()
    Dim lWCSeconds As Int64
    Dim bSlideShow As Boolean
    Dim sLine As String, sBatFile As String, sWinLastStartTime As String
    Dim nCurMonth As Int32, nCurDayOfWeek As Int32, nCurDate As Int32
    Dim TRUECLOSED As Boolean
    Friend WithEvents cboPCType As System.Windows.Forms.ComboBox
    Friend WithEvents aTimerDateTime As System.Windows.Forms.Timer
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboResizeMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblImageProperties As System.Windows.Forms.Label
    Friend WithEvents btnDeleteFile As System.Windows.Forms.Button
    Dim bWriteAcess As Boolean = True, bRecursive As Boolean = False, bClick As Boolean
    ' end declaration
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Friend WithEvents chkPasswordRequired As System.Windows.Forms.CheckBox
    Friend WithEvents mnuSecurity As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSetPassword As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem24 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem25 As System.Windows.Forms.MenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Button3 As System.Windows.Forms.Button

    ''' <summary>
    ''' Standard SystemParametersInfo action code for setting the desktop wallpaper; the image path
    ''' travels in lpvParam.
    ''' </summary>
    Const SPI_SETDESKWALLPAPER As Integer = 20
    ''' <summary>
    ''' Flag that writes the new setting to the user profile so it persists; combined with the next
    ''' flag by Or, the fuWinIni value is 3.
    ''' </summary>
    Const SPIF_UPDATEINIFILE As Integer = 1
    ''' <summary>
    ''' Flag that broadcasts the setting change to top-level windows so they pick up the new
    ''' wallpaper at once.
    ''' </summary>
    Const SPIF_SENDWININICHANGE As Integer = 2

    ''' <summary>
    ''' Auto lets the marshaller choose the Unicode entry point on NT-based Windows, so the
    ''' wallpaper path string is passed without conversion loss. The Integer result is nonzero on
    ''' success.
    ''' </summary>
    Private Declare Auto Function SystemParametersInfo Lib "user32.dll" ( _
      ByVal uAction As Integer, _
      ByVal uParam As Integer, _
      ByVal lpvParam As String, _
      ByVal fuWinIni As Integer) As Integer
    Friend WithEvents MenuItem26 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem27 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem28 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem29 As System.Windows.Forms.MenuItem

    ''''''''''''''''''''''''''''''''''''''''''''''''
    Private nTicks As Double
    Private nDays As Integer
    Private nHours As Integer
    Private nMin As Integer
    Private nSec As Integer
    Private TimeUp As String
    Dim bRestart As Boolean = False
    Private bm As Bitmap

    ''' <summary>
    ''' Built once, when the field is initialized, from modGeneral.sAppPath. A later change to
    ''' sAppPath does not move this path. With sAppPath "C:\App" the value is "C:\App\Accounts.dat",
    ''' and a trailing backslash in sAppPath would give a doubled separator.
    ''' </summary>
    Dim sAccountFile As String = modGeneral.sAppPath & "\" & "Accounts.dat"

    ''' <summary>
    ''' Windows message number 17, sent to top-level windows when the user session is ending. It is
    ''' Shared, so one value serves every Form1 instance.
    ''' </summary>
    Private Shared WM_QUERYENDSESSION As Integer = &H11

    ''' <summary>
    ''' Shared flag, so a shutdown noted by any Form1 instance is seen by all of them; it starts
    ''' False.
    ''' </summary>
    Private Shared systemShutdown As Boolean = False

#End Region

    Public Sub New()
        ' In Visual Basic the field initializers above run right after MyBase.New and before
        ' InitializeComponent. Values such as dtStartDate and sAccountFile therefore exist before
        ' any control is created.
        MyBase.New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only for an explicit Dispose call, not for finalization. Managed
        ' objects such as the container and tray icons are touched only in that case.
        If disposing Then
            ' components stays Nothing when the designer created no container-held components,
            ' hence the check before disposing it.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            ' Mono keeps no NotifyIcon in the container it is made with, so the tray icons go here.
            For Each nfi As NotifyIcon In New NotifyIcon() {nfiMonth, nfiDayOfWeek, nfiDateOfMonth, nfiExplorer, nfiDOS}
                ' Disposing a NotifyIcon removes its icon from the notification area. Without
                ' this, the five icons could stay visible after the form is gone.
                nfi.Dispose()
            Next
        End If
        ' Called last and whatever the value of disposing, so the base form frees its own handle
        ' after the tray icons are already gone.
        MyBase.Dispose(disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnFonts As System.Windows.Forms.Button
    Friend WithEvents lblForeColor As System.Windows.Forms.Label
    Friend WithEvents lblBackColor As System.Windows.Forms.Label
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
#Region " Windows Form Designer generated code "

    Friend WithEvents btnSetWallPaper As System.Windows.Forms.Button
    Friend WithEvents cboWallpaperInterval As System.Windows.Forms.ComboBox
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem17 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem19 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem20 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem21 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem22 As System.Windows.Forms.MenuItem
    Friend WithEvents lstWallPapers As System.Windows.Forms.ListBox
    Friend WithEvents btnSelectFolder As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents MenuItem23 As System.Windows.Forms.MenuItem
    Friend WithEvents chkAllowMultiplePreviewImages As System.Windows.Forms.CheckBox
    Friend WithEvents lstCategories As System.Windows.Forms.ListBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents lblWallpaperCategories As System.Windows.Forms.Label
    Friend WithEvents btnClearCategories As System.Windows.Forms.Button
    Friend WithEvents chkAllowDuplicateWallpapers As System.Windows.Forms.CheckBox

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblDayOfWeek As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblMonth As System.Windows.Forms.Label
    Friend WithEvents cboDay As System.Windows.Forms.ComboBox
    Friend WithEvents cboDate As System.Windows.Forms.ComboBox
    Friend WithEvents cboMonth As System.Windows.Forms.ComboBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' One of the five tray icons listed in the array in Dispose. A new tray icon field must also
    ''' be added to that array, or it will not be released with the form.
    ''' </summary>
    Friend WithEvents nfiDateOfMonth As System.Windows.Forms.NotifyIcon
    Friend WithEvents ctmPopUp As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents nfiDayOfWeek As System.Windows.Forms.NotifyIcon
    Friend WithEvents nfiMonth As System.Windows.Forms.NotifyIcon
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnRemoveImages As System.Windows.Forms.Button
    Friend WithEvents btnClearWallpapersList As System.Windows.Forms.Button
    Friend WithEvents nfiExplorer As System.Windows.Forms.NotifyIcon
    ''' <summary>
    ''' Last of the five NotifyIcon fields, all of which are released together in Dispose.
    ''' </summary>
    Friend WithEvents nfiDOS As System.Windows.Forms.NotifyIcon
    Friend WithEvents btnSelectImages As System.Windows.Forms.Button
    Friend WithEvents lblDesktopWallPapers As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar

#End Region

    Friend WithEvents Panel2 As System.Windows.Forms.Panel

End Class
