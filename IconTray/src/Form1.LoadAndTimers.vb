Option Explicit On

Imports System.IO
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports CDSSLIB

Imports System.ComponentModel

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' TRUECLOSED must be set before Close, because Form1_Closing cancels any close without it and
    ''' only hides the form. This is the menu path that really ends the program and saves the
    ''' settings.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        TRUECLOSED = True
        Me.Close()
    End Sub
#Region " Form_Load "
    ''' <summary>
    ''' The form stays hidden while it loads. The order of steps matters: the trial check, then the
    ''' write test, then LoadConfig before any hshAppSettings read, then cboPCType before
    ''' GetLastStartTime, then cboTrayIconColors before SetDate, and LoadWallPapers only after
    ''' LoadConfig has selected a category.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Visible = False
        sProgramName = "Icon Tray"
        sVersion = "11.01"
        ' REGCODE names the registry key opened below.
        REGCODE = "1011yartnoci"

        Me.Text = sProgramName & " " & sVersion
        sProductURL = "www.vendor-site.example/icontray.html"

        ' Define Several System Directories
        sWindDir = Environment.GetEnvironmentVariable("windir")
        sSysDir = Environment.SystemDirectory ' System Directory On Win 2000,XP / Win 98 SE
        sConfigFile = Application.StartupPath & "\IconTray.cfg"
        sCategories = Application.StartupPath & "\Categories.dat"

        ' Today's month, weekday and day are kept so aTimerDateTime_Tick can tell when the date
        ' has changed.
        nCurMonth = Date.Today.Month
        nCurDayOfWeek = CType(Date.Today.DayOfWeek, Integer)
        nCurDate = Date.Today.Day
        ' 2 - 9 - 2012
        ' 4.82 Registry
        regVersion = Registry.CurrentUser.OpenSubKey("SOFTWARE\\" & REGCODE & ".reg", True)
        ' On a first run the key is created with FR set to the current time and DR set to "?".
        ' This branch leaves sFirstRun unread, and the first-run test below relies on that.
        If regVersion Is Nothing Then
            regVersion = Registry.CurrentUser.CreateSubKey("SOFTWARE\\" & _
                REGCODE & ".reg")
            ' SetValue(Valuename, Value)
            regVersion.SetValue("FR", Date.Now.ToString)
            'REG_SZ FirstRun + Date 
            regVersion.SetValue("DR", "?")
            'Registration Date 
            regVersion.Close()
        Else
            ' A missing value comes back as the default 0, which CStr turns into "0".
            sFirstRun = CStr(regVersion.GetValue("FR", 0))
            'FirstRun
            ' 1/11/2014
            sRegDate = CStr(regVersion.GetValue("DR", 0)) 'Null OR Date
            regVersion.Close()
        End If
        ' Access is tested by creating and writing a small file in the program folder. Settings
        ' and wallpaper lists are stored in that folder.
        Dim sTestFile As String
        sTestFile = Application.StartupPath & "\test.dat"
        Dim tw As StreamWriter
        Try
            tw = File.CreateText(sTestFile)
            tw.WriteLine("test write")
            tw.Close()
            tw.Dispose()
            tw = Nothing
        Catch excA As Exception
            MessageBox.Show("This user's account does not have write access to the folder " & """" & Application.StartupPath & "." & """" & vbCrLf & vbCrLf & "Please contact your system administrator to request write access to this folder.", "ERROR!")
            TRUECLOSED = True
            bWriteAcess = False
            Me.Close()
        End Try
        ' File.Delete raises no error when the file was never created.
        File.Delete(sTestFile)
        ' There are three cases. With no first-run value, the trial starts at 30 days and the
        ' default settings are loaded. With DR still "?", the trial is running. Any other DR value
        ' counts as registered.
        If sFirstRun = Nothing Then
            nNumDaysLeft = 30
            InitializeAllSettings()
        ElseIf sRegDate = "?" Then
            Dim dtDate1 As Date = Convert.ToDateTime(sFirstRun)
            Dim dtDate2 As Date = Date.Now
            Dim dtDate3 As TimeSpan = dtDate2 - dtDate1
            ' TimeSpan.Days counts whole days, so the trial ends only after more than 30. For
            ' example, 30 days and 5 hours gives 30, which still takes the Else branch and shows 0
            ' days.
            If dtDate3.Days > 30 Then
                Dim sRegCode As String
                sRegCode = InputBox("Trial period has expired. Enter registration code:", _
                   sProgramName & " " & sVersion)
                ' InputBox returns an empty string when the user cancels, so cancelling closes the
                ' program the same way as a blank entry.
                If sRegCode = Nothing Or sRegCode = "" Then
                    TRUECLOSED = True
                    bWriteAcess = False
                    Me.Close()
                ElseIf sRegCode = REGCODE Then
                    SaveRegFile()
                    bRegister = True
                Else
                    TRUECLOSED = True
                    bWriteAcess = False
                    Me.Close()
                End If
            Else
                ' For example, a first run 12 days ago leaves 30 - 12 = 18 days.
                nNumDaysLeft = 30 - dtDate3.Days
                MessageBox.Show(nNumDaysLeft.ToString & " days remained.", _
                   sProgramName & " " & sVersion, _
                   MessageBoxButtons.OK, _
                   MessageBoxIcon.Exclamation, _
                   MessageBoxDefaultButton.Button1)
                bRegister = False
            End If
        Else
            bRegister = True
        End If
        ' A trailing separator is ensured because later paths are built by appending directly,
        ' such as sAppPath & "Icons".
        sAppPath = Application.StartupPath
        If sAppPath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString) = False Then
            sAppPath = sAppPath & System.IO.Path.DirectorySeparatorChar
        End If

        LoadConfig()

        ' CType of a missing setting gives False, so Windows Explorer is the fallback.
        MenuItem29.Checked = CType(hshAppSettings("Settings_UseTurboBrowser"), Boolean)

        nfiExplorer.Text = CStr(IIf(MenuItem29.Checked = True, _
            "Turbo Browser", "Windows Explorer"))

        ' cboPCType must be set here, before GetLastStartTime, because that index chooses which
        ' batch file runs.
        cboSlideShowInterval.SelectedIndex = CInt(hshAppSettings("Settings_SlideShowInterval"))
        cboPCType.SelectedIndex = CInt(hshAppSettings("Settings_PCType"))

        GetLastStartTime()
        Dim tsUpTime As TimeSpan = GetSystemUpTime()
        ' sTime receives days, hours, minutes and seconds as its placeholders 0 to 3.
        sSysTimeUp = String.Format(sTime, tsUpTime.Days, tsUpTime.Hours, _
            tsUpTime.Minutes, tsUpTime.Seconds)

        nfiMonth.Text = sWinLastStartTime
        ' Colours are stored as ARGB integers in string form. For example, "-1" gives opaque
        ' white.
        If Not hshAppSettings("Settings_BackColor") = Nothing Then lblBackColor.BackColor = _
            Color.FromArgb(CInt(hshAppSettings("Settings_BackColor")))
        If Not hshAppSettings("Settings_ForeColor") = Nothing Then lblForeColor.BackColor = _
            Color.FromArgb(CInt(hshAppSettings("Settings_ForeColor")))
        sFontName = CType(hshAppSettings("Settings_FontName"), String)
        ' Convert returns 0 or False for a missing value. SetFonts then replaces a 0 size with 10
        ' and a missing name with Arial.
        fFontSize = Convert.ToSingle(hshAppSettings("Settings_FontSize"))
        bFontBold = Convert.ToBoolean(hshAppSettings("Settings_FontBold"))
        bFontItalic = Convert.ToBoolean(hshAppSettings("Settings_FontItalic"))

        lstWallPapers.BackColor = lblBackColor.BackColor
        lstWallPapers.ForeColor = lblForeColor.BackColor
        SetFonts()

        ' Each item pairs its text with an interval in milliseconds, and the saved setting is the
        ' item's position. Index 0 disables changes. Index 1, At Midnight, is handled by the date
        ' check in aTimerDateTime_Tick rather than by elapsed time, even though it shares
        ' 86,400,000 ms with Once A Day.
        With cboWallpaperInterval
            .Items.Add(New Mylist("Disable Auto Wallpaper", -1))
            .Items.Add(New Mylist("At Midnight", 86400000))
            .Items.Add(New Mylist("Every 5 seconds", 5000))
            .Items.Add(New Mylist("Every 10 seconds", 10000))
            .Items.Add(New Mylist("Every 20 seconds", 20000))
            .Items.Add(New Mylist("Every 30 seconds", 30000))
            .Items.Add(New Mylist("Every 45 seconds", 45000))
            .Items.Add(New Mylist("Every Minute", 60000))
            .Items.Add(New Mylist("Every 5 Minutes", 300000))
            .Items.Add(New Mylist("Every 15 Minutes", 900000))
            .Items.Add(New Mylist("Every 30 Minutes", 1800000))
            .Items.Add(New Mylist("Every 45 Minutes", 2700000))
            .Items.Add(New Mylist("Every Hour", 3600000))
            .Items.Add(New Mylist("Every 2 Hours", 7200000))
            .Items.Add(New Mylist("Every 3 Hours", 10800000))
            .Items.Add(New Mylist("Every 6 Hours", 21600000))
            .Items.Add(New Mylist("Every 12 Hours", 43200000))
            .Items.Add(New Mylist("Every 18 Hours", 64800000))
            .Items.Add(New Mylist("Once A Day", 86400000))

            ' With no saved interval, index 12, Every Hour, is selected.
            If hshAppSettings("Settings_WallPaperInterval") Is Nothing Then
                .SelectedIndex = 12
            Else
                .SelectedIndex = Convert.ToInt32(hshAppSettings("Settings_WallPaperInterval"))
            End If
        End With
        ' Convert.ToInt32 of a missing setting gives 0.
        Dim nIndex As Integer = Convert.ToInt32(hshAppSettings("Settings_ResizeModeIndex"))
        ' 2013.02.03
        With cboResizeMode
            .Items.Add(New Mylist("Keep Original Image Size", 0))
            .Items.Add(New Mylist("Fit Image To Screen", 1))

            ' A saved index past the end selects the last mode. For example, a saved 5 with two
            ' items selects index 1.
            If nIndex >= cboResizeMode.Items.Count Then
                .SelectedIndex = cboResizeMode.Items.Count - 1
            Else
                .SelectedIndex = Convert.ToInt32(hshAppSettings("Settings_ResizeModeIndex"))
            End If
        End With

        Me.chkAllowMultiplePreviewImages.Checked = CType(hshAppSettings("Settings_AllowMultiplePreviewImages"), Boolean)
        Me.chkAllowDuplicateWallpapers.Checked = CType(hshAppSettings("Settings_AllowDuplicateWallpapers"), Boolean)

        Dim sTest As String
        ' The box is checked only when a stored master password decrypts to something other than
        ' "none", the value that means no password is set.
        If File.Exists(sAccountFile) Then
            sTest = CDSSLIB.DECRYPT(sGetMasterPassword())
        Else
            sTest = "none"
        End If
        If sTest = "none" Then
            Me.chkPasswordRequired.Checked = False
        Else
            Me.chkPasswordRequired.Checked = True
        End If
        ' bClick is held False while the lists below are filled by code.
        bClick = False

        ' Each subfolder of Icons is one colour set. Only the folder name is shown, so
        ' "...\Icons\Blue" shows as "Blue". The saved index selects a folder by its position in
        ' this list.
        Dim sFolderItems() As String = Directory.GetDirectories(sAppPath & "Icons")
        Dim sFItem As String

        For Each sFItem In sFolderItems
            cboTrayIconColors.Items.Add(sFItem.Substring(sFItem.LastIndexOf(Path.DirectorySeparatorChar) + 1))
        Next
        If hshAppSettings("Settings_TrayICOColorIndex") = Nothing Then
            cboTrayIconColors.SelectedIndex = 0
        Else
            cboTrayIconColors.SelectedIndex = CInt(hshAppSettings("Settings_TrayICOColorIndex"))
        End If

        ' SetDate needs the colour selection made just above. ComboBoxesIndex and IconPositions
        ' both read the saved slot settings.
        SetDate()
        ComboBoxesIndex()
        IconPositions()

        Dim sTopPos As String = CStr(hshAppSettings("Settings_WindowsTop"))
        Dim sLeft As String = CStr(hshAppSettings("Settings_WindowsLeft"))

        ' An empty or negative saved position puts the window at 0 on that axis.
        If sTopPos = "" OrElse sTopPos.StartsWith("-") Then
            Me.Top = 0
        Else
            Me.Top = Convert.ToInt16(sTopPos)
        End If

        If sLeft = "" OrElse sLeft.StartsWith("-") Then
            Me.Left = 0
        Else
            Me.Left = Convert.ToInt16(sLeft)
        End If
        ' The list is cleared first because UpdateImages only appends.
        lstWallPapers.Items.Clear()
        LoadWallPapers()
        If lstWallPapers.Items.Count > 0 Then
            ' The selected item is the one UpdateImages chose from the saved pointer. The label
            ' reads like "[1920 x 1080] (size) {created}". The Bitmap is disposed once its size
            ' has been read.
            Dim sFilePath As String = lstWallPapers.SelectedItems(0).ToString
            If File.Exists(sFilePath) Then
                Dim fiWallpaper As FileInfo = New FileInfo(lstWallPapers.SelectedItems(0).ToString)
                Dim lFileSize As Long = fiWallpaper.Length
                Dim dtfilecreated As DateTime = fiWallpaper.CreationTime

                Dim bmImage As Bitmap = New Bitmap(lstWallPapers.SelectedItems(0).ToString)
                lblImageProperties.Text = "[" & bmImage.Width.ToString & " x " & _
                    bmImage.Height.ToString & "] (" & _
                    sGetFileSize(lFileSize) & ") {" & dtfilecreated & "}"

                bmImage.Dispose()
            Else
                MessageBox.Show("""" & sFilePath & """" & " not exists!", "WARNING!")
            End If
        End If

        ' lWPInterval is in milliseconds and is shown in seconds. For example, 300000 shows as
        ' 300.
        ToolStripStatusLabel1.Text = "[lWPInterval=" & (0.001 * lWPInterval).ToString("#,###") & "] [Last Tick=" & DateTime.Now & "] [dtWP=" & dtWP & "]"

        ' These flags are reset only at the end, so the event handlers behave normally once
        ' loading is done.
        bLoading = False
        bIgnored = False
        bClick = True

        Me.Visible = True
    End Sub
#End Region

#Region " aTimerDateTime_Tick "
    ''' <summary>
    ''' lWCSeconds is the number of seconds since dtWP, which TimerSetWallPaper sets on each change.
    ''' For example, with lWPInterval at 300000, a change is due once 300 seconds have passed. The
    ''' reset to Now inside TimerSetWallPaper restarts that count.
    ''' </summary>
    Private Sub aTimerDateTime_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles aTimerDateTime.Tick
        lWCSeconds = DateDiff("s", dtWP, Now)
        ToolStripStatusLabel1.Text = "[nDoW=" & nCurDayOfWeek & "] [nMo=" & _
            CStr(nCurMonth) & " [nDt=" & _
            CStr(nCurDate) & "] [lWCSeconds=" & _
            lWCSeconds.ToString("#,###") & "] [lWPInterval=" & _
            (0.001 * lWPInterval).ToString("#,###") & "] [Last Tick=" & DateTime.Now & "] [dtWP=" & dtWP & "]"

        ' Comparing all three parts catches every new day, including a change of month.
        If Date.Today.Month <> nCurMonth Or _
         Date.Today.DayOfWeek <> nCurDayOfWeek Or _
         Date.Today.Day <> nCurDate Then
            SetDate()
            ' 1/11/2014
            If cboWallpaperInterval.SelectedIndex = 1 Then
                TimerSetWallPaper()
            End If
        End If

        ' The elapsed-time check is skipped for index 0, disabled. For index 1 it never changes
        ' the wallpaper.
        If hshAppSettings("Settings_WallPaperInterval") <> 0 Then
            If lWCSeconds >= (0.001 * lWPInterval) Then
                If hshAppSettings("Settings_WallPaperInterval") <> 1 Then
                    TimerSetWallPaper()
                End If
                lWCSeconds = 0
            End If
        End If
    End Sub
#End Region

#Region " TimerSlideShow_Tick "
    ''' <summary>
    ''' The image window from the previous tick is closed first. A cancelled show stops the timer
    ''' and restores the selection to lSSIndex, with bSlideShow True only while that selection is
    ''' set. Otherwise SlideShow shows the next image.
    ''' </summary>
    Private Sub TimerSlideShow_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerSlideShow.Tick
        ' Neither is set yet when the show began at a missing wallpaper.
        If Not DisplayImage Is Nothing Then DisplayImage.Close()
        If bSSCancel = True Then
            TimerSlideShow.Enabled = False
            bSlideShow = True
            lstWallPapers.SelectedIndex = lSSIndex
            If Not bm Is Nothing Then bm.Dispose()
            bSlideShow = False
        Else
            SlideShow()
        End If
    End Sub
#End Region

#Region " GetSystemUpTime "
    ' Procedure Uptime
    Public Function GetSystemUpTime() As TimeSpan
        ' The first NextValue of this counter returns 0, so a second read is needed to get the
        ' real uptime. For example, 93784 seconds gives 1 day, 2 hours, 3 minutes and 4 seconds.
        Using PC As New Diagnostics.PerformanceCounter( _
        "System", "System Up Time")

            PC.NextValue()

            ' Returns # of days, hours, minutes, seconds,  
            ' milliseconds the system has been running. 
            Return TimeSpan.FromSeconds(PC.NextValue())
        End Using
    End Function
#End Region

#Region " GetLastStartTime "
    ' Updated 1/08/2014 sysstat batch file: get last session date and time
    Private Sub GetLastStartTime()
        ' Index 0 of cboPCType runs sysstat-w.bat and any other index runs sysstat-s.bat. Both are
        ' expected to write sysstat.txt. End stops the whole program at once.
        Dim oProcess As Process
        Dim sr As StreamReader
        If cboPCType.SelectedIndex = 0 Then
            sBatFile = sAppPath & "sysstat-w.bat"
        Else
            sBatFile = sAppPath & "sysstat-s.bat"
        End If
        If Not File.Exists(sBatFile) Then
            MessageBox.Show("""" & sBatFile & """" & " does not exist!", "ERROR", MessageBoxButtons.OK)
            End
        End If

        oProcess = New Process()
        oProcess.StartInfo.FileName = sBatFile
        oProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden ' or ProcessWindowStyle.Maximized, ProcessWindowStyle.Minimized
        oProcess.Start()
        ' WaitForExit makes sure the batch file has finished writing sysstat.txt before it is
        ' read.
        oProcess.WaitForExit()
        sFileName = sAppPath & "sysstat.txt"
        If Not File.Exists(sFileName) Then
            MessageBox.Show("""" & sFileName & """" & " does not exist!", "ERROR", MessageBoxButtons.OK)
            End
        End If
        sr = Nothing
        Try
            sr = File.OpenText(sFileName)
            sLine = sr.ReadLine()
            sLine = sr.ReadLine()
            sLine = sr.ReadLine()
            sLine = sr.ReadLine()
            ' The fourth line is used from character 17 onward. A file with fewer lines, or a
            ' fourth line shorter than 17 characters, throws and lands in the Catch, which shows
            ' the error and ends the program.
            sWinLastStartTime = "Windows last started on " & sLine.Substring(17, sLine.Length - 17)
        Catch exp As SystemException
            MessageBox.Show(exp.ToString)
            End
        Finally
            sr.Close()
        End Try
    End Sub
#End Region

#Region " SetDate "
    ''' <summary>
    ''' This refreshes the stored date parts and loads three icons from the chosen colour folder,
    ''' named like "JAN.ICO", "Mon.ICO" and "7.ICO" for the 7th. Any failure, such as a missing
    ''' file, shows the error and calls Close. Without TRUECLOSED, that Close only hides the form.
    ''' </summary>
    Private Sub SetDate()
        nCurMonth = Date.Today.Month
        nCurDayOfWeek = CInt(Date.Today.DayOfWeek)
        nCurDate = Date.Today.Day

        Dim imgPath As String = sAppPath & "Icons\" & cboTrayIconColors.Items(cboTrayIconColors.SelectedIndex).ToString & "\"
        Try
            Dim sFilePath As String = Nothing
            Select Case Date.Today.Month
                Case 1
                    sFilePath = imgPath & "JAN.ICO"
                Case 2
                    sFilePath = imgPath & "FEB.ICO"
                Case 3
                    sFilePath = imgPath & "MAR.ICO"
                Case 4
                    sFilePath = imgPath & "APR.ICO"
                Case 5
                    sFilePath = imgPath & "MAY.ICO"
                Case 6
                    sFilePath = imgPath & "JUN.ICO"
                Case 7
                    sFilePath = imgPath & "JUL.ICO"
                Case 8
                    sFilePath = imgPath & "AUG.ICO"
                Case 9
                    sFilePath = imgPath & "SEP.ICO"
                Case 10
                    sFilePath = imgPath & "OCT.ICO"
                Case 11
                    sFilePath = imgPath & "NOV.ICO"
                Case 12
                    sFilePath = imgPath & "DEC.ICO"
            End Select
            Dim icoMonth As Icon = New Icon(sFilePath)
            ' Each tray icon is expected to hold an icon already. The old icon is disposed before
            ' the new one replaces it.
            nfiMonth.Icon.Dispose()
            nfiMonth.Icon = icoMonth
            icoMonth = Nothing

            Select Case Date.Today.DayOfWeek
                Case DayOfWeek.Sunday
                    sFilePath = imgPath & "Sun.ICO"
                Case DayOfWeek.Monday
                    sFilePath = imgPath & "Mon.ICO"
                Case DayOfWeek.Tuesday
                    sFilePath = imgPath & "Tue.ICO"
                Case DayOfWeek.Wednesday
                    sFilePath = imgPath & "Wed.ICO"
                Case DayOfWeek.Thursday
                    sFilePath = imgPath & "Thu.ICO"
                Case DayOfWeek.Friday
                    sFilePath = imgPath & "Fri.ICO"
                Case DayOfWeek.Saturday
                    sFilePath = imgPath & "Sat.ICO"
            End Select
            Dim icoDayOfWeek As Icon = New Icon(sFilePath)
            nfiDayOfWeek.Icon.Dispose()
            nfiDayOfWeek.Icon = icoDayOfWeek
            icoDayOfWeek = Nothing

            sFilePath = imgPath & Date.Today.Day.ToString & ".ICO"
            Dim icoDateOfMonth As Icon = New Icon(sFilePath)
            nfiDateOfMonth.Icon.Dispose()
            nfiDateOfMonth.Icon = icoDateOfMonth
            icoDateOfMonth = Nothing
        Catch exp As Exception
            MessageBox.Show(Err.Description, "ERROR #99", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            MessageBox.Show(Now)
            Close()
        End Try

    End Sub
#End Region

#Region " IconPositions "
    ''' <summary>
    ''' All three icons are hidden, then slots 2, 1 and 0 are each filled in turn. A slot goes to
    ''' the month icon if its position matches, otherwise to the day-of-week icon if its position
    ''' matches, and otherwise to the date icon. The date icon's own setting is never read. With the
    ''' defaults Day=0 and Month=1, the date icon takes slot 2.
    ''' </summary>
    Private Sub IconPositions()
        nfiMonth.Visible = False
        nfiDateOfMonth.Visible = False
        nfiDayOfWeek.Visible = False
        If hshAppSettings("Settings_MonthPosition") = 2 Then
            nfiMonth.Visible = True
        ElseIf hshAppSettings("Settings_DayOfWeekPosition") = 2 Then
            nfiDayOfWeek.Visible = True
        Else
            nfiDateOfMonth.Visible = True
        End If

        If hshAppSettings("Settings_MonthPosition") = 1 Then
            nfiMonth.Visible = True
        ElseIf hshAppSettings("Settings_DayOfWeekPosition") = 1 Then
            nfiDayOfWeek.Visible = True
        Else
            nfiDateOfMonth.Visible = True
        End If

        If hshAppSettings("Settings_MonthPosition") = 0 Then
            nfiMonth.Visible = True
        ElseIf hshAppSettings("Settings_DayOfWeekPosition") = 0 Then
            nfiDayOfWeek.Visible = True
        Else
            nfiDateOfMonth.Visible = True
        End If

    End Sub
#End Region

#Region " ComboBoxesIndex "
    ''' <summary>
    ''' This applies the same rule as IconPositions to the combos. Each slot index is given to
    ''' month, then day, and otherwise to the date combo.
    ''' </summary>
    Private Sub ComboBoxesIndex()
        If hshAppSettings("Settings_MonthPosition") = 0 Then
            cboMonth.SelectedIndex = 0
        ElseIf hshAppSettings("Settings_DayOfWeekPosition") = 0 Then
            cboDay.SelectedIndex = 0
        Else
            cboDate.SelectedIndex = 0
        End If

        If hshAppSettings("Settings_MonthPosition") = 1 Then
            cboMonth.SelectedIndex = 1
        ElseIf hshAppSettings("Settings_DayOfWeekPosition") = 1 Then
            cboDay.SelectedIndex = 1
        Else
            cboDate.SelectedIndex = 1
        End If

        If hshAppSettings("Settings_MonthPosition") = 2 Then
            cboMonth.SelectedIndex = 2
        ElseIf hshAppSettings("Settings_DayOfWeekPosition") = 2 Then
            cboDay.SelectedIndex = 2
        Else
            cboDate.SelectedIndex = 2
        End If
    End Sub
#End Region

#Region " LoadConfig "
    ''' <summary>
    ''' A settings file that loads replaces hshAppSettings completely. A failed load keeps the
    ''' current table, such as the defaults set on a first run, and shows the error.
    ''' </summary>
    Private Sub LoadConfig()
        Dim formatter As Runtime.Serialization.Formatters.Binary.BinaryFormatter

        ' 1. Load Settings
        If File.Exists(sConfigFile) Then
            Dim fs As New FileStream(sConfigFile, FileMode.Open)
            formatter = New Runtime.Serialization.Formatters.Binary.BinaryFormatter

            Try
                hshAppSettings = CType(formatter.Deserialize(fs), Hashtable)

            Catch exp As Exception
                MessageBox.Show(exp.Message, "ERROR LOADING SETTINGS", MessageBoxButtons.OK, _
                    MessageBoxIcon.Error)
            Finally
                fs.Close()
            End Try
        End If

        ' 2. Load Categories
        If File.Exists(sCategories) Then
            Dim fs As New FileStream(sCategories, FileMode.Open)
            formatter = New Runtime.Serialization.Formatters.Binary.BinaryFormatter

            Try
                ' An empty categories file leaves arlCategoryList as it was.
                If fs.Length <> 0 Then
                    arlCategoryList = CType(formatter.Deserialize(fs), ArrayList)
                End If
            Catch exp As Exception
                MessageBox.Show(exp.Message, "ERROR LOADING WALLPAPER CATEGORIES", MessageBoxButtons.OK, _
                    MessageBoxIcon.Error)
            Finally
                fs.Close()
            End Try
        End If


        ' 3. Display Categories
        If arlCategoryList.Count > 0 Then
            For c As Integer = 0 To arlCategoryList.Count - 1
                lstCategories.Items.Add(arlCategoryList(c))
            Next

            ' A saved category index past the end is reset to 0 but selects nothing.
            ' LoadWallPapers then finds no selection and loads no wallpapers.
            If hshAppSettings("Settings_CategoryIndex") > lstCategories.Items.Count - 1 Then
                hshAppSettings("Settings_CategoryIndex") = 0
            Else
                lstCategories.SelectedIndex = CInt(hshAppSettings("Settings_CategoryIndex"))
            End If
        End If

        ' 4. Category count
        lblWallpaperCategories.Text = sCategoriesCount()
    End Sub
#End Region
End Class
