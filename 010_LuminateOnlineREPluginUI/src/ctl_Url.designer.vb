<System.CLSCompliant(False)> _
Partial Class ctl_Url
    Inherits ctlPluginOptionBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lnkTestConnection As System.Windows.Forms.LinkLabel
    Friend WithEvents txtUrl As System.Windows.Forms.TextBox
    Friend WithEvents lblMax As System.Windows.Forms.Label
    Friend WithEvents txtMax As System.Windows.Forms.TextBox
    Friend WithEvents txtApiKey As System.Windows.Forms.TextBox
    Friend WithEvents lblApiKey As System.Windows.Forms.Label
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblUsername As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblUrl As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lnkTestConnection = New System.Windows.Forms.LinkLabel()
        Me.txtUrl = New System.Windows.Forms.TextBox()
        Me.lblUrl = New System.Windows.Forms.Label()
        Me.lblMax = New System.Windows.Forms.Label()
        Me.txtMax = New System.Windows.Forms.TextBox()
        Me.txtApiKey = New System.Windows.Forms.TextBox()
        Me.lblApiKey = New System.Windows.Forms.Label()
        Me.txtUsername = New System.Windows.Forms.TextBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lblUsername = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lnkTestConnection
        '
        Me.lnkTestConnection.Location = New System.Drawing.Point(5, 177)
        Me.lnkTestConnection.Name = "lnkTestConnection"
        Me.lnkTestConnection.Size = New System.Drawing.Size(104, 16)
        Me.lnkTestConnection.TabIndex = 9
        Me.lnkTestConnection.TabStop = True
        Me.lnkTestConnection.Text = "Test Connection"
        '
        'txtUrl
        '
        Me.txtUrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUrl.Location = New System.Drawing.Point(67, 74)
        Me.txtUrl.Name = "txtUrl"
        Me.txtUrl.Size = New System.Drawing.Size(369, 20)
        Me.txtUrl.TabIndex = 2
        Me.txtUrl.Text = "https://secure2.convio.net/organization"
        '
        'lblUrl
        '
        Me.lblUrl.Location = New System.Drawing.Point(5, 77)
        Me.lblUrl.Name = "lblUrl"
        Me.lblUrl.Size = New System.Drawing.Size(32, 16)
        Me.lblUrl.TabIndex = 1
        Me.lblUrl.Text = "URL:"
        '
        'lblMax
        '
        Me.lblMax.AutoSize = True
        Me.lblMax.Location = New System.Drawing.Point(5, 230)
        Me.lblMax.Name = "lblMax"
        Me.lblMax.Size = New System.Drawing.Size(192, 13)
        Me.lblMax.TabIndex = 10
        Me.lblMax.Text = "Maximum number of updates to display:"
        '
        'txtMax
        '
        Me.txtMax.Location = New System.Drawing.Point(203, 227)
        Me.txtMax.Name = "txtMax"
        Me.txtMax.Size = New System.Drawing.Size(44, 20)
        Me.txtMax.TabIndex = 12
        Me.txtMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtApiKey
        '
        Me.txtApiKey.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtApiKey.Location = New System.Drawing.Point(67, 100)
        Me.txtApiKey.Name = "txtApiKey"
        Me.txtApiKey.Size = New System.Drawing.Size(183, 20)
        Me.txtApiKey.TabIndex = 4
        '
        'lblApiKey
        '
        Me.lblApiKey.AutoSize = True
        Me.lblApiKey.Location = New System.Drawing.Point(5, 103)
        Me.lblApiKey.Name = "lblApiKey"
        Me.lblApiKey.Size = New System.Drawing.Size(47, 13)
        Me.lblApiKey.TabIndex = 3
        Me.lblApiKey.Text = "API key:"
        '
        'txtUsername
        '
        Me.txtUsername.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUsername.Location = New System.Drawing.Point(67, 126)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(183, 20)
        Me.txtUsername.TabIndex = 6
        '
        'txtPassword
        '
        Me.txtPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPassword.Location = New System.Drawing.Point(67, 152)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(182, 20)
        Me.txtPassword.TabIndex = 8
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'lblUsername
        '
        Me.lblUsername.AutoSize = True
        Me.lblUsername.Location = New System.Drawing.Point(5, 129)
        Me.lblUsername.Name = "lblUsername"
        Me.lblUsername.Size = New System.Drawing.Size(58, 13)
        Me.lblUsername.TabIndex = 5
        Me.lblUsername.Text = "Username:"
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(5, 155)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(56, 13)
        Me.lblPassword.TabIndex = 7
        Me.lblPassword.Text = "Password:"
        '
        'ctl_Url
        '
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.lblUsername)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUsername)
        Me.Controls.Add(Me.lblApiKey)
        Me.Controls.Add(Me.txtApiKey)
        Me.Controls.Add(Me.lblMax)
        Me.Controls.Add(Me.txtMax)
        Me.Controls.Add(Me.lnkTestConnection)
        Me.Controls.Add(Me.txtUrl)
        Me.Controls.Add(Me.lblUrl)
        Me.Name = "ctl_Url"
        Me.Size = New System.Drawing.Size(444, 300)
        Me.Controls.SetChildIndex(Me.lblUrl, 0)
        Me.Controls.SetChildIndex(Me.txtUrl, 0)
        Me.Controls.SetChildIndex(Me.lnkTestConnection, 0)
        Me.Controls.SetChildIndex(Me.txtMax, 0)
        Me.Controls.SetChildIndex(Me.lblMax, 0)
        Me.Controls.SetChildIndex(Me.txtApiKey, 0)
        Me.Controls.SetChildIndex(Me.lblApiKey, 0)
        Me.Controls.SetChildIndex(Me.txtUsername, 0)
        Me.Controls.SetChildIndex(Me.txtPassword, 0)
        Me.Controls.SetChildIndex(Me.lblUsername, 0)
        Me.Controls.SetChildIndex(Me.lblPassword, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
