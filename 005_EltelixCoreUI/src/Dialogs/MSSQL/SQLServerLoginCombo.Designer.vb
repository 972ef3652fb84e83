Namespace Dialogs.MSSQL
Partial Public Class SQLServerLoginCombo

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If (Not (components Is Nothing)) Then
				components.Dispose()
			End If
		End If

		MyBase.Dispose(disposing)
	End Sub

	Private WithEvents picServer As System.Windows.Forms.PictureBox
	Private WithEvents lblSQLServer As System.Windows.Forms.Label
	Private WithEvents cboSQLServer As System.Windows.Forms.ComboBox
	Private WithEvents grpLine As System.Windows.Forms.GroupBox
	Private WithEvents lblConnectUsing As System.Windows.Forms.Label
	Private WithEvents optWindowsAuth As System.Windows.Forms.RadioButton
	Private WithEvents optSQLServerAuth As System.Windows.Forms.RadioButton
	Private WithEvents lblLoginName As System.Windows.Forms.Label
	Private WithEvents txtLoginName As System.Windows.Forms.TextBox
	Private WithEvents txtPassword As System.Windows.Forms.TextBox
	Private WithEvents lblPassword As System.Windows.Forms.Label
	Private WithEvents lnkServerList As System.Windows.Forms.LinkLabel

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SQLServerLoginCombo))
		Me.picServer = New System.Windows.Forms.PictureBox()
		Me.lblSQLServer = New System.Windows.Forms.Label()
		Me.cboSQLServer = New System.Windows.Forms.ComboBox()
		Me.grpLine = New System.Windows.Forms.GroupBox()
		Me.lblConnectUsing = New System.Windows.Forms.Label()
		Me.optWindowsAuth = New System.Windows.Forms.RadioButton()
		Me.optSQLServerAuth = New System.Windows.Forms.RadioButton()
		Me.lblLoginName = New System.Windows.Forms.Label()
		Me.txtLoginName = New System.Windows.Forms.TextBox()
		Me.txtPassword = New System.Windows.Forms.TextBox()
		Me.lblPassword = New System.Windows.Forms.Label()
		Me.lnkServerList = New System.Windows.Forms.LinkLabel()
		Me.SuspendLayout()
		'
		'ApplyBtn
		'
		Me.ApplyBtn.Name = "ApplyBtn"
		'
		'FinishBtn
		'
		Me.FinishBtn.Name = "FinishBtn"
		'
		'OKBtn
		'
		Me.OKBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.OKBtn.Location = New System.Drawing.Point(246, 10)
		Me.OKBtn.Name = "OKBtn"
		Me.OKBtn.TabIndex = 1003
		'
		'BackBtn
		'
		Me.BackBtn.Name = "BackBtn"
		'
		'NextBtn
		'
		Me.NextBtn.Name = "NextBtn"
		'
		'CancelBtn
		'
		Me.CancelBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.CancelBtn.Location = New System.Drawing.Point(304, 10)
		Me.CancelBtn.Name = "CancelBtn"
		Me.CancelBtn.TabIndex = 1004
		'
		'CustomBtn
		'
		Me.CustomBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.CustomBtn.Name = "CustomBtn"
		'
		'picServer
		'
		Me.picServer.Image = CType(resources.GetObject("picServer.Image"), System.Drawing.Image)
		Me.picServer.Location = New System.Drawing.Point(16, 81)
		Me.picServer.Name = "picServer"
		Me.picServer.Size = New System.Drawing.Size(40, 48)
		Me.picServer.TabIndex = 1004
		Me.picServer.TabStop = False
		'
		'lblSQLServer
		'
		Me.lblSQLServer.Location = New System.Drawing.Point(64, 88)
		Me.lblSQLServer.Name = "lblSQLServer"
		Me.lblSQLServer.Size = New System.Drawing.Size(80, 16)
		Me.lblSQLServer.TabIndex = 0
		Me.lblSQLServer.Text = "&SQL Server:"
		'
		'cboSQLServer
		'
		Me.cboSQLServer.Location = New System.Drawing.Point(131, 85)
		Me.cboSQLServer.Name = "cboSQLServer"
		Me.cboSQLServer.Size = New System.Drawing.Size(216, 21)
		Me.cboSQLServer.TabIndex = 1
		'
		'grpLine
		'
		Me.grpLine.Location = New System.Drawing.Point(16, 132)
		Me.grpLine.Name = "grpLine"
		Me.grpLine.Size = New System.Drawing.Size(332, 8)
		Me.grpLine.TabIndex = 3
		Me.grpLine.TabStop = False
		'
		'lblConnectUsing
		'
		Me.lblConnectUsing.Location = New System.Drawing.Point(16, 148)
		Me.lblConnectUsing.Name = "lblConnectUsing"
		Me.lblConnectUsing.Size = New System.Drawing.Size(80, 16)
		Me.lblConnectUsing.TabIndex = 4
		Me.lblConnectUsing.Text = "Connect using:"
		'
		'optWindowsAuth
		'
		Me.optWindowsAuth.Checked = True
		Me.optWindowsAuth.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.optWindowsAuth.Location = New System.Drawing.Point(32, 168)
		Me.optWindowsAuth.Name = "optWindowsAuth"
		Me.optWindowsAuth.Size = New System.Drawing.Size(160, 16)
		Me.optWindowsAuth.TabIndex = 5
		Me.optWindowsAuth.TabStop = True
		Me.optWindowsAuth.Text = "&Windows authentication"
		'
		'optSQLServerAuth
		'
		Me.optSQLServerAuth.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.optSQLServerAuth.Location = New System.Drawing.Point(32, 192)
		Me.optSQLServerAuth.Name = "optSQLServerAuth"
		Me.optSQLServerAuth.Size = New System.Drawing.Size(160, 16)
		Me.optSQLServerAuth.TabIndex = 6
		Me.optSQLServerAuth.Text = "S&QL Server authentication"
		'
		'lblLoginName
		'
		Me.lblLoginName.Enabled = False
		Me.lblLoginName.Location = New System.Drawing.Point(48, 219)
		Me.lblLoginName.Name = "lblLoginName"
		Me.lblLoginName.Size = New System.Drawing.Size(80, 16)
		Me.lblLoginName.TabIndex = 7
		Me.lblLoginName.Text = "&Login name:"
		'
		'txtLoginName
		'
		Me.txtLoginName.Enabled = False
		Me.txtLoginName.Location = New System.Drawing.Point(152, 216)
		Me.txtLoginName.Name = "txtLoginName"
		Me.txtLoginName.Size = New System.Drawing.Size(192, 20)
		Me.txtLoginName.TabIndex = 8
		Me.txtLoginName.Text = ""
		'
		'txtPassword
		'
		Me.txtPassword.Enabled = False
		Me.txtPassword.Location = New System.Drawing.Point(152, 248)
		Me.txtPassword.Name = "txtPassword"
		Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me.txtPassword.Size = New System.Drawing.Size(192, 20)
		Me.txtPassword.TabIndex = 10
		Me.txtPassword.Text = ""
		'
		'lblPassword
		'
		Me.lblPassword.Enabled = False
		Me.lblPassword.Location = New System.Drawing.Point(48, 251)
		Me.lblPassword.Name = "lblPassword"
		Me.lblPassword.Size = New System.Drawing.Size(80, 16)
		Me.lblPassword.TabIndex = 9
		Me.lblPassword.Text = "&Password:"
		'
		'lnkServerList
		'
		Me.lnkServerList.Location = New System.Drawing.Point(212, 112)
		Me.lnkServerList.Name = "lnkServerList"
		Me.lnkServerList.Size = New System.Drawing.Size(136, 14)
		Me.lnkServerList.TabIndex = 2
		Me.lnkServerList.TabStop = True
		Me.lnkServerList.Text = "Available Servers"
		Me.lnkServerList.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'SQLServerLoginCombo
		'
		Me.AcceptButton = Me.OKBtn
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(362, 320)
		Me.Controls.Add(Me.lnkServerList)
		Me.Controls.Add(Me.txtPassword)
		Me.Controls.Add(Me.lblPassword)
		Me.Controls.Add(Me.txtLoginName)
		Me.Controls.Add(Me.lblLoginName)
		Me.Controls.Add(Me.optSQLServerAuth)
		Me.Controls.Add(Me.optWindowsAuth)
		Me.Controls.Add(Me.lblConnectUsing)
		Me.Controls.Add(Me.grpLine)
		Me.Controls.Add(Me.cboSQLServer)
		Me.Controls.Add(Me.lblSQLServer)
		Me.Controls.Add(Me.picServer)
		Me.Description = "Select a server from the list below and provide appropriate login credentials."
		Me.ForeColor = System.Drawing.SystemColors.WindowText
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MinimumSize = New System.Drawing.Size(184, 184)
		Me.Name = "SQLServerLoginCombo"
		Me.ShowPictureBox = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Connect to SQL Server"
		Me.Title = "SQL Server"
		Me.Controls.SetChildIndex(Me.picServer, 0)
		Me.Controls.SetChildIndex(Me.lblSQLServer, 0)
		Me.Controls.SetChildIndex(Me.cboSQLServer, 0)
		Me.Controls.SetChildIndex(Me.grpLine, 0)
		Me.Controls.SetChildIndex(Me.lblConnectUsing, 0)
		Me.Controls.SetChildIndex(Me.optWindowsAuth, 0)
		Me.Controls.SetChildIndex(Me.optSQLServerAuth, 0)
		Me.Controls.SetChildIndex(Me.lblLoginName, 0)
		Me.Controls.SetChildIndex(Me.txtLoginName, 0)
		Me.Controls.SetChildIndex(Me.lblPassword, 0)
		Me.Controls.SetChildIndex(Me.txtPassword, 0)
		Me.Controls.SetChildIndex(Me.lnkServerList, 0)
		Me.ResumeLayout(False)

	End Sub

End Class
End Namespace
