Imports System.Drawing.Imaging
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports IconTray

'Form1 and the files and statics it shares are one per process: the test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'Puts what Form1 needs beside Application.StartupPath and takes away what was put or written there.
Public Class IconTrayFixture
    Implements IDisposable

    Private ReadOnly sTemp As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly sShipped() As String = {"Icons", "sysstat-w.bat", "sysstat-s.bat", "icontray.bmp", "icontray.ico"}
    Private ReadOnly sWritten() As String = {"IconTray.cfg", "Categories.dat", "sysstat.txt", "Accounts.dat", "test.dat"}

    'Mono 6.8 ignores MONO_REGISTRY_PATH: the user registry gets one temp folder, emptied at the start of a run
    'and set before its first use, so every run begins a fresh trial without touching the real one
    Shared Sub New()
        Dim sRegistry As String = Path.Combine(Path.GetTempPath(), "IconTray.Tests.registry")
        If Directory.Exists(sRegistry) Then Directory.Delete(sRegistry, True)
        GetType(Microsoft.Win32.RegistryKey).Assembly.GetType("Microsoft.Win32.KeyHandler").GetField("user_store", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, sRegistry)
        'Mono's file dialog remembers its last folder in ~/.mono/mwf_config and hangs when that folder is gone (an
        'earlier run's temp folder): each run keeps that memory in a file of its own
        Dim sDialogs As String = Path.Combine(Path.GetTempPath(), "IconTray.Tests.mwf_config")
        File.Delete(sDialogs)
        For Each sField As String In {"default_file_name", "full_file_name"}
            GetType(Form).Assembly.GetType("System.Windows.Forms.MWFConfig+MWFConfigInstance").GetField(sField, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, sDialogs)
        Next
    End Sub

    Public Sub New()
        Directory.CreateDirectory(sTemp)
        Environment.SetEnvironmentVariable("STUBS_LOG", Path.Combine(sTemp, "stubs.log"))
        Dim sBase As String = AppDomain.CurrentDomain.BaseDirectory
        Environment.SetEnvironmentVariable("PATH", Path.GetFullPath(Path.Combine(sBase, "../../../../../stubs/bin")) & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        For Each sFile As String In Directory.GetFiles(sBase, "*", SearchOption.AllDirectories)
            Dim sName As String = sFile.Substring(sBase.Length).TrimStart("/"c)
            If sShipped.Contains(sName.Split("/"c)(0)) Then
                Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Application.StartupPath, sName)))
                File.Copy(sFile, Path.Combine(Application.StartupPath, sName), True)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each sName As String In sShipped.Concat(sWritten)
            Dim sPath As String = Path.Combine(Application.StartupPath, sName)
            If Directory.Exists(sPath) Then Directory.Delete(sPath, True)
            If File.Exists(sPath) Then File.Delete(sPath)
        Next
        Directory.Delete(sTemp, True)
    End Sub
End Class

'A started Form1 with first-start settings, pictures to use, the stand-ins it starts beside it, and an
'Application.Idle handler that answers each modal window with the next of qAnswers or else closes it.
Public MustInherit Class Form1TestBase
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
