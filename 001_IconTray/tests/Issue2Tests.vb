Imports IconTray
Imports IconTray.ZALDEMEX_ClassLibrary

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

Public Class Issue2Tests
    Implements IClassFixture(Of IconTrayFixture), IDisposable

    Private ReadOnly lstClosed As New List(Of Form)
    Private ReadOnly sAccountFile As String = Path.Combine(Application.StartupPath, "Accounts.dat")

    Public Sub New(ByVal fixture As IconTrayFixture)
        AddHandler Application.Idle, AddressOf CloseDialogs
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler Application.Idle, AddressOf CloseDialogs
    End Sub

    'closes each modal dialog the program opens (MessageBox, ShowDialog) and keeps it for the asserts
    Private Sub CloseDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Modal).ToArray()
            lstClosed.Add(f)
            f.Close()
        Next
    End Sub

    <Fact>
    Public Sub Form1LoadFillsCombosAndTrayIcons()
        Dim lib1 As New ZALDEMEX_Libary
        File.WriteAllLines(sAccountFile, {lib1.ENCRYPT("secret")})
        Dim f As New Form1
        f.Show()
        Dim sBoot As String = File.ReadAllLines("/proc/stat").First(Function(s) s.StartsWith("btime")).Split(" "c)(1)
        Assert.Equal("Windows last started on " & DateTimeOffset.FromUnixTimeSeconds(CLng(sBoot)).LocalDateTime.ToString("MM/dd/yyyy HH:mm:ss"), f.nfiMonth.Text)
        Assert.Equal({"Blue", "Green"}, f.cboTrayIconColors.Items.Cast(Of Object).Select(Function(o) o.ToString()).OrderBy(Function(s) s))
        Assert.Equal(19, f.cboWallpaperInterval.Items.Count)
        Assert.Equal(2, f.cboResizeMode.Items.Count)
        Assert.NotNull(f.nfiMonth.Icon)
        Assert.True(f.chkPasswordRequired.Checked)
        f.MenuItem2.PerformClick()
        File.Delete(sAccountFile)
    End Sub

    <Fact>
    Public Sub ExitWritesConfigThatTheNextStartReadsBack()
        Dim f As New Form1
        f.Show()
        f.cboSlideShowInterval.SelectedIndex = 3
        f.MenuItem2.PerformClick()
        Assert.True(File.Exists(Path.Combine(Application.StartupPath, "IconTray.cfg")))
        hshAppSettings.Clear()
        lstClosed.Clear()
        Dim f2 As New Form1
        f2.Show()
        Assert.Equal(3, f2.cboSlideShowInterval.SelectedIndex)
        Assert.Equal("Icon Tray 11.01", lstClosed.Single().Text)
        f2.MenuItem2.PerformClick()
    End Sub

    <Fact>
    Public Sub LibraryHandsOnToTheOneCipher()
        Dim lib1 As New ZALDEMEX_Libary
        Assert.Equal(Encrypt("pass word"), lib1.ENCRYPT("pass word"))
        Assert.Equal("pass word", lib1.DECRYPT(lib1.ENCRYPT("pass word")))
    End Sub

    <Fact>
    Public Sub AccountsKeepLineOneAndRoundTrip()
        File.WriteAllLines(sAccountFile, {"MASTER", Encrypt("Bank" & vbTab & "me" & vbTab & "pw" & vbTab & "http://bank"), ""})
        Dim f As New frmAccounts
        f.Show()
        Assert.Equal({"Bank", "me", "pw", "http://bank"}, f.dgvAccounts.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))
        f.dgvAccounts.Rows.Add("Mail", "you", "", "")
        f.Close()
        Dim sLines() As String = File.ReadAllLines(sAccountFile)
        Assert.Equal("MASTER", sLines(0))
        Assert.Equal({"Bank" & vbTab & "me" & vbTab & "pw" & vbTab & "http://bank", "Mail" & vbTab & "you" & vbTab & vbTab}, sLines.Skip(1).Select(Function(s) Decrypt(s)))
        File.Delete(sAccountFile)
    End Sub

    <Fact>
    Public Sub PasswordPromptGivesTypedTextOrNothing()
        Dim f As New frmGetPasword
        f.PASSWORD = "MASTER PASSWORD?"
        f.Show()
        Assert.Equal("MASTER PASSWORD?", f.lblPassword.Text)
        f.txtPassword.Text = "pw"
        f.btnOK.PerformClick()
        Assert.Equal("pw", f.PASSWORD)
        f = New frmGetPasword
        f.Show()
        f.txtPassword.Text = "pw"
        f.btnCancel.PerformClick()
        Assert.Null(f.PASSWORD)
    End Sub

    <Fact>
    Public Sub CalendarOpensAndStoresItsPlace()
        hshAppSettings("Calendar_WindowsLeft") = 120
        hshAppSettings("Calendar_WindowsTop") = 130
        Dim f As New Form1
        f.MenuItem19.PerformClick()
        Assert.Equal(New Point(120, 130), lstClosed.OfType(Of frmCalendar).Single().Location)
        Assert.Equal(120, hshAppSettings("Calendar_WindowsLeft"))
        Assert.Equal(130, hshAppSettings("Calendar_WindowsTop"))
    End Sub

    <Fact>
    Public Sub AboutShowsProgramInfo()
        Dim f As New Form1
        f.Show()
        f.MenuItem5.PerformClick()
        Dim about As frmAbout = lstClosed.OfType(Of frmAbout).Single()
        Assert.Equal("About Icon Tray", about.Text)
        Assert.Equal("Unregistered Copy [30 days remained]", about.lblRegistrationID.Text)
        f.MenuItem2.PerformClick()
    End Sub

    <Fact>
    Public Sub ClickOnASlideStopsTheShow()
        bSSCancel = False
        BlankScreen = New frmBlankScreen
        BlankScreen.Show()
        Dim f As New frmDisplayImage
        f.Show()
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
        Assert.True(bSSCancel)
        Assert.True(BlankScreen.IsDisposed)
        Assert.True(f.IsDisposed)
    End Sub
End Class
