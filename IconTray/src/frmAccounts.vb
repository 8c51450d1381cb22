Imports System.IO

Public Class frmAccounts

    'line 1 of the file: the encrypted master password, kept as it is
    Private sAccountFile As String = Application.StartupPath & "\Accounts.dat"
    ''' <summary>
    ''' Stays Nothing when the file is missing or empty, and then the save writes a blank first
    ''' line.
    ''' </summary>
    Private sMasterLine As String

    Public Property MASTERPASSWORD As String

    Private Sub frmAccounts_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not File.Exists(sAccountFile) Then Exit Sub
        Dim sLines() As String = File.ReadAllLines(sAccountFile)
        If sLines.Length > 0 Then sMasterLine = sLines(0)
        ' Starts at 1 to skip the master line; blank lines are dropped, and each decrypted line
        ' goes to ParseLine to form one grid row.
        For i As Integer = 1 To sLines.Length - 1
            If sLines(i) <> "" Then dgvAccounts.Rows.Add(ParseLine(Decrypt(sLines(i)), vbTab))
        Next
    End Sub

    Private Sub frmAccounts_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Dim oWriter As StreamWriter = File.CreateText(sAccountFile)
        oWriter.WriteLine(sMasterLine)
        For Each oRow As DataGridViewRow In dgvAccounts.Rows
            ' Skips the new-row placeholder and joins the cells with tabs, matching the load path.
            If Not oRow.IsNewRow Then oWriter.WriteLine(Encrypt(String.Join(vbTab, oRow.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))))
        Next
        oWriter.Close()
    End Sub
End Class
