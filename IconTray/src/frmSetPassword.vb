''' <summary>
''' Dialog that asks for a new password twice. OK closes the form only when both boxes match exactly
''' and stores that text for NEWPASSWORD. Cancel sets the stored value to Nothing, so a caller
''' reading NEWPASSWORD after ShowDialog gets Nothing on cancel, or when the dialog closes without
''' OK before anything was set.
''' </summary>
Public Class frmSetPassword

    Private sNewPWD As String
    Private sConfirmNewPWD As String

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        sConfirmNewPWD = Nothing
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If txtConfirmedNewPassword.Text = txtNewPassword.Text Then
            sConfirmNewPWD = txtConfirmedNewPassword.Text
            Me.Close()
        Else
            ' The form stays open, so the user can correct either box.
            MessageBox.Show("Passwords not matched!", "WARNING!")
        End If
    End Sub

#Region "Property"
    Public Property NEWPASSWORD() As String
        Get
            Return sConfirmNewPWD
        End Get
        Set(ByVal Value As String)
            sConfirmNewPWD = Value
        End Set
    End Property
#End Region

    Private Sub frmSetPassword_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtNewPassword.Focus()
    End Sub
End Class
