Public Class frmGetPasword

    Private sPWD As String

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        sPWD = Nothing
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        sPWD = txtPassword.Text
        Me.Close()
    End Sub

#Region "Property"
    'set: the prompt text; get: the typed password after OK, Nothing after Cancel
    Public Property PASSWORD() As String
        Get
            Return sPWD
        End Get
        Set(ByVal Value As String)
            lblPassword.Text = Value
        End Set
    End Property
#End Region
End Class
