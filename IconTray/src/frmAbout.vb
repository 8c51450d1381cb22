''' <summary>
''' Shows an About dialog whose content is pushed in from outside through write-only properties.
''' Each setter copies its value straight onto a label, the picture box or the form itself, keeping
''' no field of its own. There are no getters, so a caller cannot read back what it set. The OK
''' button only closes the form.
''' </summary>
Public Class frmAbout

    Public WriteOnly Property TitleBarText() As String
        Set(ByVal Value As String)
            Me.Text = Value
        End Set
    End Property

    Public WriteOnly Property ApplicationInfo() As String
        Set(ByVal Value As String)
            lblApplicationInfo.Text = Value
        End Set
    End Property

    Public WriteOnly Property VersionInfo() As String
        Set(ByVal Value As String)
            lblVersionInfo.Text = Value
        End Set
    End Property

    Public WriteOnly Property ProductDescription() As String
        Set(ByVal Value As String)
            lblProductDescription.Text = Value
        End Set
    End Property

    Public WriteOnly Property CopyrightInfo() As String
        Set(ByVal Value As String)
            lblCopyrightInfo.Text = Value
        End Set
    End Property

    Public WriteOnly Property RegistrationID() As String
        Set(ByVal Value As String)
            lblRegistrationID.Text = Value
        End Set
    End Property

    Public WriteOnly Property ProductLogo() As Image
        Set(ByVal Value As Image)
            picProductLogo.Image = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the form's own title-bar icon, unlike ProductLogo, which fills the picture box.
    ''' </summary>
    Public WriteOnly Property ProductIcon() As Icon
        Set(ByVal Value As Icon)
            Me.Icon = Value
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
