Public Class frmDisplayImage

    Private Sub frmDisplayImage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click, Me.KeyDown, pctImage.Click, lblFileName.Click
        'a slide show shows this window modelessly: stop the show
        If Not Me.Modal Then
            bSSCancel = True
            BlankScreen.Close()
        End If
        Me.Close()
    End Sub
End Class
