Imports IconTray

''' <summary>
''' Checks the master password, the accounts window, the help, register and calendar menus and the
''' tray icons on a fresh first-start Form1. Each modal window is answered in turn from qAnswers, or
''' closed when the queue is empty, so the order of Enqueue calls must match the order in which the
''' windows open.
''' </summary>
Public Class SecurityAndTrayToolsTests
    Inherits Form1TestBase

    ''' <summary>
    ''' First line: the encrypted master password; each later line holds one encrypted account, its
    ''' fields split by tabs.
    ''' </summary>
    Private ReadOnly sAccounts As String = Path.Combine(Application.StartupPath, "Accounts.dat")

    Public Sub New(ByVal fixture As IconTrayFixture)
        MyBase.New(fixture)
    End Sub

    Private Function MasterPassword() As String
        ' Only line one is read; the tests expect "none" here whenever no password is set.
        Return Decrypt(File.ReadLines(sAccounts).First())
    End Function

    'a tray icon's mouse handler
    Private Sub Mouse(ByVal sHandler As String, ByVal b As MouseButtons)
        ' Calls the private handler by name with no sender and a one-click event at 0,0, so no
        ' real tray click is needed.
        Run(sHandler, Nothing, New MouseEventArgs(b, 1, 0, 0, 0))
    End Sub

    'the box as a start sets it from the stored password, without its handler
    Private Sub Required(ByVal bOn As Boolean)
        ' bLoading is put back to False right after, so later changes of the box in the same test
        ' go through the handler as a user's would.
        Field("bLoading") = True
        f.chkPasswordRequired.Checked = bOn
        Field("bLoading") = False
    End Sub

    'the new instance a restart starts, found by the program's path and ended
    Private Shared Function Restarted() As Boolean
        ' The assembly path appears on the command line of the new instance, which is how that
        ' instance is told apart.
        Dim sExe As String = GetType(Form1).Assembly.Location
        ' Up to 100 scans 100 ms apart, about 10 seconds, since the new process may not be up yet.
        For i As Integer = 1 To 100
            ' Only numeric /proc entries are processes; this ties the check to Linux.
            For Each sPid As String In Directory.GetDirectories("/proc").Select(Function(s) Path.GetFileName(s)).Where(Function(s) s.All(AddressOf Char.IsDigit))
                ' A process can end between the listing and the read or the kill; the exception is
                ' swallowed and the scan goes on.
                Try
                    If File.ReadAllText("/proc/" & sPid & "/cmdline").Contains(sExe) Then
                        Process.GetProcessById(CInt(sPid)).Kill()
                        ' Killing it keeps a second IconTray from running beside the tests.
                        Return True
                    End If
                Catch ex As Exception
                End Try
            Next
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    <Fact>
    Public Sub SetPasswordSetsTheFirstThenChangesItBehindTheCurrentOne()
        qAnswers.Enqueue(Typed("pw1", "pw1"))
        f.mnuSetPassword.PerformClick()
        ' With no password yet, set-password opens straight away as the only window.
        Assert.IsType(Of frmSetPassword)(lstForms.Single())
        Assert.Equal("pw1", MasterPassword())
        ' Queued in the order the windows open: first the current password, then the new one
        ' twice.
        qAnswers.Enqueue(Typed("pw1"))
        qAnswers.Enqueue(Typed("pw2", "pw2"))
        f.mnuSetPassword.PerformClick()
        Assert.Equal("pw2", MasterPassword())
    End Sub

    <Fact>
    Public Sub SetPasswordRefusesAWrongOrCancelledCurrentOneAndSkipsNone()
        ' A file with a real password and one account line.
        File.WriteAllLines(sAccounts, {Encrypt("pw"), "account"})
        qAnswers.Enqueue(Typed("bad"))
        f.mnuSetPassword.PerformClick()
        ' The prompt is answered wrongly; the message that follows is closed by the Idle handler.
        Assert.Equal("Incorrect password!", lstSeen.Last())
        ' Nothing is queued, so the prompt is closed unanswered; the test expects no set-password
        ' window after it and the file left as it was.
        f.mnuSetPassword.PerformClick()
        Assert.IsType(Of frmGetPasword)(lstForms.Last())
        Assert.Equal({Encrypt("pw"), "account"}, File.ReadAllLines(sAccounts))
        ' A stored "none" counts as no password: set-password opens without asking for a current
        ' one.
        File.WriteAllLines(sAccounts, {Encrypt("none")})
        qAnswers.Enqueue(Typed("new", "new"))
        f.mnuSetPassword.PerformClick()
        Assert.IsType(Of frmSetPassword)(lstForms.Last())
        Assert.Equal("new", MasterPassword())
    End Sub

    <Fact>
    Public Sub PasswordRequiredBoxSetsAPasswordAndUntickingAsksForIt()
        qAnswers.Enqueue(Typed("pw1", "pw1"))
        ' Ticking with no password opens set-password, which is answered with the queued pair.
        f.chkPasswordRequired.Checked = True
        Assert.Equal("pw1", MasterPassword())
        Dim nWindows As Integer = lstForms.Count
        ' Unticking asks for the password; with no answer queued the prompt just closes, so
        ' exactly one more window opened and the box stays ticked.
        f.chkPasswordRequired.Checked = False
        Assert.True(f.chkPasswordRequired.Checked)
        Assert.Equal(nWindows + 1, lstForms.Count)
        qAnswers.Enqueue(Typed("bad"))
        f.chkPasswordRequired.Checked = False
        Assert.True(f.chkPasswordRequired.Checked)
        Assert.Equal("Incorrect password!", lstSeen.Last())
        qAnswers.Enqueue(Typed("pw1"))
        ' The right password unticks the box and stores "none" as the master password.
        f.chkPasswordRequired.Checked = False
        Assert.False(f.chkPasswordRequired.Checked)
        Assert.Equal("none", MasterPassword())
    End Sub

    <Fact>
    Public Sub AccountsOpenFromTheDayIconBehindTheMasterPassword()
        ' Right-click on the day icon with no password: the accounts window opens at once.
        Mouse("nfiDayOfWeek_MouseDown", MouseButtons.Right)
        Assert.IsType(Of frmAccounts)(lstForms.Single())
        Assert.Equal("none", MasterPassword())
        ' Box ticked but password still "none": lstSeen(1) is the "Password not set!" message
        ' after the first accounts window, and accounts still opens as lstForms(2).
        Required(True)
        Mouse("nfiDayOfWeek_MouseDown", MouseButtons.Right)
        Assert.Equal("Password not set!", lstSeen(1))
        Assert.IsType(Of frmAccounts)(lstForms(2))
        ' Now a real password and one account whose first field is "Bank".
        File.WriteAllLines(sAccounts, {Encrypt("pw"), Encrypt("Bank" & vbTab & "me" & vbTab & "x" & vbTab & "bank.example")})
        qAnswers.Enqueue(Typed("bad"))
        Mouse("nfiDayOfWeek_MouseDown", MouseButtons.Right)
        Assert.Equal("Incorrect password!", lstSeen.Last())
        ' Prompt closed unanswered: the test expects no accounts window behind it.
        Mouse("nfiDayOfWeek_MouseDown", MouseButtons.Right)
        Assert.IsType(Of frmGetPasword)(lstForms.Last())
        qAnswers.Enqueue(Typed("pw"))
        Mouse("nfiDayOfWeek_MouseDown", MouseButtons.Right)
        Assert.Equal("Bank", CType(lstForms.Last(), frmAccounts).dgvAccounts.Rows(0).Cells(0).Value)
        Assert.Equal("pw", MasterPassword())
    End Sub

    <Fact>
    Public Sub NewMasterPasswordKeepsTheAccountLines()
        File.WriteAllLines(sAccounts, {"old", "one", "two"})
        ' Only line one is rewritten; Take(3) checks that the account lines after it are
        ' untouched.
        Run("bSetMasterPassword", "new")
        Assert.Equal({Encrypt("new"), "one", "two"}, File.ReadAllLines(sAccounts).Take(3))
    End Sub

    <Fact>
    Public Sub AboutShowsTheProgramAndTheTrialDays()
        f.MenuItem6.PerformClick()
        Dim about As frmAbout = lstForms.OfType(Of frmAbout).Single()
        Assert.Equal("About Icon Tray", about.Text)
        ' The fixture empties the registry once per run, so the trial starts afresh and shows its
        ' full 30 days.
        Assert.Equal("Unregistered Copy [30 days remained]", about.lblRegistrationID.Text)
    End Sub

    <Fact>
    Public Sub AccountsKeepLineOneAndRoundTrip()
        ' Line one is kept as written and not decrypted; the blank last line gives no row.
        File.WriteAllLines(sAccounts, {"MASTER", Encrypt("Bank" & vbTab & "me" & vbTab & "pw" & vbTab & "http://bank"), ""})
        Dim fAccounts As New frmAccounts
        fAccounts.Show()
        Assert.Equal({"Bank", "me", "pw", "http://bank"}, fAccounts.dgvAccounts.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))
        ' The new row has empty third and fourth cells, which are written back as empty
        ' tab-separated fields.
        fAccounts.dgvAccounts.Rows.Add("Mail", "you", "", "")
        fAccounts.Close()
        Dim sLines() As String = File.ReadAllLines(sAccounts)
        Assert.Equal("MASTER", sLines(0))
        ' Exactly two account lines come back, so the blank line that was read in is not written
        ' again.
        Assert.Equal({"Bank" & vbTab & "me" & vbTab & "pw" & vbTab & "http://bank", "Mail" & vbTab & "you" & vbTab & vbTab}, sLines.Skip(1).Select(Function(s) Decrypt(s)))
        File.Delete(sAccounts)
    End Sub

    <Fact>
    Public Sub CalendarOpensAndStoresItsPlace()
        hshAppSettings("Calendar_WindowsLeft") = 120
        hshAppSettings("Calendar_WindowsTop") = 130
        f.MenuItem19.PerformClick()
        ' The Idle handler closes the modal calendar, so by the next asserts its closing handler
        ' has stored its place.
        Assert.Equal(New Point(120, 130), lstForms.OfType(Of frmCalendar).Single().Location)
        Assert.Equal(120, hshAppSettings("Calendar_WindowsLeft"))
        Assert.Equal(130, hshAppSettings("Calendar_WindowsTop"))
    End Sub

    <Fact>
    Public Sub RegisterRefusesAWrongCode()
        ' Both menu items open a registration prompt; each wrong code gets its own "Invalid
        ' Registration Code" message, and bRegister stays False.
        qAnswers.Enqueue(Typed("not-a-code"))
        f.MenuItem10.PerformClick()
        qAnswers.Enqueue(Typed("not-a-code"))
        f.MenuItem16.PerformClick()
        Assert.Equal(2, lstSeen.Where(Function(s) s = "Invalid Registration Code").Count())
        Assert.False(bRegister)
    End Sub

    <Fact>
    Public Sub PurchaseAndContentsStartTheBrowserAndHelpViewer()
        f.MenuItem9.PerformClick()
        f.MenuItem15.PerformClick()
        f.MenuItem8.PerformClick()
        f.MenuItem14.PerformClick()
        ' The stub programs in stubs/bin, put first on PATH by the fixture, write their command
        ' lines to STUBS_LOG; Logged polls because they run as separate processes.
        Assert.True(Logged("IEXPLORE.EXE www.traytools.example/icontray.html"))
        Assert.True(Logged("IEXPLORE.EXE www.trayvendor.example/icontray.html"))
        ' Both help items start the help viewer, so exactly two such lines are expected.
        Assert.Equal(2, File.ReadAllLines(Environment.GetEnvironmentVariable("STUBS_LOG")).Where(Function(s) s = "winhlp32.exe " & sAppPath & "IconTray.hlp").Count())
    End Sub

    <Fact>
    Public Sub FixTooltipsEndsTheTaskbarShell()
        f.MenuItem27.PerformClick()
        Assert.True(Logged("tskill explorer"))
    End Sub

    <Fact>
    Public Sub ExplorerIconStartsExplorerOrTurboBrowser()
        Mouse("nfiExplorer_MouseDown", MouseButtons.Left)
        Assert.True(Logged("explorer.exe /e"))
        f.MenuItem29.PerformClick()
        ' The choice is stored as the string "True", and the tooltip names the browser the icon
        ' starts.
        Assert.Equal("True", hshAppSettings("Settings_UseTurboBrowser"))
        Assert.Equal("Turbo Browser", f.nfiExplorer.Text)
        Mouse("nfiExplorer_MouseDown", MouseButtons.Left)
        ' turbobrowser.exe is not among the files copied beside the program, so the start is
        ' refused with this message.
        Assert.Equal("""" & Path.Combine(sDir, "turbobrowser.exe") & """ not found!", lstSeen.Last())
        ' A second click switches back.
        f.MenuItem29.PerformClick()
        Assert.Equal("Windows Explorer", f.nfiExplorer.Text)
    End Sub

    <Fact>
    Public Sub TrayToolsStartTheirPrograms()
        ' The date icon and Button3 between them start the two helpers copied beside the program;
        ' the DOS icon is expected to report "\cmd.exe" as not found.
        Mouse("nfiDateOfMonth_MouseDown", MouseButtons.Left)
        f.Button3.PerformClick()
        Mouse("nfiDOS_MouseDown", MouseButtons.Left)
        Assert.True(Logged("forcepctosleep.exe "))
        Assert.True(Logged("taskbartrayicons.exe "))
        Assert.Equal("""\cmd.exe"" not found!", lstSeen.Last())
    End Sub

    <Fact>
    Public Sub CloseBoxHidesTheTrayRestoresAndTooltipsTell()
        ' Close hides the form rather than disposing it; each of the three ways to restore it is
        ' tried after its own close.
        For Each restore As Action In {Sub() f.MenuItem21.PerformClick(), Sub() Mouse("nfiMonth_MouseDown", MouseButtons.Left), Sub() Mouse("nfiDayOfWeek_MouseDown", MouseButtons.Left)}
            f.Close()
            Assert.False(f.Visible Or f.IsDisposed)
            restore()
            Assert.True(f.Visible)
        Next
        ' Moving over the icons sets their tooltips.
        Mouse("nfiDayOfWeek_MouseMove", MouseButtons.None)
        Mouse("nfiDateOfMonth_MouseMove", MouseButtons.None)
        Assert.StartsWith("Icon Tray has been running since ", f.nfiDayOfWeek.Text)
        Assert.Equal("Click this icon to put the PC into auto standby mode", f.nfiDateOfMonth.Text)
        ' MenuItem24 toggles the status strip together with its check mark.
        f.MenuItem24.PerformClick()
        Assert.True(f.MenuItem24.Checked And f.StatusStrip1.Visible)
        f.MenuItem24.PerformClick()
        Assert.False(f.StatusStrip1.Visible)
    End Sub

    <Fact>
    Public Sub ThemeAndPCTypeAreStoredAndTheProgramRestarts()
        ' Changing the theme stores it and restarts: this form is disposed and a new process is
        ' started, which Restarted finds and ends.
        f.cboTrayIconColors.SelectedIndex = 0
        Assert.True(f.IsDisposed)
        Assert.True(Restarted())
        ' StartForm clears hshAppSettings and loads first-start settings again, yet index 0 is
        ' expected, so the choice must outlive the process.
        StartForm()
        Assert.Equal(0, f.cboTrayIconColors.SelectedIndex)
        f.cboPCType.SelectedIndex = 1
        Assert.True(Restarted())
        StartForm()
        Assert.Equal(1, f.cboPCType.SelectedIndex)
        ' The second start, with PC type 1, is expected to have run "net statistics server"
        ' through a stub program.
        Assert.True(Logged("net statistics server"))
    End Sub

    <Fact>
    Public Sub PositionCombosSwapOnACollisionAndKeepEveryIcon()
        ' Raises Click before the change, as a real click comes before a new selection.
        Click(f.cboMonth)
        f.cboMonth.SelectedIndex = 0
        ' Trace from day 0, month 1, date 2: month takes 0, so day, which had it, gets month's old
        ' 1; each icon keeps a place of its own.
        Assert.Equal({1, 0, 2}, {f.cboDay.SelectedIndex, f.cboMonth.SelectedIndex, f.cboDate.SelectedIndex})
        Assert.Equal(New Object() {1, 0, 2}, {hshAppSettings("Settings_DayOfWeekPosition"), hshAppSettings("Settings_MonthPosition"), hshAppSettings("Settings_DateOfMonthPosition")})
        Assert.Equal({True, True, True}, {f.nfiMonth.Visible, f.nfiDayOfWeek.Visible, f.nfiDateOfMonth.Visible})
        Click(f.cboDate)
        ' Date takes 0 from month, which gets date's old 2.
        f.cboDate.SelectedIndex = 0
        Assert.Equal({1, 2, 0}, {f.cboDay.SelectedIndex, f.cboMonth.SelectedIndex, f.cboDate.SelectedIndex})
        Click(f.cboDay)
        ' Day takes 2 from month, which gets day's old 1.
        f.cboDay.SelectedIndex = 2
        Assert.Equal({2, 1, 0}, {f.cboDay.SelectedIndex, f.cboMonth.SelectedIndex, f.cboDate.SelectedIndex})
        Assert.Equal(New Object() {2, 1, 0}, {hshAppSettings("Settings_DayOfWeekPosition"), hshAppSettings("Settings_MonthPosition"), hshAppSettings("Settings_DateOfMonthPosition")})
    End Sub

    <Fact>
    Public Sub IconPositionsShowTheIconNamedForEachPlace()
        ' Month and day both claim place 1: only month of the two is expected to be shown.
        hshAppSettings("Settings_MonthPosition") = 1
        hshAppSettings("Settings_DayOfWeekPosition") = 1
        hshAppSettings("Settings_DateOfMonthPosition") = 0
        Run("IconPositions")
        Assert.Equal({True, False, True}, {f.nfiMonth.Visible, f.nfiDayOfWeek.Visible, f.nfiDateOfMonth.Visible})
        ' With day moved to 2 every place is taken once, and all three icons show.
        hshAppSettings("Settings_DayOfWeekPosition") = 2
        Run("IconPositions")
        Assert.Equal({True, True, True}, {f.nfiMonth.Visible, f.nfiDayOfWeek.Visible, f.nfiDateOfMonth.Visible})
    End Sub
End Class
