Imports IconTray

''' <summary>
''' Checks wallpaper categories, lists, timers, the slide show and display settings on a fresh
''' Form1. Nature and AddImages create the category and feed the file dialog, and each Category call
''' reads the .dat file the list was saved to.
''' </summary>
Public Class WallpaperTests
    Inherits Form1TestBase

    Public Sub New(ByVal fixture As IconTrayFixture)
        MyBase.New(fixture)
    End Sub

    <Fact>
    Public Sub CategoriesAreAddedRemovedAndCleared()
        ' Nature creates the category and fills it with a.jpg through the file dialog.
        Nature("a.jpg")
        qAnswers.Enqueue(Typed("City"))
        f.Button1.PerformClick()
        ' The second "City" is refused with a message, and the label still counts two categories.
        qAnswers.Enqueue(Typed("City"))
        f.Button1.PerformClick()
        Assert.Equal("""City"" already exists!", lstSeen.Last())
        Assert.Equal("Desktop Wallpaper Categories (2)", f.lblWallpaperCategories.Text)
        f.lstCategories.SelectedItem = "City"
        AddImages("c.gif")
        ' Removing the selected category, confirmed with Yes, deletes its .dat file.
        qAnswers.Enqueue(Yes)
        f.Button2.PerformClick()
        Assert.False(File.Exists(Path.Combine(sDir, "City.dat")))
        Assert.Equal({"Nature"}, f.lstCategories.Items.Cast(Of String))
        ' A re-added "City" starts with an empty list, not with the removed category's pictures.
        qAnswers.Enqueue(Typed("City"))
        f.Button1.PerformClick()
        f.lstCategories.SelectedItem = "City"
        Assert.Empty(f.lstWallPapers.Items)
        f.btnSelectFolder.PerformClick() 'cancelled: the list is saved as it is
        Assert.Empty(Category("City"))
        qAnswers.Enqueue(Yes)
        ' Clearing, once confirmed, deletes every category file and empties the list.
        f.btnClearCategories.PerformClick()
        Assert.False(File.Exists(Path.Combine(sDir, "Nature.dat")))
        Assert.Empty(f.lstCategories.Items)
        f.Button2.PerformClick() 'no category to remove
        Assert.Equal("Desktop Wallpaper Categories (0)", f.lblWallpaperCategories.Text)
    End Sub

    <Fact>
    Public Sub WallpapersAreAddedRemovedClearedAndDeleted()
        Nature("a.jpg", "c.gif")
        Assert.Equal({Pic("a.jpg"), Pic("c.gif")}, Category("Nature"))
        ' The folder dialog starts at sPics and is answered OK: of the four pictures only b.bmp is
        ' new and d.png is not taken, hence one import.
        hshAppSettings("Settings_SelectedPath") = sPics
        qAnswers.Enqueue(OK)
        f.btnSelectFolder.PerformClick()
        Assert.Equal("1 files imported to wallapers list.", lstSeen.Last())
        Assert.Equal({Pic("a.jpg"), Pic("b.bmp"), Pic("c.gif")}, Category("Nature"))
        f.lstWallPapers.SelectedIndex = 2
        qAnswers.Enqueue(Yes)
        ' Removing, confirmed with Yes, drops c.gif from the list and from the saved category.
        f.btnRemoveImages.PerformClick()
        Assert.Equal({Pic("a.jpg"), Pic("b.bmp")}, Category("Nature"))
        f.lstWallPapers.SelectedIndex = 1
        qAnswers.Enqueue(Yes)
        ' Deleting removes the file itself as well as its entry.
        f.btnDeleteFile.PerformClick()
        Assert.False(File.Exists(Pic("b.bmp")))
        Assert.Equal({Pic("a.jpg")}, Category("Nature"))
        qAnswers.Enqueue(Yes)
        f.btnClearWallpapersList.PerformClick()
        Assert.Empty(f.lstWallPapers.Items)
        ' A cleared list is saved as one Nothing element, not as an empty array.
        Assert.Equal(New String() {Nothing}, Category("Nature"))
        f.btnDeleteFile.PerformClick() 'none selected
    End Sub

    <Fact>
    Public Sub SelectingAWallpaperShowsItsPropertiesAndPreview()
        Nature("a.jpg", "c.gif")
        f.lstWallPapers.SelectedIndex = 1
        Dim fi As New FileInfo(Pic("c.gif"))
        ' The properties read "[width x height] (length Bytes) {creation time}", here [20 x 10]
        ' for c.gif.
        Assert.Equal("[20 x 10] (" & fi.Length & " Bytes) {" & fi.CreationTime & "}", f.lblImageProperties.Text)
        ' The preview is shown modally, so it is in lstForms and the Idle handler closes it.
        Dim preview As frmDisplayImage = lstForms.OfType(Of frmDisplayImage).Single()
        Assert.StartsWith(Pic("c.gif") & " [20 x 10]", preview.lblFileName.Text)
    End Sub

    <Fact>
    Public Sub SetWallpaperGivesTheHelperPathAndResizeMode()
        Nature("a.jpg")
        ' The resize index is stored as an Integer.
        f.cboResizeMode.SelectedIndex = 0
        Assert.Equal(0, hshAppSettings("Settings_ResizeModeIndex"))
        f.btnSetWallPaper.PerformClick()
        f.cboResizeMode.SelectedIndex = 1
        f.btnSetWallPaper.PerformClick()
        ' The helper gets the picture path and the resize index as its two arguments.
        Assert.True(Logged("SetWallPaper.exe " & Pic("a.jpg") & " 0"))
        Assert.True(Logged("SetWallPaper.exe " & Pic("a.jpg") & " 1"))
    End Sub

    <Fact>
    Public Sub AutomaticChangeMovesThePointerWrapsAndSetsTheWallpaper()
        Nature("a.jpg", "b.bmp", "c.gif")
        ' Index 2 sets a 5000 ms timer.
        f.cboWallpaperInterval.SelectedIndex = 2
        For Each sName As String In {"b.bmp", "c.gif", "a.jpg"}
            ' dtWP is moved 10 s back so that the tick counts as due; each tick is expected to
            ' move to the next picture, from a.jpg through c.gif and back to a.jpg.
            Field("dtWP") = Now.AddSeconds(-10)
            Run("aTimerDateTime_Tick", f.aTimerDateTime, EventArgs.Empty)
            ' Mode 1 is the first-start resize mode.
            Assert.True(Logged("SetWallPaper.exe " & Pic(sName) & " 1"))
            Assert.Equal(Pic(sName), f.lstWallPapers.SelectedItem)
        Next
        ' After the wrap the pointer is stored as the string "0".
        Assert.Equal("0", hshAppSettings("Settings_WallPaperPointer"))
    End Sub

    <Fact>
    Public Sub WallpaperIntervalSetsTheTimerAndWhichTicksChange()
        ' Pairs of interval index and expected timer milliseconds: 0 gives 60000, 2 gives 5000, 6
        ' gives 45000, and 7, 8 and 18 all give 60000; the index is what gets stored.
        For Each p As Integer() In {({0, 60000}), ({2, 5000}), ({6, 45000}), ({7, 60000}), ({8, 60000}), ({18, 60000})}
            f.cboWallpaperInterval.SelectedIndex = p(0)
            Assert.Equal(p(1), f.aTimerDateTime.Interval)
            Assert.Equal(p(0), hshAppSettings("Settings_WallPaperInterval"))
        Next
        ' With no pictures yet, a long-due tick and Set Wallpaper are expected to run without
        ' error.
        Field("dtWP") = Now.AddSeconds(-100000) 'no wallpapers yet
        Run("aTimerDateTime_Tick", f.aTimerDateTime, EventArgs.Empty)
        f.btnSetWallPaper.PerformClick()
        Nature("a.jpg", "b.bmp")
        ' Rows are interval index, seconds since dtWP and expected selection: index 0 after 100 s
        ' and index 1 after 100000 s leave it alone, index 3 after 5 s also does, and after 10 s
        ' it moves to 1.
        For Each p As Integer() In {({0, 100, 0}), ({1, 100000, 0}), ({3, 5, 0}), ({3, 10, 1})}
            f.lstWallPapers.SelectedIndex = 0
            f.cboWallpaperInterval.SelectedIndex = p(0)
            Field("dtWP") = Now.AddSeconds(-p(1))
            Run("aTimerDateTime_Tick", f.aTimerDateTime, EventArgs.Empty)
            Assert.Equal(p(2), f.lstWallPapers.SelectedIndex)
        Next
    End Sub

    <Fact>
    Public Sub SlideShowShowsEachInTurnPastTheLastAndStopsOnAClick()
        f.btnSlideShow.PerformClick() 'no wallpapers: no show
        Nature("a.jpg", "b.bmp", "c.gif")
        f.lstWallPapers.SelectedIndex = 2
        Dim nPreviews As Integer = lstForms.Count
        ' Index 0 gives a 3000 ms show.
        f.cboSlideShowInterval.SelectedIndex = 0
        f.btnSlideShow.PerformClick()
        ' Stopped so that ticks happen only when the test calls TimerSlideShow_Tick.
        f.TimerSlideShow.Stop()
        Assert.Equal(3000, f.TimerSlideShow.Interval)
        Assert.True(BlankScreen.Visible)
        ' The show starts at the selected picture, c.gif, and the tick wraps around to a.jpg.
        Assert.StartsWith(Pic("c.gif") & " [", DisplayImage.lblFileName.Text)
        Run("TimerSlideShow_Tick", f.TimerSlideShow, EventArgs.Empty)
        Assert.StartsWith(Pic("a.jpg") & " [", DisplayImage.lblFileName.Text)
        Assert.True(DisplayImage.Visible)
        ' A click on the modeless picture window sets bSSCancel and closes the backdrop; the next
        ' tick stops the timer and leaves the selection at 1.
        Click(DisplayImage)
        Assert.True(bSSCancel)
        Assert.True(BlankScreen.IsDisposed)
        Run("TimerSlideShow_Tick", f.TimerSlideShow, EventArgs.Empty)
        Assert.False(f.TimerSlideShow.Enabled)
        Assert.Equal(1, f.lstWallPapers.SelectedIndex)
        ' Modeless windows are not recorded, so the count is unchanged over the show.
        Assert.Equal(nPreviews, lstForms.Count)
        File.Delete(Pic("b.bmp")) 'a missing wallpaper is told of and passed over
        f.btnSlideShow.PerformClick()
        f.TimerSlideShow.Stop()
        ' The show restarts from b.bmp at selection 1; its missing file is reported, and the tick
        ' moves on to c.gif.
        Assert.Equal("""" & Pic("b.bmp") & """ not found!", lstSeen.Last())
        Run("TimerSlideShow_Tick", f.TimerSlideShow, EventArgs.Empty)
        Assert.StartsWith(Pic("c.gif") & " [", DisplayImage.lblFileName.Text)
        Click(DisplayImage)
        Run("TimerSlideShow_Tick", f.TimerSlideShow, EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub FontsColoursAndPreviewSettingAreKept()
        qAnswers.Enqueue(Sub(d)
                             ' The answer changes the dialog's font before OK, as a user's pick
                             ' would.
                             f.FontDialog1.Font = New Font(f.FontDialog1.Font.FontFamily, 14, FontStyle.Bold)
                             d.DialogResult = DialogResult.OK
                         End Sub)
        f.btnFonts.PerformClick()
        ' The size is stored as a Single and boldness as a Boolean, and the list takes the font.
        Assert.Equal(14.0F, hshAppSettings("Settings_FontSize"))
        Assert.True(hshAppSettings("Settings_FontBold"))
        Assert.True(f.lstWallPapers.Font.Bold)
        f.chkAllowMultiplePreviewImages.Checked = True
        Assert.True(hshAppSettings("Settings_AllowMultiplePreviewImages"))
        qAnswers.Enqueue(Sub(d)
                             f.ColorDialog1.Color = Color.Yellow
                             d.DialogResult = DialogResult.OK
                         End Sub)
        ' The colour label opens the dialog on Click, raised here through OnClick.
        Click(f.lblBackColor)
        Assert.Equal(Color.Yellow.ToArgb, f.lstWallPapers.BackColor.ToArgb)
        Assert.Equal(Color.Yellow.ToArgb, f.lblBackColor.BackColor.ToArgb)
    End Sub

    <Fact>
    Public Sub BackAndForeColourMayNotBeEqual()
        Dim cFore As Color = f.lblForeColor.BackColor, cBack As Color = f.lblBackColor.BackColor
        qAnswers.Enqueue(Sub(d)
                             ' An unnamed ARGB copy of the other label's colour, as a dialog
                             ' returns it.
                             f.ColorDialog1.Color = Color.FromArgb(cFore.ToArgb)
                             d.DialogResult = DialogResult.OK
                         End Sub)
        Click(f.lblBackColor)
        qAnswers.Enqueue(Sub(d)
                             f.ColorDialog1.Color = Color.FromArgb(cBack.ToArgb)
                             d.DialogResult = DialogResult.OK
                         End Sub)
        Click(f.lblForeColor)
        ' Each way round, the pick is refused with a message and both labels keep their colours.
        Assert.Equal(2, lstSeen.Where(Function(s) s = "Backcolor cannot be the same with forecolor!").Count())
        Assert.Equal(cBack, f.lblBackColor.BackColor)
        Assert.Equal(cFore, f.lblForeColor.BackColor)
    End Sub

    <Fact>
    Public Sub CategoriesListsAndSettingsSurviveARestart()
        Nature("a.jpg", "c.gif")
        f.cboResizeMode.SelectedIndex = 0
        f.cboWallpaperInterval.SelectedIndex = 0
        f.chkAllowDuplicateWallpapers.Checked = True
        f.lblBackColor.BackColor = Color.Yellow
        ' MenuItem2 ends the form; with hshAppSettings cleared, everything the new Form1 shows has
        ' to be reloaded.
        f.MenuItem2.PerformClick()
        hshAppSettings.Clear()
        ' f is replaced, so the base Dispose ends this new form.
        f = New Form1
        f.Show()
        Assert.Equal({"Nature"}, f.lstCategories.Items.Cast(Of String))
        Assert.Equal({Pic("a.jpg"), Pic("c.gif")}, Items())
        Assert.Equal(0, f.cboResizeMode.SelectedIndex)
        Assert.Equal(0, f.cboWallpaperInterval.SelectedIndex)
        Assert.True(f.chkAllowDuplicateWallpapers.Checked)
        Assert.Equal(Color.Yellow.ToArgb, f.lstWallPapers.BackColor.ToArgb)
    End Sub

    <Fact>
    Public Sub DuplicatesAreAddedOnlyWhenAllowed()
        Nature("a.jpg")
        ' With duplicates off, a.jpg added again is skipped, and the folder adds only b.bmp and
        ' c.gif.
        AddImages("a.jpg")
        hshAppSettings("Settings_SelectedPath") = sPics
        qAnswers.Enqueue(OK)
        f.btnSelectFolder.PerformClick()
        Assert.Equal({Pic("a.jpg"), Pic("b.bmp"), Pic("c.gif")}, Items())
        f.chkAllowDuplicateWallpapers.Checked = True
        AddImages("a.jpg")
        qAnswers.Enqueue(OK)
        f.btnSelectFolder.PerformClick()
        ' With duplicates on, the first, the added and the folder copies of a.jpg make three, and
        ' 3 + 1 + 3 = 7 entries are saved in the category.
        Assert.Equal(3, Items().Count(Function(s) s = Pic("a.jpg")))
        Assert.Equal(7, Category("Nature").Length)
    End Sub

    <Fact>
    Public Sub FileSizeIsGivenInBytesKBMBOrGB()
        ' 1048575 bytes is 1023.999 KB and is shown rounded as "1024 KB", yet it stays below the 1
        ' MB step at 1048576.
        For Each p As Object() In {({0L, "0 Bytes"}), ({1L, "1 Bytes"}), ({1023L, "1023 Bytes"}), ({1024L, "1 KB"}), ({1536L, "1.5 KB"}),
                                   ({1048575L, "1024 KB"}), ({1048576L, "1 MB"}), ({1073741824L, "1 GB"}), ({1610612736L, "1.5 GB"})}
            Assert.Equal(p(1), Run("sGetFileSize", p(0)))
        Next
    End Sub
End Class
