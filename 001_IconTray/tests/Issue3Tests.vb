Imports System.Drawing.Imaging
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports IconTray

'Form1 and the files and statics it shares are one per process: the test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'A started Form1 with first-start settings, pictures to use, the stand-ins it starts beside it, and an
'Application.Idle handler that answers each modal window with the next of qAnswers or else closes it.
Public MustInherit Class Issue34Base
    Implements IClassFixture(Of IconTrayFixture), IDisposable

    Protected ReadOnly qAnswers As New Queue(Of Action(Of Form))
    Protected ReadOnly lstForms As New List(Of Form) 'every modal window, in order
    Protected ReadOnly lstSeen As New List(Of String) 'the message (MessageBox) or title of each
    Private ReadOnly lstOpen As New List(Of Form) 'answered and still shown (a dialog component reuses its window)
    Protected ReadOnly sDir As String = Application.StartupPath
    Protected ReadOnly sPics As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Protected f As Form1
    Private ReadOnly sBeside() As String = {"SetWallPaper.exe", "forcepctosleep.exe", "taskbartrayicons.exe"}
    Private ReadOnly sLeft() As String = {"IconTray.cfg", "Categories.dat", "Accounts.dat", "Nature.dat", "City.dat"}

    Public Sub New(ByVal fixture As IconTrayFixture)
        Dim sBase As String = AppDomain.CurrentDomain.BaseDirectory
        For Each s As String In sBeside
            File.Copy(Path.Combine(sBase, s), Path.Combine(sDir, s), True)
        Next
        For Each s As String In sLeft
            File.Delete(Path.Combine(sDir, s))
        Next
        Environment.SetEnvironmentVariable("windir", Path.GetFullPath(Path.Combine(sBase, "../../../../../stubs/bin")))
        Directory.CreateDirectory(sPics)
        Picture("a.jpg", 320, 200, ImageFormat.Jpeg)
        Picture("b.bmp", 64, 48, ImageFormat.Bmp)
        Picture("c.gif", 20, 10, ImageFormat.Gif)
        Picture("d.png", 5, 5, ImageFormat.Png)
        File.WriteAllText(Environment.GetEnvironmentVariable("STUBS_LOG"), "")
        AddHandler Application.Idle, AddressOf Answer
        StartForm()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not f.IsDisposed Then f.MenuItem2.PerformClick()
        RemoveHandler Application.Idle, AddressOf Answer
        For Each s As String In sBeside.Concat(sLeft)
            File.Delete(Path.Combine(sDir, s))
        Next
        Directory.Delete(sPics, True)
    End Sub

    'a new Form1 started with the settings of a first start (no IconTray.cfg is left)
    Protected Sub StartForm()
        f = New Form1
        hshAppSettings.Clear()
        Run("InitializeAllSettings")
        f.Show()
        lstForms.Clear() 'the trial's "days remained." message
        lstSeen.Clear()
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        lstOpen.RemoveAll(Function(o) Not o.Visible)
        For Each d As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Modal AndAlso o.Visible AndAlso Not lstOpen.Contains(o)).ToArray()
            Dim fi As FieldInfo = d.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            lstOpen.Add(d)
            lstForms.Add(d)
            lstSeen.Add(If(fi Is Nothing, d.Text, CStr(fi.GetValue(d))))
            If qAnswers.Count > 0 Then qAnswers.Dequeue()(d) Else d.Close()
        Next
    End Sub

    'answers: fill the text boxes in tab order and press OK; press Yes; pick files; close with OK
    Protected Shared Function Typed(ByVal ParamArray sText() As String) As Action(Of Form)
        Return Sub(d)
                   Dim tb() As TextBox = Controls(d).OfType(Of TextBox).OrderBy(Function(t) t.TabIndex).ToArray()
                   For i As Integer = 0 To sText.Length - 1
                       tb(i).Text = sText(i)
                   Next
                   Controls(d).OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
               End Sub
    End Function

    Protected Shared ReadOnly Yes As Action(Of Form) = Sub(d) d.DialogResult = DialogResult.Yes
    Protected Shared ReadOnly OK As Action(Of Form) = Sub(d) d.DialogResult = DialogResult.OK

    'Add Wallpaper(s) picking the pictures by name (a new file dialog each time: Mono's hangs when reused)
    Protected Sub AddImages(ByVal ParamArray sNames() As String)
        f.OpenFileDialog1 = New OpenFileDialog With {.Multiselect = True}
        qAnswers.Enqueue(Sub(d)
                             Controls(d).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = String.Join(" ", sNames.Select(Function(s) """" & Pic(s) & """"))
                             Controls(d).OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                         End Sub)
        f.btnSelectImages.PerformClick()
    End Sub

    Private Shared Function Controls(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(k) {k}.Concat(Controls(k)))
    End Function

    Protected Function Pic(ByVal sName As String) As String
        Return Path.Combine(sPics, sName)
    End Function

    Private Sub Picture(ByVal sName As String, ByVal w As Integer, ByVal h As Integer, ByVal fmt As ImageFormat)
        Using bm As New Bitmap(w, h)
            bm.Save(Pic(sName), fmt)
        End Using
    End Sub

    'Form1's own private members
    Protected Function Run(ByVal sName As String, ByVal ParamArray args() As Object) As Object
        Return GetType(Form1).GetMethod(sName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, args)
    End Function

    Protected Property Field(ByVal sName As String) As Object
        Get
            Return GetType(Form1).GetField(sName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
        End Get
        Set(ByVal value As Object)
            GetType(Form1).GetField(sName, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, value)
        End Set
    End Property

    Protected Shared Sub Click(ByVal c As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    'waits up to 5 s for a stand-in to record the line
    Protected Shared Function Logged(ByVal sLine As String) As Boolean
        For i As Integer = 1 To 50
            If File.ReadAllLines(Environment.GetEnvironmentVariable("STUBS_LOG")).Contains(sLine) Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    Protected Function Category(ByVal sName As String) As String()
        Using fs As New FileStream(Path.Combine(sDir, sName & ".dat"), FileMode.Open)
            Return CType(New BinaryFormatter().Deserialize(fs), String())
        End Using
    End Function

    Protected Function Items() As String()
        Return f.lstWallPapers.Items.Cast(Of String).ToArray()
    End Function

    'a category "Nature" holding the given pictures
    Protected Sub Nature(ByVal ParamArray sNames() As String)
        qAnswers.Enqueue(Typed("Nature"))
        f.Button1.PerformClick()
        f.lstCategories.SelectedItem = "Nature"
        AddImages(sNames)
    End Sub
End Class

Public Class Issue3Tests
    Inherits Issue34Base

    Public Sub New(ByVal fixture As IconTrayFixture)
        MyBase.New(fixture)
    End Sub

    <Fact>
    Public Sub CategoriesAreAddedRemovedAndCleared()
        Nature("a.jpg")
        qAnswers.Enqueue(Typed("City"))
        f.Button1.PerformClick()
        qAnswers.Enqueue(Typed("City"))
        f.Button1.PerformClick()
        Assert.Equal("""City"" already exists!", lstSeen.Last())
        Assert.Equal("Desktop Wallpaper Categories (2)", f.lblWallpaperCategories.Text)
        f.lstCategories.SelectedItem = "City"
        AddImages("c.gif")
        qAnswers.Enqueue(Yes)
        f.Button2.PerformClick()
        Assert.False(File.Exists(Path.Combine(sDir, "City.dat")))
        Assert.Equal({"Nature"}, f.lstCategories.Items.Cast(Of String))
        qAnswers.Enqueue(Typed("City"))
        f.Button1.PerformClick()
        f.lstCategories.SelectedItem = "City"
        Assert.Empty(f.lstWallPapers.Items)
        qAnswers.Enqueue(Yes)
        f.btnClearCategories.PerformClick()
        Assert.False(File.Exists(Path.Combine(sDir, "Nature.dat")))
        Assert.Empty(f.lstCategories.Items)
        Assert.Equal("Desktop Wallpaper Categories (0)", f.lblWallpaperCategories.Text)
    End Sub

    <Fact>
    Public Sub WallpapersAreAddedRemovedClearedAndDeleted()
        Nature("a.jpg", "c.gif")
        Assert.Equal({Pic("a.jpg"), Pic("c.gif")}, Category("Nature"))
        hshAppSettings("Settings_SelectedPath") = sPics
        qAnswers.Enqueue(OK)
        f.btnSelectFolder.PerformClick()
        Assert.Equal("1 files imported to wallapers list.", lstSeen.Last())
        Assert.Equal({Pic("a.jpg"), Pic("b.bmp"), Pic("c.gif")}, Category("Nature"))
        f.lstWallPapers.SelectedIndex = 2
        qAnswers.Enqueue(Yes)
        f.btnRemoveImages.PerformClick()
        Assert.Equal({Pic("a.jpg"), Pic("b.bmp")}, Category("Nature"))
        f.lstWallPapers.SelectedIndex = 1
        qAnswers.Enqueue(Yes)
        f.btnDeleteFile.PerformClick()
        Assert.False(File.Exists(Pic("b.bmp")))
        Assert.Equal({Pic("a.jpg")}, Category("Nature"))
        qAnswers.Enqueue(Yes)
        f.btnClearWallpapersList.PerformClick()
        Assert.Empty(f.lstWallPapers.Items)
        Assert.Equal(New String() {Nothing}, Category("Nature"))
    End Sub

    <Fact>
    Public Sub SelectingAWallpaperShowsItsPropertiesAndPreview()
        Nature("a.jpg", "c.gif")
        f.lstWallPapers.SelectedIndex = 1
        Dim fi As New FileInfo(Pic("c.gif"))
        Assert.Equal("[20 x 10] (" & fi.Length & " Bytes) {" & fi.CreationTime & "}", f.lblImageProperties.Text)
        Dim preview As frmDisplayImage = lstForms.OfType(Of frmDisplayImage).Single()
        Assert.StartsWith(Pic("c.gif") & " [20 x 10]", preview.lblFileName.Text)
    End Sub

    <Fact>
    Public Sub SetWallpaperGivesTheHelperPathAndResizeMode()
        Nature("a.jpg")
        f.cboResizeMode.SelectedIndex = 0
        Assert.Equal(0, hshAppSettings("Settings_ResizeModeIndex"))
        f.btnSetWallPaper.PerformClick()
        f.cboResizeMode.SelectedIndex = 1
        f.btnSetWallPaper.PerformClick()
        Assert.True(Logged("SetWallPaper.exe " & Pic("a.jpg") & " 0"))
        Assert.True(Logged("SetWallPaper.exe " & Pic("a.jpg") & " 1"))
    End Sub

    <Fact>
    Public Sub AutomaticChangeMovesThePointerWrapsAndSetsTheWallpaper()
        Nature("a.jpg", "b.bmp", "c.gif")
        f.cboWallpaperInterval.SelectedIndex = 2
        For Each sName As String In {"b.bmp", "c.gif", "a.jpg"}
            Field("dtWP") = Now.AddSeconds(-10)
            Run("aTimerDateTime_Tick", f.aTimerDateTime, EventArgs.Empty)
            Assert.True(Logged("SetWallPaper.exe " & Pic(sName) & " 1"))
            Assert.Equal(Pic(sName), f.lstWallPapers.SelectedItem)
        Next
        Assert.Equal("0", hshAppSettings("Settings_WallPaperPointer"))
    End Sub

    <Fact>
    Public Sub WallpaperIntervalSetsTheTimerAndWhichTicksChange()
        For Each p As Integer() In {({0, 60000}), ({2, 5000}), ({6, 45000}), ({7, 60000}), ({8, 60000}), ({18, 60000})}
            f.cboWallpaperInterval.SelectedIndex = p(0)
            Assert.Equal(p(1), f.aTimerDateTime.Interval)
            Assert.Equal(p(0), hshAppSettings("Settings_WallPaperInterval"))
        Next
        Nature("a.jpg", "b.bmp")
        For Each p As Integer() In {({0, 100, 0}), ({1, 100000, 0}), ({3, 5, 0}), ({3, 11, 1})}
            f.lstWallPapers.SelectedIndex = 0
            f.cboWallpaperInterval.SelectedIndex = p(0)
            Field("dtWP") = Now.AddSeconds(-p(1))
            Run("aTimerDateTime_Tick", f.aTimerDateTime, EventArgs.Empty)
            Assert.Equal(p(2), f.lstWallPapers.SelectedIndex)
        Next
    End Sub

    <Fact>
    Public Sub SlideShowShowsEachInTurnPastTheLastAndStopsOnAClick()
        Nature("a.jpg", "b.bmp", "c.gif")
        f.lstWallPapers.SelectedIndex = 2
        Dim nPreviews As Integer = lstForms.Count
        f.cboSlideShowInterval.SelectedIndex = 0
        f.btnSlideShow.PerformClick()
        f.TimerSlideShow.Stop()
        Assert.Equal(3000, f.TimerSlideShow.Interval)
        Assert.True(BlankScreen.Visible)
        Assert.StartsWith(Pic("c.gif") & " [", DisplayImage.lblFileName.Text)
        Run("TimerSlideShow_Tick", f.TimerSlideShow, EventArgs.Empty)
        Assert.StartsWith(Pic("a.jpg") & " [", DisplayImage.lblFileName.Text)
        Assert.True(DisplayImage.Visible)
        Click(DisplayImage)
        Assert.True(bSSCancel)
        Assert.True(BlankScreen.IsDisposed)
        Run("TimerSlideShow_Tick", f.TimerSlideShow, EventArgs.Empty)
        Assert.False(f.TimerSlideShow.Enabled)
        Assert.Equal(1, f.lstWallPapers.SelectedIndex)
        Assert.Equal(nPreviews, lstForms.Count)
    End Sub

    <Fact>
    Public Sub FontsColoursAndPreviewSettingAreKept()
        qAnswers.Enqueue(Sub(d)
                             f.FontDialog1.Font = New Font(f.FontDialog1.Font.FontFamily, 14, FontStyle.Bold)
                             d.DialogResult = DialogResult.OK
                         End Sub)
        f.btnFonts.PerformClick()
        Assert.Equal(14.0F, hshAppSettings("Settings_FontSize"))
        Assert.True(hshAppSettings("Settings_FontBold"))
        Assert.True(f.lstWallPapers.Font.Bold)
        f.chkAllowMultiplePreviewImages.Checked = True
        Assert.True(hshAppSettings("Settings_AllowMultiplePreviewImages"))
        qAnswers.Enqueue(Sub(d)
                             f.ColorDialog1.Color = Color.Yellow
                             d.DialogResult = DialogResult.OK
                         End Sub)
        Click(f.lblBackColor)
        Assert.Equal(Color.Yellow.ToArgb, f.lstWallPapers.BackColor.ToArgb)
        Assert.Equal(Color.Yellow.ToArgb, f.lblBackColor.BackColor.ToArgb)
    End Sub

    <Fact>
    Public Sub BackAndForeColourMayNotBeEqual()
        Dim cFore As Color = f.lblForeColor.BackColor, cBack As Color = f.lblBackColor.BackColor
        qAnswers.Enqueue(Sub(d)
                             f.ColorDialog1.Color = Color.FromArgb(cFore.ToArgb)
                             d.DialogResult = DialogResult.OK
                         End Sub)
        Click(f.lblBackColor)
        qAnswers.Enqueue(Sub(d)
                             f.ColorDialog1.Color = Color.FromArgb(cBack.ToArgb)
                             d.DialogResult = DialogResult.OK
                         End Sub)
        Click(f.lblForeColor)
        Assert.Equal(2, lstSeen.Where(Function(s) s = "Backcolor cannot be the same with forecolor!").Count())
        Assert.Equal(cBack, f.lblBackColor.BackColor)
        Assert.Equal(cFore, f.lblForeColor.BackColor)
    End Sub

    <Fact>
    Public Sub CategoriesListsAndSettingsSurviveARestart()
        Nature("a.jpg", "c.gif")
        f.cboResizeMode.SelectedIndex = 0
        f.cboWallpaperInterval.SelectedIndex = 4
        f.chkAllowDuplicateWallpapers.Checked = True
        f.lblBackColor.BackColor = Color.Yellow
        f.MenuItem2.PerformClick()
        hshAppSettings.Clear()
        f = New Form1
        f.Show()
        Assert.Equal({"Nature"}, f.lstCategories.Items.Cast(Of String))
        Assert.Equal({Pic("a.jpg"), Pic("c.gif")}, Items())
        Assert.Equal(0, f.cboResizeMode.SelectedIndex)
        Assert.Equal(4, f.cboWallpaperInterval.SelectedIndex)
        Assert.True(f.chkAllowDuplicateWallpapers.Checked)
        Assert.Equal(Color.Yellow.ToArgb, f.lstWallPapers.BackColor.ToArgb)
    End Sub

    <Fact>
    Public Sub DuplicatesAreAddedOnlyWhenAllowed()
        Nature("a.jpg")
        AddImages("a.jpg")
        hshAppSettings("Settings_SelectedPath") = sPics
        qAnswers.Enqueue(OK)
        f.btnSelectFolder.PerformClick()
        Assert.Equal({Pic("a.jpg"), Pic("b.bmp"), Pic("c.gif")}, Items())
        f.chkAllowDuplicateWallpapers.Checked = True
        AddImages("a.jpg")
        qAnswers.Enqueue(OK)
        f.btnSelectFolder.PerformClick()
        Assert.Equal(3, Items().Count(Function(s) s = Pic("a.jpg")))
        Assert.Equal(7, Category("Nature").Length)
    End Sub

    <Fact>
    Public Sub FileSizeIsGivenInBytesKBMBOrGB()
        For Each p As Object() In {({0L, "0 Bytes"}), ({1L, "1 Bytes"}), ({1023L, "1023 Bytes"}), ({1024L, "1 KB"}), ({1536L, "1.5 KB"}),
                                   ({1048575L, "1024 KB"}), ({1048576L, "1 MB"}), ({1073741824L, "1 GB"}), ({1610612736L, "1.5 GB"})}
            Assert.Equal(p(1), Run("sGetFileSize", p(0)))
        Next
    End Sub
End Class
