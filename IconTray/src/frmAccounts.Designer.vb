<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccounts
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dgvAccounts = New System.Windows.Forms.DataGridView()
        Me.colAccount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUserName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPassword = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colURL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgvAccounts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvAccounts
        '
        Me.dgvAccounts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colAccount, Me.colUserName, Me.colPassword, Me.colURL})
        Me.dgvAccounts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvAccounts.Name = "dgvAccounts"
        Me.dgvAccounts.TabIndex = 0
        '
        'colAccount
        '
        Me.colAccount.HeaderText = "Account"
        Me.colAccount.Name = "colAccount"
        '
        'colUserName
        '
        Me.colUserName.HeaderText = "User Name"
        Me.colUserName.Name = "colUserName"
        '
        'colPassword
        '
        Me.colPassword.HeaderText = "Password"
        Me.colPassword.Name = "colPassword"
        '
        'colURL
        '
        Me.colURL.HeaderText = "URL"
        Me.colURL.Name = "colURL"
        Me.colURL.Width = 180
        '
        'frmAccounts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 300)
        Me.Controls.Add(Me.dgvAccounts)
        Me.Name = "frmAccounts"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Accounts Info"
        CType(Me.dgvAccounts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgvAccounts As System.Windows.Forms.DataGridView
    Friend WithEvents colAccount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUserName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPassword As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colURL As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
