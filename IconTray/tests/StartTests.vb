Imports IconTray
Imports IconTray.ZALDEMEX_ClassLibrary

''' <summary>
''' Starts Form1 from a written settings file rather than through Form1TestBase, and closes every
''' modal window on Application.Idle.
''' </summary>
Public Class StartTests
    Implements IClassFixture(Of IconTrayFixture), IDisposable

    Private ReadOnly lstClosed As New List(Of Form)
    Private ReadOnly sAccountFile As String = Path.Combine(Application.StartupPath, "Accounts.dat")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the handler is added here and removed in
    ''' Dispose.
    ''' </summary>
    Public Sub New(ByVal fixture As IconTrayFixture)
        AddHandler Application.Idle, AddressOf CloseDialogs
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler Application.Idle, AddressOf CloseDialogs
    End Sub

    'closes each modal dialog the program opens (MessageBox, ShowDialog) and keeps it for the asserts
    Private Sub CloseDialogs(ByVal sender As Object, ByVal e As EventArgs)
        ' ToArray takes a copy, since closing a form changes OpenForms during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Modal).ToArray()
            lstClosed.Add(f)
            f.Close()
        Next
    End Sub

    <Fact>
    Public Sub Form1LoadFillsCombosAndTrayIcons()
        Dim lib1 As New ZALDEMEX_Libary
        ' A stored password should make the form start with chkPasswordRequired ticked.
        File.WriteAllLines(sAccountFile, {lib1.ENCRYPT("secret")})
        'settings that hold no window position
        Using fs As New FileStream(Path.Combine(Application.StartupPath, "IconTray.cfg"), FileMode.Create)
            ' An empty Hashtable is written as IconTray.cfg: it holds no window position, so the
            ' form is expected at 0,0.
            Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(fs, New Hashtable)
        End Using
        Dim f As New Form1
        f.Show()
        ' btime in /proc/stat is the boot time in Unix seconds; the month tooltip should give it
        ' as local time.
        Dim sBoot As String = File.ReadAllLines("/proc/stat").First(Function(s) s.StartsWith("btime")).Split(" "c)(1)
        Assert.Equal("Windows last started on " & DateTimeOffset.FromUnixTimeSeconds(CLng(sBoot)).LocalDateTime.ToString("MM/dd/yyyy HH:mm:ss"), f.nfiMonth.Text)
        Assert.Equal({"Blue", "Green"}, f.cboTrayIconColors.Items.Cast(Of Object).Select(Function(o) o.ToString()).OrderBy(Function(s) s))
        Assert.Equal(19, f.cboWallpaperInterval.Items.Count)
        Assert.Equal(2, f.cboResizeMode.Items.Count)
        Assert.NotNull(f.nfiMonth.Icon)
        Assert.True(f.chkPasswordRequired.Checked)
        Assert.Equal(New Point(0, 0), f.Location)
        ' Ends the form, then removes the account file this test wrote.
        f.MenuItem2.PerformClick()
        File.Delete(sAccountFile)
    End Sub
End Class
