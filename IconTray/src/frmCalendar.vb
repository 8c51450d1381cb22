''' <summary>
''' Places the window at the left and top kept in hshAppSettings when it loads, and stores its place
''' back there while closing.
''' </summary>
Public Class frmCalendar

    Private Sub frmCalendar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Left = CInt(hshAppSettings("Calendar_WindowsLeft"))
        Me.Top = CInt(hshAppSettings("Calendar_WindowsTop"))
    End Sub

    Private Sub frmCalendar_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        hshAppSettings("Calendar_WindowsLeft") = Me.Left
        hshAppSettings("Calendar_WindowsTop") = Me.Top
    End Sub
End Class
