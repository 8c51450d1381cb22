Imports Microsoft.Win32

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Special Procedures"

    ''' <summary>
    ''' Asks the user for a code and compares it exactly, case included, with REGCODE. A match saves
    ''' the registration mark, then sets bRegister before the thank-you message. A mismatch only
    ''' shows a warning and changes no state.
    ''' </summary>
    Private Sub EnterRegistrationID()
        ' Get code from User
        Dim sInputRegCode As String
        sInputRegCode = InputBox("Enter registration code:", "Icon Tray " & sVersion)
        ' InputBox returns an empty string when the user cancels, and in Visual Basic a string
        ' compared with Nothing equals "". So cancel and blank input both leave without any
        ' message.
        If (sInputRegCode = Nothing Or sInputRegCode = "") = True Then
            Exit Sub
        End If

        ' Check code
        If sInputRegCode = REGCODE Then
            SaveRegFile()
            bRegister = True
            MessageBox.Show("Thank you for purchasing " & Chr(34) & sProgramName & Chr(34), "REGISTERED COPY ACTIVATED", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("Invalid Registration Code", "WARNING!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub SaveRegFile()
        ' put regcode.reg for first time
        regVersion = Registry.CurrentUser.OpenSubKey("SOFTWARE\\" & REGCODE & ".reg", True)
        ' Stores the current time under "DR" as text made by Date.ToString, so its format follows
        ' the current culture.
        regVersion.SetValue("DR", Date.Now.ToString)
        regVersion.Close()
    End Sub

#End Region

#Region "Event Handler"
    ' Restart Explorer
    Private Sub MenuItem27_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem27.Click
        Dim oProcess As New Process
        oProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        ' Only an exact match on this full OS description string runs the batch file from the
        ' program folder. Any other value, such as "Microsoft Windows NT 6.1.7601 Service Pack 1",
        ' ends explorer with "tskill explorer" in a hidden window.
        If sOS = "Microsoft Windows NT 6.0.6001 Service Pack 1" Then
            oProcess.StartInfo.FileName = Application.StartupPath & "\" & "RestartExplorer.bat"
        Else
            oProcess.StartInfo.FileName = "tskill"
            oProcess.StartInfo.Arguments = "explorer"
        End If
        oProcess.Start()
    End Sub

    ' Set Turbo Browser checked or not
    Private Sub MenuItem29_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem29.Click
        MenuItem29.Checked = Not (MenuItem29.Checked)
        ' The setting is kept as the text "True" or "False", not as a Boolean.
        hshAppSettings.Item("Settings_UseTurboBrowser") = MenuItem29.Checked.ToString
        ' The tray icon's tooltip names the browser that matches the new check state.
        nfiExplorer.Text = IIf(MenuItem29.Checked = True, "Turbo Browser", "Windows Explorer")
    End Sub
#End Region

End Class

    ''' <summary>
    ''' Pairs a display name with an integer id. ToString returns only the name, so a list control
    ''' shows the name while ItemData carries the id.
    ''' </summary>
    Public Class Mylist
        Private sName As String = ""
        Private iID As Integer = 0

        ''' <summary>
        ''' Leaves the name as "" and the id as 0.
        ''' </summary>
        Sub New()
        End Sub
        Sub New(ByVal Name As String, ByVal ID As Integer)
            sName = Name
            iID = ID
        End Sub

        Public Property Name() As String
            Get
                Return sName
            End Get
            Set(ByVal Value As String)
                sName = Value
            End Set
        End Property

        Public Property ItemData() As Integer
            Get
                Return iID
            End Get
            Set(ByVal Value As Integer)
                iID = Value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return sName
        End Function
    End Class
