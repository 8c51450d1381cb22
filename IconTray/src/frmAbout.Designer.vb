<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.picProductLogo = New System.Windows.Forms.PictureBox()
        Me.lblApplicationInfo = New System.Windows.Forms.Label()
        Me.lblVersionInfo = New System.Windows.Forms.Label()
        Me.lblProductDescription = New System.Windows.Forms.Label()
        Me.lblCopyrightInfo = New System.Windows.Forms.Label()
        Me.lblRegistrationID = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        CType(Me.picProductLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picProductLogo
        '
        Me.picProductLogo.Location = New System.Drawing.Point(12, 12)
        Me.picProductLogo.Name = "picProductLogo"
        Me.picProductLogo.Size = New System.Drawing.Size(64, 64)
        Me.picProductLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picProductLogo.TabIndex = 0
        Me.picProductLogo.TabStop = False
        '
        'lblApplicationInfo
        '
        Me.lblApplicationInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblApplicationInfo.Location = New System.Drawing.Point(88, 12)
        Me.lblApplicationInfo.Name = "lblApplicationInfo"
        Me.lblApplicationInfo.Size = New System.Drawing.Size(260, 22)
        Me.lblApplicationInfo.TabIndex = 1
        '
        'lblVersionInfo
        '
        Me.lblVersionInfo.Location = New System.Drawing.Point(88, 38)
        Me.lblVersionInfo.Name = "lblVersionInfo"
        Me.lblVersionInfo.Size = New System.Drawing.Size(260, 18)
        Me.lblVersionInfo.TabIndex = 2
        '
        'lblProductDescription
        '
        Me.lblProductDescription.Location = New System.Drawing.Point(88, 60)
        Me.lblProductDescription.Name = "lblProductDescription"
        Me.lblProductDescription.Size = New System.Drawing.Size(260, 18)
        Me.lblProductDescription.TabIndex = 3
        '
        'lblCopyrightInfo
        '
        Me.lblCopyrightInfo.Location = New System.Drawing.Point(88, 82)
        Me.lblCopyrightInfo.Name = "lblCopyrightInfo"
        Me.lblCopyrightInfo.Size = New System.Drawing.Size(260, 18)
        Me.lblCopyrightInfo.TabIndex = 4
        '
        'lblRegistrationID
        '
        Me.lblRegistrationID.Location = New System.Drawing.Point(88, 104)
        Me.lblRegistrationID.Name = "lblRegistrationID"
        Me.lblRegistrationID.Size = New System.Drawing.Size(260, 18)
        Me.lblRegistrationID.TabIndex = 5
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(283, 132)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(65, 22)
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'frmAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(360, 166)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblRegistrationID)
        Me.Controls.Add(Me.lblCopyrightInfo)
        Me.Controls.Add(Me.lblProductDescription)
        Me.Controls.Add(Me.lblVersionInfo)
        Me.Controls.Add(Me.lblApplicationInfo)
        Me.Controls.Add(Me.picProductLogo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.picProductLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picProductLogo As System.Windows.Forms.PictureBox
    Friend WithEvents lblApplicationInfo As System.Windows.Forms.Label
    Friend WithEvents lblVersionInfo As System.Windows.Forms.Label
    Friend WithEvents lblProductDescription As System.Windows.Forms.Label
    Friend WithEvents lblCopyrightInfo As System.Windows.Forms.Label
    Friend WithEvents lblRegistrationID As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
