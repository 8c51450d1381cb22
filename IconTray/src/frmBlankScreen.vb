''' <summary>
''' Any click or key press on the backdrop sets bSSCancel, then closes it.
''' </summary>
Public Class frmBlankScreen

    Private Sub frmBlankScreen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click, Me.KeyDown
        'stop the slide show
        bSSCancel = True
        Me.Close()
    End Sub
End Class
