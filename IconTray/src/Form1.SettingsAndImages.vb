' Backs the settings and wallpaper parts of the tray form: it keeps one list of wallpaper paths
' per category, mirrors the list box in arrImageList and saves that array with BinaryFormatter to
' a "<category>.dat" file in the startup folder. Loading runs LoadWallPapers, then UpdateImages,
' then UpdateImageList. Adding, removing and clearing change lstWallPapers first, then resync the
' array and call SaveWallpapers, which writes to the path held in sWallPapers. Settings live in
' the shared hshAppSettings hashtable and are written by SaveConfig only when the form really
' closes. The timer path advances lWallpaperPointer and starts an external helper to apply the
' image, and bClick, bIgnored and nLastIndex guard selection changes made by code.
Option Explicit On 

Imports System.ComponentModel
Imports ZALDEMEX_ClassLibrary.CDSSLIB
Imports ZALDEMEX_ClassLibrary.ZALDEMEXTray
Imports AboutBox.frmAbout
Imports MICROSOFT.WIN32
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports System.EventArgs
Imports System.Management
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " My Private Functions/Subs "
    ''' <summary>
    ''' Loads the selected category's saved path array and shows it through UpdateImages. It returns
    ''' at once when no category is selected, and sets sWallPapers, which later saves also use.
    ''' </summary>
    Private Sub LoadWallPapers()

        Dim Stream As FileStream
        Dim bf As BinaryFormatter

        If lstCategories.SelectedIndex = -1 Then Exit Sub
        ' The category's display text becomes the file name, so a startup path of C:\Apps\IconTray
        ' and a category "Nature" give C:\Apps\IconTray\Nature.dat.
        sWallPapers = Application.StartupPath & "\" & lstCategories.Items(lstCategories.SelectedIndex) & ".dat"

        ' This is a plain text replace, so every "Program Files\" in the path is changed; a path
        ' already in "Program Files (x86)\" is left as it is.
        If b64bit Then sWallPapers = sWallPapers.Replace("Program Files\", "Program Files (x86)\")
        ' Emptied first, so a category with no file, an empty one or one that fails to load neither
        ' shows nor later saves the wallpapers of the category loaded before.
        ReDim arrImageList(-1)
        If Not File.Exists(sWallPapers) Then  'check first for existence of file
            ' With no file there is nothing to add, so only the visible list is emptied.
            lstWallPapers.Items.Clear()
            Exit Sub
        End If

        ' The file is opened before the Try, so an exception raised while opening reaches the
        ' caller, not the message box below.
        Stream = New FileStream(sWallPapers, FileMode.Open)
        bf = New BinaryFormatter
        Try
            ' An empty file leaves arrImageList empty.
            If Stream.Length <> 0 Then
                ' The file must hold a serialized String array. Any other content throws, the
                ' message is shown and arrImageList stays empty.
                arrImageList = CType(bf.Deserialize(Stream), String())
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ERROR LOADING DESKTOP WALLPAPERS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Stream.Close()
        End Try

        ' UpdateImages adds the names to the list box and rebuilds arrImageList from it.
        If arrImageList.Length > 0 Then UpdateImages(arrImageList)

    End Sub

    ''' <summary>
    ''' Writes the whole of arrImageList to sWallPapers, replacing the old file because
    ''' FileMode.Create truncates it. sWallPapers must already point at the current category, as set
    ''' by LoadWallPapers or btnSelectImages_Click.
    ''' </summary>
    Private Sub SaveWallpapers()
        Dim bFormatter As New BinaryFormatter()
        Dim formStream As FileStream

        If Not arrImageList Is Nothing Then
            formStream = New FileStream(sWallPapers, FileMode.Create)
            Try
                bFormatter.Serialize(formStream, arrImageList)
            Catch e As Exception
                MessageBox.Show(e.Message, "ERROR SAVING AUTOMATIC WALLPAPER FILE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                formStream.Close()
            End Try
        End If

        formStream = Nothing
        bFormatter = Nothing

    End Sub

    ''' <summary>
    ''' Fills hshAppSettings with defaults. Some values are strings and others integers, which is
    ''' why readers such as UpdateImages convert through CStr before parsing.
    ''' </summary>
    Private Sub InitializeAllSettings()
        hshAppSettings("Settings_WindowsLeft") = "50"
        hshAppSettings("Settings_WindowsTop") = "50"
        ' The three position defaults 0, 1 and 2 are distinct, the same rule the position combo
        ' handlers keep.
        hshAppSettings("Settings_DayOfWeekPosition") = 0
        hshAppSettings("Settings_MonthPosition") = 1
        hshAppSettings("Settings_DateOfMonthPosition") = 2
        hshAppSettings("Settings_BackColor") = "-1"
        hshAppSettings("Settings_ForeColor") = "-16777056"
        hshAppSettings("Settings_WallPaperIndex") = 1
        hshAppSettings("Settings_FontName") = "Arial"
        hshAppSettings("Settings_FontSize") = "8"
        hshAppSettings("Settings_FontBold") = "False"
        hshAppSettings("Settings_FontItalic") = "False"
        hshAppSettings("Settings_DayOfWeekPosition") = 0
        hshAppSettings("Settings_MonthPosition") = 1
        hshAppSettings("Settings_DateOfMonthPosition") = 2
        hshAppSettings("Settings_WallPaperInterval") = 11
        hshAppSettings("Settings_WallPaperPointer") = 0
        hshAppSettings("Settings_ResizeModeIndex") = 1
        hshAppSettings("Settings_CategoryIndex") = "0"
        hshAppSettings("Settings_TrayICOColorIndex") = 1
        hshAppSettings("Preview_WindowsTop") = 5
        hshAppSettings("Preview_WindowsLeft") = 5
        hshAppSettings("Preview_WindowsWidth") = 640
        hshAppSettings("Preview_WindowsHeight") = 480
        hshAppSettings("Calendar_WindowsLeft") = 100
        hshAppSettings("Calendar_WindowsTop") = 100
        hshAppSettings("Settings_SlideShowInterval") = 1
    End Sub

    ''' <summary>
    ''' Windows sends WM_QUERYENDSESSION at logoff or shutdown. Setting TRUECLOSED lets
    ''' Form1_Closing allow the close instead of cancelling it.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        'get the last window message
        If m.Msg = WM_QUERYENDSESSION Then TRUECLOSED = True

        ' The base call still processes every message, including the one just checked.
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Hiding comes first in every case. Without TRUECLOSED the close is cancelled, so closing the
    ''' window only hides the form. With it, settings are saved when the folder is writable, the
    ''' close goes ahead and the program can relaunch itself.
    ''' </summary>
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Me.Visible = False
        If TRUECLOSED Then
            If bWriteAcess Then 'we have permission to write into the drive
                hshAppSettings("Settings_WindowsLeft") = Me.Left
                hshAppSettings("Settings_WindowsTop") = Me.Top
                hshAppSettings("Settings_DayOfWeekPosition") = cboDay.SelectedIndex
                hshAppSettings("Settings_MonthPosition") = cboMonth.SelectedIndex
                hshAppSettings("Settings_DateOfMonthPosition") = cboDate.SelectedIndex
                ' Colors are kept as ARGB integers in text, the same form as the defaults in
                ' InitializeAllSettings.
                hshAppSettings("Settings_BackColor") = Convert.ToString(lblBackColor.BackColor.ToArgb)
                hshAppSettings("Settings_ForeColor") = Convert.ToString(lblForeColor.BackColor.ToArgb)
                ' A non-negative pointer is left as TimerSetWallPaper last stored it.
                If lWallpaperPointer < 0 Then hshAppSettings("Settings_WallPaperPointer") = 0
                SaveConfig()
            End If

            e.Cancel = False  'we'll close the form

            If bRestart Then
                ' This is the file path of the running assembly's first module, so the restart
                ' launches the same executable.
                Dim sProg As String = Reflection.Assembly.GetExecutingAssembly.GetModules()(0).FullyQualifiedName
                Process.Start(sProg)
            End If
        Else
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' The month, day-of-week and date combos must hold distinct positions. When a new month choice
    ''' equals another combo's index, that combo gets nLastIndex, the month's previous index, so the
    ''' two swap. For example, month 1 and day 0: clicking month stores 1, picking 0 makes day
    ''' equal, so day becomes 1.
    ''' </summary>
    Private Sub cboMonth_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboMonth.SelectedIndexChanged
        If bIgnored Then Exit Sub
        If cboDay.SelectedIndex = cboMonth.SelectedIndex Then
            ' Set before the other combo is changed, because that assignment raises its
            ' SelectedIndexChanged at once and the handler must exit without swapping again.
            bIgnored = True
            cboDay.SelectedIndex = nLastIndex
            hshAppSettings("Settings_DayOfWeekPosition") = cboDay.SelectedIndex
        End If
        If cboDate.SelectedIndex = cboMonth.SelectedIndex Then
            bIgnored = True
            cboDate.SelectedIndex = nLastIndex
            hshAppSettings("Settings_DateOfMonthPosition") = cboDate.SelectedIndex
        End If
        hshAppSettings("Settings_MonthPosition") = cboMonth.SelectedIndex
        ' Called after all three settings are stored, so it sees the final combination.
        IconPositions()
        ' Cleared last so the user's next change is handled again.
        bIgnored = False
    End Sub

    ''' <summary>
    ''' Same swap rule as the month handler, with the day-of-week combo as the one the user changed.
    ''' </summary>
    Private Sub cboDay_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDay.SelectedIndexChanged
        If bIgnored Then Exit Sub
        If cboMonth.SelectedIndex = cboDay.SelectedIndex Then
            bIgnored = True
            cboMonth.SelectedIndex = nLastIndex
            hshAppSettings("Settings_MonthPosition") = cboMonth.SelectedIndex
        End If
        If cboDate.SelectedIndex = cboDay.SelectedIndex Then
            bIgnored = True
            cboDate.SelectedIndex = nLastIndex
            hshAppSettings("Settings_DateOfMonthPosition") = cboDate.SelectedIndex
        End If
        hshAppSettings("Settings_DayOfWeekPosition") = cboDay.SelectedIndex
        IconPositions()
        bIgnored = False
    End Sub

    ''' <summary>
    ''' Same swap rule as the month handler, with the date combo as the one the user changed.
    ''' </summary>
    Private Sub cboDate_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDate.SelectedIndexChanged
        If bIgnored Then Exit Sub
        If cboMonth.SelectedIndex = cboDate.SelectedIndex Then
            bIgnored = True
            cboMonth.SelectedIndex = nLastIndex
            hshAppSettings("Settings_MonthPosition") = cboMonth.SelectedIndex
        End If
        If cboDay.SelectedIndex = cboDate.SelectedIndex Then
            bIgnored = True
            cboDay.SelectedIndex = nLastIndex
            hshAppSettings("Settings_DayOfWeekPosition") = cboDay.SelectedIndex
        End If
        hshAppSettings("Settings_DateOfMonthPosition") = cboDate.SelectedIndex
        IconPositions()
        bIgnored = False
    End Sub

    ''' <summary>
    ''' Records the index held when the box is clicked, before a new item is picked, so the change
    ''' handlers can give it to a clashing combo.
    ''' </summary>
    Private Sub cboMonth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboMonth.Click
        nLastIndex = cboMonth.SelectedIndex
    End Sub

    Private Sub cboDate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDate.Click
        nLastIndex = cboDate.SelectedIndex
    End Sub

    Private Sub cboDay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDay.Click
        nLastIndex = cboDay.SelectedIndex
    End Sub

    ''' <summary>
    ''' A left click on this tray icon starts the helper executable from the application folder, or
    ''' warns when it is missing.
    ''' </summary>
    Private Sub nfiDateOfMonth_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nfiDateOfMonth.MouseDown
        If e.Button = MouseButtons.Left Then
            Dim sFileName As String = sAppPath & "forcepctosleep.exe"
            If File.Exists(sFileName) Then
                Dim psi As New ProcessStartInfo
                psi.FileName = sFileName
                Process.Start(psi)
            Else
                MessageBox.Show("Missing """ & sFileName & """", "WARNING!")
            End If
        End If
    End Sub

    ''' <summary>
    ''' bRecursive blocks re-entry while the modal dialogs below are open. A left click shows the
    ''' form. A right click opens the accounts form, behind the master password when
    ''' chkPasswordRequired is checked.
    ''' </summary>
    Private Sub nfiDayOfWeek_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nfiDayOfWeek.MouseDown
        If bRecursive Then Exit Sub

        Dim sPassword As String
        bRecursive = True
        If e.Button = MouseButtons.Left Then
            Me.Visible = True
        ElseIf e.Button = MouseButtons.Right Then
            If chkPasswordRequired.Checked Then
                sPassword = DECRYPT(sGetMasterPassword)
                ' "none" is the stored value meaning no master password is set. The accounts form
                ' is opened with it, so one can be set there.
                If sPassword = "none" Then
                    MessageBox.Show("Password not set!", "WARNING")
                    Dim newfrmAccounts As New frmAccounts
                    newfrmAccounts.MASTERPASSWORD = sPassword
                    newfrmAccounts.ShowDialog()
                Else
                    Dim newPassword As New frmGetPasword
                    newPassword.PASSWORD = "MASTER PASSWORD?"
                    newPassword.ShowDialog()
                    ' In a VB string comparison an empty string equals Nothing, so a cancelled or
                    ' blank entry matches the first case and does nothing.
                    Select Case newPassword.PASSWORD
                        Case Nothing
                        Case sPassword
                            Dim newfrmAccounts As New frmAccounts
                            newfrmAccounts.ShowDialog()
                        Case Else
                            MessageBox.Show("Incorrect password!", "WARNING!")
                    End Select
                End If
            Else
                Dim newfrmAccounts As New frmAccounts
                newfrmAccounts.ShowDialog()
                ' Without the password requirement, the stored master password is reset to "none"
                ' after the accounts form closes.
                bSetMasterPassword("none")
            End If
        End If
        bRecursive = False
    End Sub
    ''' <summary>
    ''' Fills the about box from program fields. A missing logo or icon file brings a warning, but
    ''' the box is still shown without that image.
    ''' </summary>
    Private Sub About()
        Dim sLogo, sIcon As String
        Dim newfrmAbout As New frmAbout()

        newfrmAbout.TitleBarText = "About " & sProgramName
        newfrmAbout.ApplicationInfo = sProgramName
        newfrmAbout.VersionInfo = "Version " & sVersion
        newfrmAbout.ProductDescription = "Windows System Tray Enhancement Utility"
        newfrmAbout.CopyrightInfo = "Copyright © 1995-2009 Northbrook Utilities"
        If bRegister Then
            newfrmAbout.RegistrationID = "Registered Copy"
        Else
            ' Unregistered copies show the remaining days from nNumDaysLeft, for example
            ' "Unregistered Copy [12 days remained]".
            newfrmAbout.RegistrationID = "Unregistered Copy [" & nNumDaysLeft.ToString & " days remained]"
        End If
        sLogo = AppDomain.CurrentDomain.BaseDirectory() & "icontray.bmp"
        If File.Exists(sLogo) Then
            newfrmAbout.ProductLogo = New Bitmap(sLogo)
        Else
            MessageBox.Show("Missing """ & sLogo & """", "WARNING")
        End If
        sIcon = AppDomain.CurrentDomain.BaseDirectory() & "icontray.ico"
        If File.Exists(sIcon) Then
            newfrmAbout.ProductIcon = New Icon(sIcon)
        Else
            MessageBox.Show("Missing """ & sIcon & """", "WARNING")
        End If
        newfrmAbout.ShowDialog(Me)
    End Sub
    Private Sub MenuItem5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        About()
    End Sub

    Private Sub MenuItem8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem8.Click
        Contents()
    End Sub

    ''' <summary>
    ''' Opens the help file in winhlp32 through the shell.
    ''' </summary>
    Private Sub Contents()
        With New System.Diagnostics.Process
            With .StartInfo
                .UseShellExecute = True ' we're running another app
                .FileName = "winhlp32.exe"
                .Arguments = sAppPath & "IconTray.hlp"
            End With
            ' WaitForExit blocks the calling UI thread, so the form does not respond until the
            ' help window closes.
            If .Start() Then
                ' Optionally wait until the process exits:
                .WaitForExit()
            End If
        End With
    End Sub

    Private Sub MenuItem9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem9.Click
        LaunchWebBrowser("www.traytools.example/icontray.html")
    End Sub

    ''' <summary>
    ''' The URL is first handed to the shell's default handler. Only if that throws is Internet
    ''' Explorer started with the URL as its argument, and the error box appears only when both
    ''' attempts fail.
    ''' </summary>
    Private Sub LaunchWebBrowser(ByVal sURL As String)
        Dim bError As Boolean
        ' Declared here so both Catch clauses reuse this variable.
        Dim ex As Exception
        If sURL = "" Then
            MessageBox.Show("Account without URL or no account selected!", "ERROR LAUNCHING WEB BROWSER", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        bError = False
        Try
            Process.Start(sURL)
        Catch ex
            bError = True
        End Try
        If bError Then
            Try
                Process.Start("IEXPLORE.EXE", sURL)
            Catch ex
                MessageBox.Show("Default web browser is not set or Internet Explorer is not installed on this computer.", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub MenuItem10_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem10.Click
        EnterRegistrationID()
    End Sub

    ''' <summary>
    ''' Appends file names to lstWallPapers, skipping names already listed unless duplicates are
    ''' allowed, and shows progress meanwhile. It then rebuilds arrImageList and restores the saved
    ''' selection. An array whose first element is Nothing, as the clear button leaves behind, is
    ''' ignored.
    ''' </summary>
    Private Sub UpdateImages(ByVal sFileNames As String())

        If sFileNames Is Nothing Then Exit Sub
        If sFileNames.Length = 0 Or sFileNames(0) Is Nothing Then Exit Sub

        With ProgressBar1
            .Maximum = sFileNames.Length
            .Value = 1
            .Visible = True
        End With
        Dim i As Int32
        Dim sFile As String
        bClick = False
        ' With duplicates allowed, the bar value is set directly from a running count. Otherwise
        ' it advances with PerformStep by the bar's Step even when a name is skipped.
        If chkAllowDuplicateWallpapers.Checked Then
            For Each sFile In sFileNames
                lstWallPapers.Items.Add(sFile)
                i += 1
                ProgressBar1.Value = i
                ' DoEvents keeps the form painting during long additions, but it also lets other
                ' queued events run partway through the loop.
                Application.DoEvents()
            Next
        Else
            For Each sFile In sFileNames
                If Not (lstWallPapers.Items.Contains(sFile)) Then lstWallPapers.Items.Add(sFile)
                ProgressBar1.PerformStep()
                Application.DoEvents()
            Next
        End If
        ProgressBar1.Visible = False
        ' Run once after all additions, so the array matches the final list order.
        UpdateImageList()
        ' The saved pointer may be larger than the list. In that case the last item is selected,
        ' for example pointer 40 with 25 items selects index 24. bClick is held False while the
        ' list and the selection are set by code.
        lWallpaperPointer = Convert.ToInt32(CStr(hshAppSettings("Settings_WallPaperPointer")), 10)
        'we'll place the pointer to the last wallpaper
        If lWallpaperPointer > lstWallPapers.Items.Count - 1 Then
            ' A pointer past the end selects the last item, as the comment above explains.
            lstWallPapers.SelectedIndex = lstWallPapers.Items.Count - 1
        Else
            lstWallPapers.SelectedIndex = CInt(lWallpaperPointer)
        End If
        bClick = True
    End Sub

    ''' <summary>
    ''' Resizes arrImageList to the list length and copies every item in order. An empty list gives
    ''' an upper bound of -1, which is a zero-length array.
    ''' </summary>
    Private Sub UpdateImageList()
        ReDim Preserve arrImageList(lstWallPapers.Items.Count - 1)
        Dim i As Int64
        For i = 0 To lstWallPapers.Items.Count - 1
            arrImageList(i) = CStr(lstWallPapers.Items(CInt(i)))
        Next
        ' For example, pointer 2 with 1200 items shows "Desktop Wallpapers (3 of 1,200)".
        lblDesktopWallPapers.Text = "Desktop Wallpapers (" & Format(lWallpaperPointer + 1, "#,###") & " of " & Format(lstWallPapers.Items.Count, "#,###") & ")"
    End Sub

#End Region 'My Private Functions/Subs"


#Region " Wallpapers "

    ''' <summary>
    ''' Has the no-argument Boolean shape of Image.GetThumbnailImageAbort, and returning False never
    ''' asks for a stop.
    ''' </summary>
    Private Function ThumbnailCallback() As Boolean
        Return False
    End Function

    Private Sub btnClearWallpapersList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClearWallpapersList.Click
        Dim nAns As Int32
        If lstWallPapers.Items.Count = 0 Then
            MessageBox.Show("Nothing to remove!", "CLEAR WALLPAPER LIST", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' The prompt names the selected category, taken from lstCategories.
        nAns = CInt(MessageBox.Show("Are you sure you want to delete all the wallpapers for " & """" & lstCategories.Items(lstCategories.SelectedIndex) & Chr(34) & "?", "CLEAR WALLPAPER LIST", MessageBoxButtons.YesNo, MessageBoxIcon.Warning))
        ' The MessageBox result is cast to an integer, and DialogResult.Yes and vbYes both equal
        ' 6.
        If nAns = vbYes Then
            lstWallPapers.Items.Clear()
            ' Array.Clear sets each element to Nothing but keeps the length, so the saved file
            ' holds that many Nothing entries. On the next load UpdateImages sees a Nothing first
            ' element and adds nothing.
            Array.Clear(arrImageList, 0, arrImageList.Length)
            SaveWallpapers()
        End If
    End Sub

    Private Sub btnSelectImages_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelectImages.Click
        Try
            If lstCategories.SelectedIndex = -1 Then
                MessageBox.Show("Please select a category to add wallpapers to.", "CATEGORY?", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' Rebuilt exactly as in LoadWallPapers, so the save at the end targets the selected
            ' category's file.
            sWallPapers = Application.StartupPath & "\" & lstCategories.Items(lstCategories.SelectedIndex) & ".dat"
            If b64bit Then sWallPapers = sWallPapers.Replace("Program Files\", "Program Files (x86)\")
            OpenFileDialog1.Filter = "Supported Files|*.gif;*.jpg;*.bmp"
            If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                If OpenFileDialog1.FileNames.Length > 0 Then
                    UpdateImages(OpenFileDialog1.FileNames)
                End If
            End If
        Catch ex As Exception
            ' A message starting with this text gets a hint to add a folder instead. Any other
            ' error is shown as it is.
            If Err.Description.ToLower.StartsWith("too many files selected") Then
                MessageBox.Show("Too many files selected.  Please use ""Add Folder"" button.", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show(Err.Description, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try
        ' Runs after the Try even when the dialog was cancelled or failed, so the file always gets
        ' the current arrImageList.
        SaveWallpapers()
    End Sub

    Private Sub btnRemoveImages_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemoveImages.Click
        Dim nAns As Int32
        Dim nIndex As Int64
        If lstWallPapers.SelectedIndex = -1 Then
            MessageBox.Show("Please select wallpaper(s) to remove.", "REMOVE WALLPAPERS", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' The prompt names only the item at SelectedIndex, but the loop below removes every
        ' selected item.
        nAns = CInt(MessageBox.Show("Are you sure you want to delete """ & lstWallPapers.Items(lstWallPapers.SelectedIndex) & Chr(34), "REMOVE WALLPAPERS", MessageBoxButtons.YesNo, MessageBoxIcon.Warning))
        If nAns = vbYes Then
            bClick = False
            ' Each removal shrinks SelectedItems, so walking from the last index down keeps the
            ' remaining indices valid. Items.Remove deletes the first list entry equal to that
            ' text.
            For nIndex = lstWallPapers.SelectedItems.Count - 1 To 0 Step -1
                lstWallPapers.Items.Remove(lstWallPapers.SelectedItems(CInt(nIndex)).ToString)
            Next
            bClick = True
            ' The array is resynced from the list before it is saved.
            UpdateImageList()
            SaveWallpapers()
        End If
    End Sub

    ''' <summary>
    ''' Serializes hshAppSettings to sConfigFile, then arlCategoryList to sCategories when it
    ''' exists. Each write reports its own failure, so a settings failure does not stop the category
    ''' save.
    ''' </summary>
    Private Sub SaveConfig()
        Dim Stream As FileStream = Nothing
        Dim bf As BinaryFormatter = New BinaryFormatter
        Try
            Stream = New FileStream(sConfigFile, FileMode.Create)
            bf.Serialize(Stream, hshAppSettings)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ERROR SAVE SETTINGS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Stream IsNot Nothing Then Stream.Close()
        End Try
        If Not arlCategoryList Is Nothing Then
            ' This stream is opened before its Try, so an exception while opening reaches the
            ' caller.
            Stream = New FileStream(sCategories, FileMode.Create)
            Try
                bf.Serialize(Stream, arlCategoryList)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ERROR SAVE WALLPAPER CATEGORY LIST", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Stream.Close()
            End Try
        End If
        Stream = Nothing
        bf = Nothing
    End Sub

    ''' <summary>
    ''' Seeds the dialog with the current font and its bold and italic combination. On OK it updates
    ''' the font fields, applies them to the list and records them in hshAppSettings.
    ''' </summary>
    Private Sub btnFonts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFonts.Click
        If bFontBold And bFontItalic Then
            FontDialog1.Font = New Font(sFontName, fFontSize, FontStyle.Bold Or FontStyle.Italic)
        ElseIf bFontBold Then
            FontDialog1.Font = New Font(sFontName, fFontSize, FontStyle.Bold)
        ElseIf bFontItalic Then
            FontDialog1.Font = New Font(sFontName, fFontSize, FontStyle.Italic)
        Else
            FontDialog1.Font = New Font(sFontName, fFontSize)
        End If

        If FontDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            sFontName = FontDialog1.Font.Name
            fFontSize = FontDialog1.Font.Size
            bFontBold = FontDialog1.Font.Bold
            bFontItalic = FontDialog1.Font.Italic
            SetFonts()
            hshAppSettings("Settings_FontName") = FontDialog1.Font.Name
            ' Size and style are stored as Single and Boolean here, while the defaults store
            ' strings, so these keys may hold either form.
            hshAppSettings("Settings_FontSize") = FontDialog1.Font.Size
            hshAppSettings("Settings_FontBold") = FontDialog1.Font.Bold
            hshAppSettings("Settings_FontItalic") = FontDialog1.Font.Italic
        End If
    End Sub

    ''' <summary>
    ''' An unset or empty name falls back to Arial and a size of 0 to 10. Four branches are needed
    ''' because the style is built from the two flags.
    ''' </summary>
    Private Sub SetFonts()
        If sFontName = Nothing Then sFontName = "Arial"
        If fFontSize = 0 Then fFontSize = 10
        If bFontBold And bFontItalic Then
            lstWallPapers.Font = New Font(sFontName, fFontSize, FontStyle.Bold Or FontStyle.Italic)
        ElseIf bFontBold Then
            lstWallPapers.Font = New Font(sFontName, fFontSize, FontStyle.Bold)
        ElseIf bFontItalic Then
            lstWallPapers.Font = New Font(sFontName, fFontSize, FontStyle.Italic)
        Else
            lstWallPapers.Font = New Font(sFontName, fFontSize)
        End If
    End Sub

    Private Sub lblBackColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblBackColor.Click
        ColorDialog1.Color = lblBackColor.BackColor
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The ARGB integers are compared as text, so colors with the same RGB but different
            ' alpha count as different.
            If Convert.ToString(ColorDialog1.Color.ToArgb) = Convert.ToString(lblForeColor.BackColor.ToArgb) Then
                MessageBox.Show("Backcolor cannot be the same with forecolor!", "ERROR", MessageBoxButtons.OK)
            Else
                ' The label itself holds the chosen color, and Form1_Closing saves it from there.
                lblBackColor.BackColor = ColorDialog1.Color
                lstWallPapers.BackColor = lblBackColor.BackColor
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of lblBackColor_Click for the text color, with the same same-color check.
    ''' </summary>
    Private Sub lblForeColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblForeColor.Click
        ColorDialog1.Color = lblForeColor.BackColor
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            If Convert.ToString(lblBackColor.BackColor.ToArgb) = Convert.ToString(ColorDialog1.Color.ToArgb) Then
                MessageBox.Show("Backcolor cannot be the same with forecolor!", "ERROR", MessageBoxButtons.OK)
            Else
                lblForeColor.BackColor = ColorDialog1.Color
                lstWallPapers.ForeColor = lblForeColor.BackColor
            End If
        End If
    End Sub

    ''' <summary>
    ''' The pointer wraps to 0 after the last item. With 5 items, 4 becomes 5 and then 0. It is
    ''' stored as a string, matching the CStr/Convert.ToInt32 read in UpdateImages. With no
    ''' wallpapers in the list nothing happens.
    ''' </summary>
    Private Sub TimerSetWallPaper()
        If lstWallPapers.Items.Count = 0 Then Exit Sub
        lWallpaperPointer += 1
        If lWallpaperPointer >= lstWallPapers.Items.Count Then lWallpaperPointer = 0
        bClick = False
        ' bClick stays False so this selection by code is not handled as a user click.
        lstWallPapers.SelectedIndex = CInt(lWallpaperPointer)
        bClick = True
        dtWP = Now
        hshAppSettings("Settings_WallPaperPointer") = lWallpaperPointer.ToString
        ' The label also shows dtWP, the time of this change.
        lblDesktopWallPapers.Text = "Desktop Wallpapers (" & Format(lWallpaperPointer + 1, "#,###") & " of " & Format(lstWallPapers.Items.Count, "#,###") & ") [dtWP=" & dtWP
        ' Uses the pointer just advanced above.
        SetWallpaper()
    End Sub

    ''' <summary>
    ''' Nothing happens when no wallpaper is pointed at or the selected image file no longer
    ''' exists. The helper receives the quoted image path and the ItemData of the selected resize
    ''' mode.
    ''' </summary>
    Private Sub SetWallpaper()
        Dim sSWFile As String
        Dim sArgs As String
        ' AndAlso skips the file check, and so the indexing, when the pointer is past the end of
        ' the list.
        If lWallpaperPointer < lstWallPapers.Items.Count AndAlso IO.File.Exists(lstWallPapers.Items(CInt(lWallpaperPointer)).ToString) Then
            sSWFile = sAppPath & "SetWallPaper.exe"
            ' For the item C:\Pics\a.jpg and a resize item whose ItemData is 2, the arguments are
            ' "C:\Pics\a.jpg" 2. ItemData is resolved late-bound on the combo item.
            sArgs = """" & lstWallPapers.Items(CInt(lWallpaperPointer)).ToString & """" & " " & cboResizeMode.Items(cboResizeMode.SelectedIndex).ItemData.ToString
            ' End stops the whole program at once, without the Closing handler, so settings are
            ' not saved on this path.
            If Not IO.File.Exists(sSWFile) Then
                MessageBox.Show("""" & sSWFile & """ does not exist!", "ERROR", MessageBoxButtons.OK)
                End
            End If
            With New System.Diagnostics.Process
                With .StartInfo
                    .FileName = sSWFile
                    .Arguments = sArgs
                End With
                .Start()                   ' Start process.
                ' Blocks the UI thread until the helper has finished applying the image.
                .WaitForExit()             ' Wait for exit
            End With
        End If
    End Sub

#End Region ' Wallpapers
End Class
