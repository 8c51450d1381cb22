' Manages the wallpaper tab and the tray icons and menus of the main form. Image files from a
' chosen folder go into per-category lists, and each list is saved as a category-named ".dat" file
' beside the executable. Wallpapers can be previewed, deleted from disk or played as a slide show,
' and the tray icons launch Explorer, cmd or helper programs. A master password is kept as the
' first line of sAccountFile. Choices are written into the shared hshAppSettings table under
' "Settings_" keys, while the flags bClick, bIgnored and bLoading make handlers exit early when
' the code itself changes a list or control.
Imports System.Management
Imports Microsoft.Win32
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "WALLPAPERS"


    Private Sub btnSetWallPaper_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSetWallPaper.Click

        ' The wait cursor stays up for as long as SetWallpaper runs on the UI thread, and the
        ' default cursor comes back only after it returns.
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        SetWallpaper()
        Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    Private Sub cboWallpaperInterval_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboWallpaperInterval.SelectedIndexChanged

        ' ItemData of the chosen entry holds the interval in milliseconds. The settings table
        ' stores the index, not the interval value.
        lWPInterval = cboWallpaperInterval.Items(cboWallpaperInterval.SelectedIndex).ItemData
        hshAppSettings("Settings_WallPaperInterval") = cboWallpaperInterval.SelectedIndex

        ' The timer never waits longer than one minute between ticks; shorter wallpaper intervals
        ' are used as they are. For example, 300000 (5 minutes) and -1 (Disable) give 60000.
        If lWPInterval >= 60000 Or lWPInterval < 1 Then
            aTimerDateTime.Interval = 60000
        Else
            aTimerDateTime.Interval = lWPInterval
        End If

    End Sub

    Private Sub nfiExplorer_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nfiExplorer.MouseDown

        ' When MenuItem29 is checked, the click starts turbobrowser from the startup folder.
        ' Otherwise it starts explorer.exe with "/e". sWindDir is joined with a leading backslash,
        ' so it is expected to have no trailing one.
        If MenuItem29.Checked = True Then
            LaunchEXE(Path.Combine(Application.StartupPath, "turbobrowser.exe"))
        Else
            LaunchEXE(sWindDir & "\explorer.exe", "/e")
        End If

    End Sub

    ''' <summary>
    ''' Checks that the file exists first, and returns after a warning if it does not. It then
    ''' starts the process with its working directory set to the root of the exe path, so
    ''' "C:\Windows\System32\cmd.exe" runs in "C:\". Any exception from Process.Start is shown in a
    ''' message box instead of being passed to the caller.
    ''' </summary>
    Private Sub LaunchEXE(ByVal sEXE As String, Optional ByVal sArg As String = Nothing)

        If File.Exists(sEXE) = False Then
            MessageBox.Show("""" & sEXE & """ not found!", "WARNING!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Try

            Dim ExecDOS As New System.Diagnostics.ProcessStartInfo()
            ExecDOS.FileName = sEXE
            ExecDOS.Arguments = sArg
            ExecDOS.WorkingDirectory = Path.GetPathRoot(sEXE)
            Process.Start(ExecDOS)

        Catch ex As Exception

            MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    Private Sub nfiDOS_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nfiDOS.MouseDown

        ' sSysDir is joined with a leading backslash, the same way sWindDir is joined above.
        LaunchEXE(sSysDir & "\cmd.exe")

    End Sub

    Private Sub MenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem3.Click

        ' TRUECLOSED is set before Close(), the same order the restart handlers below follow when
        ' they set bRestart.
        TRUECLOSED = True
        Me.Close()

    End Sub

    Private Sub MenuItem6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem6.Click

        'About box
        About()

    End Sub

    Private Sub MenuItem16_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem16.Click
        'Enter Registration ID" 
        EnterRegistrationID()

    End Sub

    Private Sub MenuItem15_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem15.Click
        'Visit website
        LaunchWebBrowser("www.trayvendor.example/icontray.html")

    End Sub

    Private Sub MenuItem14_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem14.Click
        'Show help file
        Contents()

    End Sub

    Private Sub nfiDayOfWeek_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nfiDayOfWeek.MouseMove

        ' The tooltip text is rebuilt on every mouse move. It uses the default DateTime.ToString
        ' form of the current culture.
        nfiDayOfWeek.Text = "Icon Tray has been running since " & dtStartDate.ToString

    End Sub

    Private Sub nfiDateOfMonth_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nfiDateOfMonth.MouseMove

        Dim tsUpTime As TimeSpan = GetSystemUpTime()
        ' The tooltip always gets this fixed prompt.
        sSysTimeUp = "Click this icon to put the PC into auto standby mode"

        nfiDateOfMonth.Text = sSysTimeUp

    End Sub

    Private Sub MenuItem13_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem13.Click

        'Show the calendar
        Dim Calendar As New frmCalendar
        ' Each click creates a fresh calendar form and shows it modally, so this handler does not
        ' return until the dialog closes.
        Calendar.ShowDialog()

    End Sub

    Private Sub MenuItem19_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem19.Click

        'Show the calendar
        Dim Calendar As New frmCalendar
        ' Opens the same modal calendar as MenuItem13, from a second menu entry.
        Calendar.ShowDialog()

    End Sub

    'Restore the form from tray.
    Private Sub MenuItem21_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem21.Click

        ' Sets Visible so the hidden form shows again.
        Visible = True

    End Sub

    ' Method that handles NotifyIcon.MouseDown for the month icon.

    Private Sub nfiMonth_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nfiMonth.MouseDown

        ' If the mouse button was left-clicked, restore the form.
        If e.Button = MouseButtons.Left Then
            Visible = True
        End If

    End Sub

    Private Sub btnSelectFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelectFolder.Click

        'import all wallpapers from hard drive to a selected "categories" list
        FolderBrowserDialog1.Description = "Select folder to import wallpapers:"
        ' The dialog opens at the folder last used for an import, read from the settings table.
        FolderBrowserDialog1.SelectedPath = hshAppSettings("Settings_SelectedPath")

        ' iCount counts only the entries actually added, so files skipped as duplicates are left
        ' out of it.
        Dim iCount As Int64
        Dim result As DialogResult = FolderBrowserDialog1.ShowDialog()

        If result = DialogResult.OK Then

            Dim sDir As String = FolderBrowserDialog1.SelectedPath

            ' A trailing separator is needed because paths are built as sDir & Name, for example
            ' "C:\Pics" and "a.jpg" give "C:\Pics\a.jpg".
            If sDir.EndsWith(Path.DirectorySeparatorChar) = False Then sDir = sDir + Path.DirectorySeparatorChar
            ' Built from the path without the added separator. GetFiles lists only the top folder,
            ' not subfolders, and each call reads the folder again.
            Dim diWallpapers As New IO.DirectoryInfo(FolderBrowserDialog1.SelectedPath)

            ' Progress bar
            ProgressBar1.Maximum = diWallpapers.GetFiles.Length

            ' ProgressBar1.Maximum counts every file in the folder, but PerformStep below runs
            ' only for image files. The bar therefore advances once per image and starts at 1.
            If diWallpapers.GetFiles.Length > 0 Then
                ProgressBar1.Value = 1
                ProgressBar1.Visible = True

                Dim fiFile As IO.FileInfo

                'find all image files
                bClick = False
                ' bClick is cleared before the loop so the wallpaper list's SelectedIndexChanged
                ' handler exits early while items are added.
                For Each fiFile In diWallpapers.GetFiles

                    ' Extensions are compared in upper case, so ".jpg" and ".JPG" both match,
                    ' while ".jpeg" and ".png" are skipped.
                    If fiFile.Extension.ToUpper = ".JPG" Or _
                    fiFile.Extension.ToUpper = ".BMP" Or _
                    fiFile.Extension.ToUpper = ".GIF" Then

                        'load image file
                        If chkAllowDuplicateWallpapers.Checked = True Then 'allow files to be uploaded
                            lstWallPapers.Items.Add(sDir & fiFile.Name)
                            iCount += 1
                        Else 'don't allow duplicate files
                            ' Contains compares full path strings exactly and with case, so
                            ' "C:\Pics\a.jpg" and "c:\pics\a.jpg" count as different entries.
                            If lstWallPapers.Items.Contains(sDir & fiFile.Name) = False Then
                                lstWallPapers.Items.Add(sDir & fiFile.Name)
                                iCount += 1
                            End If
                        End If

                        ' Progress bar
                        System.Windows.Forms.Application.DoEvents()
                        ' DoEvents lets the bar repaint and keeps the window responsive during a
                        ' long import.
                        ProgressBar1.PerformStep()
                    End If

                Next
                ' bClick is set again so clicks on the list once more select wallpapers.
                bClick = True

                ProgressBar1.Visible = False

                ' UpdateImageList runs once, after all the adds.
                UpdateImageList()

                ' The path is saved with its trailing separator, and it becomes the start folder
                ' of the next import.
                hshAppSettings("Settings_SelectedPath") = sDir

                ' "#,###" groups thousands, so 1234 imports read "1,234".
                MessageBox.Show(Format(iCount, "#,###") & " files imported to wallapers list.", "ADD ALL IMAGES FROM FOLDER", MessageBoxButtons.OK, _
                                    MessageBoxIcon.Information)

            End If

        End If

        'SAVE WALLPAPER ITEMS
        If lstCategories.SelectedIndex <> -1 Then
            ' This block runs whether or not the dialog was confirmed. A category named "Nature"
            ' gives "<startup folder>\Nature.dat", and SaveWallpapers is called after sWallPapers
            ' holds that path.
            sWallPapers = Application.StartupPath & "\" & lstCategories.Items(lstCategories.SelectedIndex) & ".dat"
            ' When b64bit is set, "Program Files\" in the path becomes "Program Files (x86)\". Any
            ' other path, one already in "Program Files (x86)\" too, is left as it is.
            If b64bit = True Then sWallPapers = sWallPapers.Replace("Program Files\", "Program Files (x86)\")

            SaveWallpapers()
        End If

    End Sub

    Private Sub cboResizeMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboResizeMode.SelectedIndexChanged

        ' A change made while bIgnored is set is not written to settings.
        If bIgnored = True Then Exit Sub
        hshAppSettings("Settings_ResizeModeIndex") = cboResizeMode.SelectedIndex

    End Sub


    Private Sub chkAllowMultiplePreviewImages_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAllowMultiplePreviewImages.CheckedChanged
        hshAppSettings("Settings_AllowMultiplePreviewImages") = chkAllowMultiplePreviewImages.Checked
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        'add new category
        Dim sCAT As String = InputBox("Enter Category?", "NEW CATEGORY")
        ' An empty answer, which is also what InputBox returns on Cancel, adds nothing. The
        ' duplicate check is an exact, case-sensitive match.
        If sCAT <> "" Then

            If lstCategories.Items.Contains(sCAT) = False Then
                lstCategories.Items.Add(sCAT)
                ' New categories are kept in both the list box and arlCategoryList, so the two
                ' have to change together.
                arlCategoryList.Add(sCAT)
            Else
                MessageBox.Show("""" & sCAT & """ already exists!", "DUPLICATE ENTRY", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        End If

        ' The count label is refreshed on every path, including a cancelled or duplicate entry.
        lblWallpaperCategories.Text = sCategoriesCount()

    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        'delete selected category
        If lstCategories.SelectedIndex = -1 Then Exit Sub
        Dim iAnswer As Integer = MessageBox.Show("Are you sure you want to delete """ & lstCategories.Items(lstCategories.SelectedIndex) & """", _
                                                      "REMOVE WALLPAPER CATEGORY", MessageBoxButtons.YesNo, _
                                                      MessageBoxIcon.Warning)

        If iAnswer = DialogResult.Yes Then ' Delete selected category ?

            ' The .dat path is built by the same rule as the save step in btnSelectFolder_Click,
            ' including the "Program Files (x86)" swap.
            Dim sFilePath As String = Application.StartupPath & "\" & lstCategories.Items(lstCategories.SelectedIndex) & ".dat"
            If b64bit = True Then sFilePath = sFilePath.Replace("Program Files\", "Program Files (x86)\")

            Try

                'delete category listing 
                File.Delete(sFilePath)

                ' The selected item is read while it is still selected. arlCategoryList is updated
                ' first because removing the item from the list box ends the selection.
                arlCategoryList.Remove(lstCategories.Items(lstCategories.SelectedIndex))
                bClick = False
                lstCategories.Items.Remove(lstCategories.Items(lstCategories.SelectedIndex))
                bClick = True

                ' The stored category index goes back to 0 once a category is removed.
                hshAppSettings("Settings_CategoryIndex") = 0
            Catch ex As Exception
                ' File.Delete raises no error for a file that does not exist, so a category with
                ' no saved list is still removed. Any other failure leaves the remaining steps
                ' undone.
                MessageBox.Show(Err.Description, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            lblWallpaperCategories.Text = sCategoriesCount()

        End If

    End Sub

    Private Sub btnClearCategories_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClearCategories.Click

        Dim iAnswer As Integer = MessageBox.Show("Are you sure you want to delete all the wallpaper catetories and wallpaper lists?", _
                                                      "CLEAR ALL WALLPAPER CATEGORIES & LISTS", MessageBoxButtons.YesNo, _
                                                      MessageBoxIcon.Warning)

        If iAnswer = DialogResult.Yes Then 'Delete all categories lists ?

            Try

                ' Loop through all the categories
                Dim j As Integer
                ' The .dat file of each category is deleted in list order. If one delete throws,
                ' the loop stops, and the lists below are not cleared.
                For j = 0 To lstCategories.Items.Count - 1

                    Dim sFilePath As String = Application.StartupPath & "\" & lstCategories.Items(j) & ".dat"
                    If b64bit = True Then sFilePath = sFilePath.Replace("Program Files\", "Program Files (x86)\")

                    'delete category listing 
                    File.Delete(sFilePath)

                Next

                hshAppSettings("Settings_CategoryIndex") = 0

                lstCategories.Items.Clear()
                arlCategoryList.Clear()
                ' The wallpaper list is emptied too, because its category no longer exists.
                lstWallPapers.Items.Clear()

            Catch ex As Exception
                MessageBox.Show(Err.Description, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            lblWallpaperCategories.Text = sCategoriesCount()

        End If

    End Sub

    ''' <summary>
    ''' With three categories, this returns "Desktop Wallpaper Categories (3)".
    ''' </summary>
    Private Function sCategoriesCount() As String

        Return "Desktop Wallpaper Categories (" & lstCategories.Items.Count.ToString & ")"

    End Function


    Private Sub chkAllowDuplicateWallpapers_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAllowDuplicateWallpapers.CheckedChanged
        hshAppSettings("Settings_AllowDuplicateWallpapers") = chkAllowDuplicateWallpapers.Checked
    End Sub


    ''' <summary>
    ''' Environment.TickCount gives milliseconds since the system started, and these are split into
    ''' days, hours, minutes and seconds by whole division and subtraction. For example, 90061000 ms
    ''' becomes 90061 s, which is 1 day with 3661 s left, then 1 hour with 61 s left, then 1 minute
    ''' and 1 second.
    ''' </summary>
    Private Sub ComputeUpTime()

        'TO COMPUTER DAYS, HOURS, MIN, & SEC TIME SINCE LAST RESTART
        nTicks = Environment.TickCount
        nTicks /= 1000

        nDays = Int((nTicks) / 86400)
        nTicks -= Int((nTicks) / 86400) * 86400

        nHours = Int(nTicks / 3600)
        nTicks -= Int(nTicks / 3600) * 3600

        nMin = Int(nTicks / 60)
        nTicks -= Int(nTicks / 60) * 60

        nSec = CInt(nTicks)

    End Sub

    Private Sub cboTrayIconColors_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboTrayIconColors.SelectedIndexChanged

        If bIgnored = True Then Exit Sub
        hshAppSettings("Settings_TrayICOColorIndex") = cboTrayIconColors.SelectedIndex

        ' The new index is saved, and then the form closes with bRestart and TRUECLOSED both set.
        bRestart = True
        TRUECLOSED = True

        Me.Close()

    End Sub

    Private Sub lstCategories_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstCategories.SelectedIndexChanged

        ' The index is saved first. The list is then emptied so that LoadWallPapers fills it only
        ' with the newly selected category.
        hshAppSettings("Settings_CategoryIndex") = lstCategories.SelectedIndex
        lstWallPapers.Items.Clear()
        LoadWallPapers()

    End Sub

    ''' <summary>
    ''' Picks the largest unit, from powers of 1024, that the size reaches. "##.##" drops trailing
    ''' zeros, so 1536 gives "1.5 KB" and 2048 gives "2 KB". Zero or a negative size gives "0
    ''' Bytes".
    ''' </summary>
    Private Function sGetFileSize(ByVal Bytes As Long) As String

        If Bytes >= 1073741824 Then
            sGetFileSize = String.Format("{0:##.##} GB", CDec(Bytes) / 1073741824)
        ElseIf Bytes >= 1048576 Then
            sGetFileSize = String.Format("{0:##.##} MB", CDec(Bytes) / 1048576)
        ElseIf Bytes >= 1024 Then
            sGetFileSize = String.Format("{0:##.##} KB", CDec(Bytes) / 1024)
        ElseIf Bytes > 0 And Bytes < 1024 Then
            sGetFileSize = String.Format("{0:##.##} Bytes", CDec(Bytes))
        Else
            sGetFileSize = "0 Bytes"
        End If

    End Function

    Private Sub lstWallPapers_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstWallPapers.SelectedIndexChanged
        'set to wallpaper if it's clicked on!

        ' Clearing the list while a wallpaper is selected raises this with nothing selected.
        If bClick = False Or lstWallPapers.SelectedIndex = -1 Then Exit Sub

        ' The position is stored in settings as a string.
        lWallpaperPointer = lstWallPapers.SelectedIndex
        ' For the third of ten items, the label reads "Desktop Wallpapers (3 of 10)".
        lblDesktopWallPapers.Text = "Desktop Wallpapers (" & Format(lWallpaperPointer + 1, "#,###") & " of " & Format(lstWallPapers.Items.Count, "#,###") & ")"
        hshAppSettings("Settings_WallPaperPointer") = lWallpaperPointer.ToString

        Dim finfo As New FileInfo(lstWallPapers.SelectedItems(0).ToString)
        Dim lFileSize As Long = finfo.Length
        Dim dCreationDate As Date = finfo.CreationTime

        ' This bitmap is loaded only to read its size. Disposing it right away releases the lock
        ' that a path-loaded Bitmap keeps on its file.
        Dim bm As Bitmap = _
      New Bitmap(lstWallPapers.SelectedItems(0).ToString)

        lblImageProperties.Text = "[" & bm.Width.ToString & " x " & _
        bm.Height.ToString & "] (" & sGetFileSize(lFileSize) & ") {" & dCreationDate & "}"

        bm.Dispose()

        ' While a slide show runs, a click only updates the labels and opens no preview.
        If bSlideShow = True Then Exit Sub

        If lstWallPapers.SelectedItems.Count > 0 Then
            Dim iDisplayImage As New frmDisplayImage
            ' A second bitmap backs the preview. It is disposed only after ShowDialog returns,
            ' because the modal dialog draws it until then.
            Dim bm1 As Bitmap = _
          New Bitmap(lstWallPapers.SelectedItems(0).ToString)

            iDisplayImage.pctImage.Image = bm1
            ' The file name is the text after the last backslash of the selected path.
            iDisplayImage.lblFileName.Text = lstWallPapers.Text.Substring(lstWallPapers.Text.LastIndexOf("\") + 1) & _
                                            " [" & bm1.Width.ToString & " x " & bm1.Height.ToString & "] (" & _
                                            sGetFileSize(lFileSize) & ") {" & dCreationDate & "}"

            ' An image larger than the primary monitor in either dimension is zoomed to fit, while
            ' a smaller one is centred at its real size. For example, 2560x1440 on a 1920x1080
            ' screen is zoomed.
            If bm1.Width > SystemInformation.PrimaryMonitorSize.Width Or bm1.Height > _
                 SystemInformation.PrimaryMonitorSize.Height Then
                iDisplayImage.pctImage.SizeMode = PictureBoxSizeMode.Zoom
            Else
                iDisplayImage.pctImage.SizeMode = PictureBoxSizeMode.CenterImage
            End If

            iDisplayImage.Size = SystemInformation.PrimaryMonitorSize
            iDisplayImage.TopMost = True
            iDisplayImage.ShowDialog()

            bm1.Dispose()

        End If

    End Sub

    Private Sub btnSlideShow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSlideShow.Click

        'PLAY SLIDE SHOW FROM OUT OF SELECTECTED CATEGORY'S WALLPAPERS LIST

        '(6) PLAY SLIDE SHOW FROM SELECTECTED CATEGORY
        If lstWallPapers.Items.Count = 0 Then Exit Sub
        ' bSSCancel is cleared so that a newly started show is not treated as cancelled.
        bSSCancel = False

        'SLIDE SHOW TIMER
        TimerSlideShow.Enabled = True
        ' The combo text is read as whole seconds, so "5" gives 5000 ms. Text that is not a whole
        ' number makes Convert.ToInt32 throw.
        TimerSlideShow.Interval = 1000 * Convert.ToInt32(cboSlideShowInterval.Text)

        ' The show starts at the selected wallpaper, or at the first one when nothing is selected.
        lSSIndex = lstWallPapers.SelectedIndex
        If lSSIndex < 0 Then lSSIndex = 0

        ' A blank form the size of the primary monitor is shown behind the slides. SlideShow is
        ' then called directly, so the first slide appears at once instead of after one timer
        ' interval.
        BlankScreen = frmBlankScreen
        BlankScreen.Size = SystemInformation.PrimaryMonitorSize
        BlankScreen.Show()
        SlideShow()

    End Sub

    ''' <summary>
    ''' Shows the image at lSSIndex in the frmDisplayImage form, non-modally, so the slide timer
    ''' keeps running. The image is kept in the class field bm, and a missing file is reported
    ''' instead of shown.
    ''' </summary>
    Private Sub SlideShow()

        If File.Exists(lstWallPapers.Items(lSSIndex).ToString) = True Then
            bm = New Bitmap(lstWallPapers.Items(lSSIndex).ToString)

            DisplayImage = frmDisplayImage
            DisplayImage.pctImage.Image = bm

            'File length
            Dim finfo As New FileInfo(lstWallPapers.Items(lSSIndex).ToString)
            Dim lFileSize As Long = finfo.Length
            ' Slides show the last write time, while the click preview shows the creation time.
            Dim dCreationDate As Date = finfo.LastWriteTime

            ' The caption adds a position such as "[4 of 12]" to the name, size and date that the
            ' click preview shows.
            DisplayImage.lblFileName.Text = lstWallPapers.Items(lSSIndex).Substring( _
                                            lstWallPapers.Items(lSSIndex).LastIndexOf("\") + 1) & _
                                            " [" & bm.Width.ToString & " x " & bm.Height.ToString & "] (" & _
                                            sGetFileSize(lFileSize) & ") {" & dCreationDate & "}" & " [" & Format(lSSIndex + 1, "#,###") & " of " & Format(lstWallPapers.Items.Count, "#,###") & "]"
            DisplayImage.pctImage.SizeMode = PictureBoxSizeMode.Zoom

            DisplayImage.Size = SystemInformation.PrimaryMonitorSize
            DisplayImage.TopMost = True
            DisplayImage.Show()
        Else
            MessageBox.Show("""" & lstWallPapers.Items(lSSIndex).ToString & """ not found!", "ERROR", MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
        End If

        ' The index moves on after each slide, a missing one too, and wraps to the first after the last.
        lSSIndex += 1
        If lSSIndex >= lstWallPapers.Items.Count Then lSSIndex = 0

    End Sub

    Private Sub cboPCType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPCType.SelectedIndexChanged

        If bIgnored = True Then Exit Sub
        hshAppSettings("Settings_PCType") = cboPCType.SelectedIndex

        bRestart = True
        TRUECLOSED = True

        Me.Close()

    End Sub

    Private Sub cboSlideShowInterval_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSlideShowInterval.SelectedIndexChanged
        hshAppSettings("Settings_SlideShowInterval") = cboSlideShowInterval.SelectedIndex
    End Sub

    Private Sub btnDeleteFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDeleteFile.Click

        ' A wallpaper must be selected; with none, nothing happens.
        If lstWallPapers.SelectedIndex = -1 Then Exit Sub
        Dim iAnswer As Integer = MessageBox.Show("Are you sure you want to delete """ & lstWallPapers.SelectedItems(0).ToString & """ from your hard drive?", _
                                              "WARNING!", MessageBoxButtons.YesNo, _
                                              MessageBoxIcon.Warning)

        If iAnswer = DialogResult.No Then 'DO NOT DELETE FILE ?
            Exit Sub
        End If

        'DELETE FILE
        Dim sFile As String = lstWallPapers.SelectedItems(0).ToString
        ' bClick is cleared so that removing the item does not fire a preview of another entry.
        bClick = False
        lstWallPapers.Items.Remove(sFile)
        bClick = True

        UpdateImageList()
        ' The entry leaves the list, and the list is saved, before the file is deleted. A failed
        ' delete therefore still leaves the entry out of the saved list.
        SaveWallpapers()

        Try
            File.Delete(sFile)
        Catch ex As Exception
            ' The title includes Err.Number, which the Catch block fills in along with
            ' Err.Description.
            MessageBox.Show(Err.Description, "ERROR " & Err.Number, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    Private Sub MenuItem24_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem24.Click
        ' The menu check mark decides whether both the status strip and its label are shown.
        MenuItem24.Checked = Not MenuItem24.Checked
        StatusStrip1.Visible = MenuItem24.Checked
        ToolStripStatusLabel1.Visible = MenuItem24.Checked
    End Sub

    'TASK BAR & TRAY ICONS TOOL
    Private Sub Button3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button3.Click

        ' sAppPath is joined with no separator, so it is expected to end with one. Unlike
        ' LaunchEXE, this call sets no working directory.
        Dim sEXE As String = sAppPath & "taskbartrayicons.exe"

        If File.Exists(sEXE) = True Then

            Dim ExecDOS As New System.Diagnostics.ProcessStartInfo()
            ExecDOS.FileName = sEXE
            Process.Start(ExecDOS)

        Else
            MessageBox.Show("Missing """ & sEXE & """", "WARNING!")
        End If

    End Sub

    Private Sub mnuSetPassword_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSetPassword.Click
        'SET ADMIN PASSWORD

        'get old master password
        Dim iSetMasterPassword As New frmSetPassword
        ' The stored first line of the account file is passed through CDSSLIB.DECRYPT. A result of
        ' "none" or "" means no password is set, and the new one is asked for directly.
        Dim strDecryptMasterPWD As String = CDSSLIB.DECRYPT(sGetMasterPassword)

        'COMPARE TO BLANK PASSWORD
        If strDecryptMasterPWD <> "none" And strDecryptMasterPWD <> "" Then

            Dim iGetMasterPassword As New frmGetPasword
            ' PASSWORD carries the prompt text into frmGetPasword and the entered text back out.
            iGetMasterPassword.PASSWORD = "MASTER PASSWORD?"
            iGetMasterPassword.ShowDialog()

            'Customer sets new master password #"
            Select Case iGetMasterPassword.PASSWORD

                ' This case comes first so that an empty entry exits instead of counting as a
                ' wrong password. VB string comparison treats Nothing and "" as equal.
                Case Is = vbNullString
                    Exit Sub
                Case Is <> strDecryptMasterPWD 'Incorrect password

                    ' After a wrong password, control falls through to the final save block below.
                    MessageBox.Show("Incorrect password!", "WARNING!")
                Case Is = strDecryptMasterPWD 'SET NEW MASER PWD

                    iSetMasterPassword.ShowDialog()

                    Select Case iSetMasterPassword.NEWPASSWORD
                        Case Is <> vbNullString
                            bSetMasterPassword(iSetMasterPassword.NEWPASSWORD)
                    End Select

            End Select
        Else
            iSetMasterPassword.ShowDialog()
        End If

        'SAVE NEW MASTER MASTER 
        Select Case iSetMasterPassword.NEWPASSWORD
            Case Is <> vbNullString
                bSetMasterPassword(iSetMasterPassword.NEWPASSWORD)
        End Select

    End Sub

    Private Sub chkPasswordRequired_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPasswordRequired.CheckedChanged
        'requires passwords on startup, opening preference & security pages
        If bLoading = True Then Exit Sub

        ' Unchecking the box needs the current password. A cancelled or wrong entry checks the box
        ' again, while a correct one stores "none" as the password.
        If chkPasswordRequired.Checked = False Then
            'get old master password"
            Dim strDecryptMasterPWD As String = CDSSLIB.DECRYPT(sGetMasterPassword)

            'COMPARE TO BLANK PASSWORD
            If strDecryptMasterPWD <> "none" Then

                Dim iGetMasterPassword As New frmGetPasword
                iGetMasterPassword.PASSWORD = "MASTER PASSWORD?"
                iGetMasterPassword.ShowDialog()

                Dim sMPWD As String = iGetMasterPassword.PASSWORD

                If sMPWD Is Nothing Then
                    bLoading = True
                    ' bLoading is set before the box is checked again in code, so the handler that
                    ' fires from it exits at once.
                    chkPasswordRequired.Checked = True
                Else
                    If sMPWD = strDecryptMasterPWD Then
                        bSetMasterPassword("none")
                    Else
                        MessageBox.Show("Incorrect password!", "WARNING!")
                        bLoading = True
                        chkPasswordRequired.Checked = True
                    End If
                End If

            End If
        Else
            'SET THE REQUIRED MASTER PASSWORD
            mnuSetPassword.PerformClick()
        End If

        ' bLoading is cleared here, after any re-check in code, so the next change made by the
        ' user is handled.
        bLoading = False

    End Sub

    ''' <summary>
    ''' Returns the first line of sAccountFile as stored. It returns Nothing when the file is
    ''' missing, is empty, or begins with an empty line. A read error is shown, and End then stops
    ''' the whole application.
    ''' </summary>
    Private Function sGetMasterPassword() As String
        If File.Exists(sAccountFile) = True Then
            Dim oReader As StreamReader = Nothing
            Try
                oReader = File.OpenText(sAccountFile)
                Dim sFirstLine As String = oReader.ReadLine()
                If sFirstLine = Nothing Then Return Nothing
                If sFirstLine.Length > 0 Then
                    Return sFirstLine
                End If

            Catch ex As SystemException

                MessageBox.Show(ex.ToString, "ERROR RETRIEVING PASSWORD!")
                End
            Finally

                oReader.Close()
            End Try

        End If

        Return Nothing

    End Function

    Private Function bSetMasterPassword(ByVal sPWD As String) As Boolean

        'store pwd in file
        Dim i As Integer = 0
        Dim arrTextLines(1) As String
        If File.Exists(sAccountFile) = True Then
            Dim oReader As StreamReader = Nothing
            Try
                oReader = File.OpenText(sAccountFile)
                Do While oReader.Peek <> -1
                    arrTextLines(i) = oReader.ReadLine
                    i += 1
                    ReDim Preserve arrTextLines(i)
                Loop

            Catch ex As SystemException
                MessageBox.Show(ex.ToString)
                End
            Finally
                oReader.Close()
            End Try

        End If

        ' File.CreateText overwrites any existing file. When no file existed, i is 0, and only the
        ' password line is written.
        Dim oWriter As StreamWriter = File.CreateText(sAccountFile)

        oWriter.WriteLine(CDSSLIB.ENCRYPT(sPWD))
        Dim c As Integer
        For c = 1 To i - 1
            oWriter.WriteLine(arrTextLines(c))
        Next
        oWriter.Flush()
        oWriter.Close()
        oWriter.Dispose()
        oWriter = Nothing

    End Function

#End Region

End Class
