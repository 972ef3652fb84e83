Namespace Dialogs.MSSQL

	Partial Class SQLServerCombo
		Inherits BBDialog

#Region " Windows Form Designer generated code "

		'Form overrides dispose to clean up the component list.
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		'Required by the Windows Form Designer
		Private components As System.ComponentModel.IContainer

		Friend WithEvents pnlLogin As System.Windows.Forms.Panel
		Friend WithEvents optUseSQL As System.Windows.Forms.RadioButton
		Friend WithEvents optUseWinNT As System.Windows.Forms.RadioButton
		Friend WithEvents PasswordTextBox As System.Windows.Forms.TextBox
		Friend WithEvents LoginNameTextBox As System.Windows.Forms.TextBox
		Friend WithEvents Label1 As System.Windows.Forms.Label
		Friend WithEvents TestLinkLabel As LinkLabel
		Friend WithEvents lnkServerList As LinkLabel
		Friend WithEvents cboServers As ComboBox
		Friend WithEvents lblServer As System.Windows.Forms.Label
		Friend WithEvents Panel1 As System.Windows.Forms.Panel
		Friend WithEvents lblDatabase As System.Windows.Forms.Label
		Friend WithEvents cboDatabase As ComboBox
		Friend WithEvents lblTop As System.Windows.Forms.Label
        Friend WithEvents lblLogin As System.Windows.Forms.Label
		Friend WithEvents pnlDatabase As System.Windows.Forms.Panel
		Friend WithEvents LoginLabel As System.Windows.Forms.Label
		Friend WithEvents PasswordLabel As System.Windows.Forms.Label
		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			Me.pnlLogin = New System.Windows.Forms.Panel
			Me.TestLinkLabel = New System.Windows.Forms.LinkLabel
			Me.lblLogin = New System.Windows.Forms.Label
			Me.Label1 = New System.Windows.Forms.Label
			Me.optUseSQL = New System.Windows.Forms.RadioButton
			Me.optUseWinNT = New System.Windows.Forms.RadioButton
			Me.PasswordTextBox = New System.Windows.Forms.TextBox
			Me.LoginNameTextBox = New System.Windows.Forms.TextBox
			Me.PasswordLabel = New System.Windows.Forms.Label
			Me.LoginLabel = New System.Windows.Forms.Label
			Me.pnlDatabase = New System.Windows.Forms.Panel
			Me.cboDatabase = New System.Windows.Forms.ComboBox
			Me.lblTop = New System.Windows.Forms.Label
			Me.lblDatabase = New System.Windows.Forms.Label
			Me.Panel1 = New System.Windows.Forms.Panel
			Me.lnkServerList = New System.Windows.Forms.LinkLabel
			Me.cboServers = New System.Windows.Forms.ComboBox
			Me.lblServer = New System.Windows.Forms.Label
			Me.pnlLogin.SuspendLayout()
			Me.pnlDatabase.SuspendLayout()
			Me.Panel1.SuspendLayout()
			Me.SuspendLayout()
			'
			'CancelBtn
			'
			Me.CancelBtn.Location = New System.Drawing.Point(220, 10)
			'
			'OKBtn
			'
			Me.OKBtn.Location = New System.Drawing.Point(162, 10)
			'
			'pnlLogin
			'
			Me.pnlLogin.Controls.AddRange(New System.Windows.Forms.Control() {Me.TestLinkLabel, Me.lblLogin, Me.Label1, Me.optUseSQL, Me.optUseWinNT, Me.PasswordTextBox, Me.LoginNameTextBox, Me.PasswordLabel, Me.LoginLabel})
			Me.pnlLogin.Location = New System.Drawing.Point(4, 103)
			Me.pnlLogin.Name = "pnlLogin"
			Me.pnlLogin.Size = New System.Drawing.Size(272, 112)
			Me.pnlLogin.TabIndex = 1
			'
			'TestLinkLabel
			'
			Me.TestLinkLabel.Location = New System.Drawing.Point(180, 98)
			Me.TestLinkLabel.Name = "TestLinkLabel"
			Me.TestLinkLabel.Size = New System.Drawing.Size(84, 14)
			Me.TestLinkLabel.TabIndex = 7
			Me.TestLinkLabel.TabStop = True
			Me.TestLinkLabel.Text = "Test connection"
			'
			'lblLogin
			'
			Me.lblLogin.Location = New System.Drawing.Point(1, 7)
			Me.lblLogin.Name = "lblLogin"
			Me.lblLogin.Size = New System.Drawing.Size(42, 21)
			Me.lblLogin.TabIndex = 0
			Me.lblLogin.Text = "Login:"
            Me.lblLogin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'Label1
			'
            Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
			Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
			Me.Label1.Name = "Label1"
			Me.Label1.Size = New System.Drawing.Size(272, 3)
			Me.Label1.TabIndex = 25
			'
			'optUseSQL
			'
			Me.optUseSQL.Location = New System.Drawing.Point(44, 29)
			Me.optUseSQL.Name = "optUseSQL"
			Me.optUseSQL.Size = New System.Drawing.Size(220, 21)
			Me.optUseSQL.TabIndex = 2
			Me.optUseSQL.Text = "Use SQL Server authentication"
			'
			'optUseWinNT
			'
            Me.optUseWinNT.Checked = True
			Me.optUseWinNT.Location = New System.Drawing.Point(44, 7)
			Me.optUseWinNT.Name = "optUseWinNT"
			Me.optUseWinNT.Size = New System.Drawing.Size(220, 21)
			Me.optUseWinNT.TabIndex = 1
            Me.optUseWinNT.TabStop = True
			Me.optUseWinNT.Text = "Use Windows NT authentication"
			'
			'PasswordTextBox
			'
			Me.PasswordTextBox.Location = New System.Drawing.Point(121, 75)
			Me.PasswordTextBox.Name = "PasswordTextBox"
			Me.PasswordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
			Me.PasswordTextBox.Size = New System.Drawing.Size(143, 20)
			Me.PasswordTextBox.TabIndex = 6
			Me.PasswordTextBox.Text = ""
			'
			'LoginNameTextBox
			'
			Me.LoginNameTextBox.Location = New System.Drawing.Point(121, 51)
			Me.LoginNameTextBox.Name = "LoginNameTextBox"
			Me.LoginNameTextBox.Size = New System.Drawing.Size(143, 20)
			Me.LoginNameTextBox.TabIndex = 4
			Me.LoginNameTextBox.Text = ""
			'
			'PasswordLabel
			'
			Me.PasswordLabel.Location = New System.Drawing.Point(59, 75)
			Me.PasswordLabel.Name = "PasswordLabel"
			Me.PasswordLabel.Size = New System.Drawing.Size(76, 20)
			Me.PasswordLabel.TabIndex = 5
			Me.PasswordLabel.Text = "Password:"
            Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'LoginLabel
			'
			Me.LoginLabel.Location = New System.Drawing.Point(59, 51)
			Me.LoginLabel.Name = "LoginLabel"
			Me.LoginLabel.Size = New System.Drawing.Size(76, 20)
			Me.LoginLabel.TabIndex = 3
			Me.LoginLabel.Text = "&Login name:"
			Me.LoginLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'pnlDatabase
			'
			Me.pnlDatabase.Controls.AddRange(New System.Windows.Forms.Control() {Me.cboDatabase, Me.lblTop, Me.lblDatabase})
			Me.pnlDatabase.Location = New System.Drawing.Point(4, 219)
			Me.pnlDatabase.Name = "pnlDatabase"
			Me.pnlDatabase.Size = New System.Drawing.Size(272, 44)
			Me.pnlDatabase.TabIndex = 2
			'
			'cboDatabase
			'
            Me.cboDatabase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.cboDatabase.Location = New System.Drawing.Point(59, 7)
			Me.cboDatabase.Name = "cboDatabase"
			Me.cboDatabase.Size = New System.Drawing.Size(205, 21)
			Me.cboDatabase.TabIndex = 2
			'
			'lblTop
			'
            Me.lblTop.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
			Me.lblTop.Dock = System.Windows.Forms.DockStyle.Top
			Me.lblTop.Name = "lblTop"
			Me.lblTop.Size = New System.Drawing.Size(272, 3)
			Me.lblTop.TabIndex = 0
			'
			'lblDatabase
			'
			Me.lblDatabase.Location = New System.Drawing.Point(2, 7)
			Me.lblDatabase.Name = "lblDatabase"
			Me.lblDatabase.Size = New System.Drawing.Size(68, 21)
			Me.lblDatabase.TabIndex = 1
			Me.lblDatabase.Text = "Database:"
			Me.lblDatabase.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'Panel1
			'
			Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.lnkServerList, Me.cboServers, Me.lblServer})
			Me.Panel1.Location = New System.Drawing.Point(4, 53)
			Me.Panel1.Name = "Panel1"
			Me.Panel1.Size = New System.Drawing.Size(272, 48)
			Me.Panel1.TabIndex = 0
			'
			'lnkServerList
			'
			Me.lnkServerList.Location = New System.Drawing.Point(126, 30)
			Me.lnkServerList.Name = "lnkServerList"
			Me.lnkServerList.Size = New System.Drawing.Size(136, 14)
			Me.lnkServerList.TabIndex = 2
			Me.lnkServerList.TabStop = True
			Me.lnkServerList.Text = "Available Servers"
			Me.lnkServerList.TextAlign = System.Drawing.ContentAlignment.TopRight
			'
			'cboServers
			'
            Me.cboServers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.cboServers.Location = New System.Drawing.Point(44, 5)
			Me.cboServers.Name = "cboServers"
			Me.cboServers.Size = New System.Drawing.Size(220, 21)
			Me.cboServers.TabIndex = 1
			'
			'lblServer
			'
			Me.lblServer.Location = New System.Drawing.Point(2, 5)
			Me.lblServer.Name = "lblServer"
			Me.lblServer.Size = New System.Drawing.Size(42, 21)
			Me.lblServer.TabIndex = 0
			Me.lblServer.Text = "Server:"
            Me.lblServer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'SQLServerCombo
			'
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
			Me.ClientSize = New System.Drawing.Size(278, 303)
			Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel1, Me.pnlDatabase, Me.pnlLogin})
			Me.Description = "Select a server and database from the lists below."
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.MinimumSize = New System.Drawing.Size(184, 184)
			Me.Name = "SQLServerCombo"
			Me.ShowPictureBox = False
			Me.Text = "Select SQL Server Database"
			Me.Title = " SQL Server"
			Me.TopPanelHeight = 50
			Me.pnlLogin.ResumeLayout(False)
			Me.pnlDatabase.ResumeLayout(False)
			Me.Panel1.ResumeLayout(False)
			Me.ResumeLayout(False)

		End Sub

#End Region

	End Class

End Namespace
