Namespace Dialogs.MSSQL
  Partial Class SQLServerLoginForm
    Inherits BBDialog

#Region "Component Members"
    Friend WithEvents LoginLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents LoginNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents optUseWinNT As System.Windows.Forms.RadioButton
    Friend WithEvents PasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TestLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents optUseSQL As System.Windows.Forms.RadioButton
#End Region

#Region "Component Code"
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
        If Not (components Is Nothing) Then components.Dispose()
      End If
      MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Me.LoginLabel = New System.Windows.Forms.Label
      Me.PasswordLabel = New System.Windows.Forms.Label
      Me.LoginNameTextBox = New System.Windows.Forms.TextBox
      Me.PasswordTextBox = New System.Windows.Forms.TextBox
      Me.TestLinkLabel = New System.Windows.Forms.LinkLabel
      Me.optUseWinNT = New System.Windows.Forms.RadioButton
      Me.optUseSQL = New System.Windows.Forms.RadioButton
      Me.SuspendLayout()
      '
      'ApplyBtn
      '
      Me.ApplyBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.ApplyBtn.Name = "ApplyBtn"
      '
      'FinishBtn
      '
      Me.FinishBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.FinishBtn.Name = "FinishBtn"
      '
      'OKBtn
      '
      Me.OKBtn.Location = New System.Drawing.Point(124, 10)
      Me.OKBtn.Name = "OKBtn"
      Me.OKBtn.TabIndex = 8
      Me.OKBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
      '
      'BackBtn
      '
      Me.BackBtn.Name = "BackBtn"
      Me.BackBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
      '
      'NextBtn
      '
      Me.NextBtn.Name = "NextBtn"
      Me.NextBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
      '
      'CancelBtn
      '
      Me.CancelBtn.Location = New System.Drawing.Point(182, 10)
      Me.CancelBtn.Name = "CancelBtn"
      Me.CancelBtn.TabIndex = 9
      Me.CancelBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
      '
      'CustomBtn
      '
      Me.CustomBtn.Name = "CustomBtn"
      Me.CustomBtn.TabIndex = 7
      Me.CustomBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
      '
      'LoginLabel
      '
      Me.LoginLabel.ForeColor = System.Drawing.SystemColors.WindowText
      Me.LoginLabel.Location = New System.Drawing.Point(14, 114)
      Me.LoginLabel.Name = "LoginLabel"
      Me.LoginLabel.Size = New System.Drawing.Size(76, 20)
      Me.LoginLabel.TabIndex = 2
      Me.LoginLabel.Text = "&Login name:"
      Me.LoginLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'PasswordLabel
      '
      Me.PasswordLabel.ForeColor = System.Drawing.SystemColors.WindowText
      Me.PasswordLabel.Location = New System.Drawing.Point(14, 138)
      Me.PasswordLabel.Name = "PasswordLabel"
      Me.PasswordLabel.Size = New System.Drawing.Size(76, 20)
      Me.PasswordLabel.TabIndex = 4
      Me.PasswordLabel.Text = "Password:"
      Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'LoginNameTextBox
      '
      Me.LoginNameTextBox.Location = New System.Drawing.Point(77, 114)
      Me.LoginNameTextBox.Name = "LoginNameTextBox"
      Me.LoginNameTextBox.Size = New System.Drawing.Size(146, 20)
      Me.LoginNameTextBox.TabIndex = 3
      Me.LoginNameTextBox.Text = ""
      '
      'PasswordTextBox
      '
      Me.PasswordTextBox.Location = New System.Drawing.Point(77, 138)
      Me.PasswordTextBox.Name = "PasswordTextBox"
      Me.PasswordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
      Me.PasswordTextBox.Size = New System.Drawing.Size(146, 20)
      Me.PasswordTextBox.TabIndex = 5
      Me.PasswordTextBox.Text = ""
      '
      'TestLinkLabel
      '
      Me.TestLinkLabel.Location = New System.Drawing.Point(142, 160)
      Me.TestLinkLabel.Name = "TestLinkLabel"
      Me.TestLinkLabel.Size = New System.Drawing.Size(84, 14)
      Me.TestLinkLabel.TabIndex = 6
      Me.TestLinkLabel.TabStop = True
      Me.TestLinkLabel.Text = "Test connection"
      '
      'optUseWinNT
      '
      Me.optUseWinNT.Checked = True
      Me.optUseWinNT.ForeColor = System.Drawing.SystemColors.WindowText
      Me.optUseWinNT.Location = New System.Drawing.Point(9, 70)
      Me.optUseWinNT.Name = "optUseWinNT"
      Me.optUseWinNT.Size = New System.Drawing.Size(222, 16)
      Me.optUseWinNT.TabIndex = 0
      Me.optUseWinNT.TabStop = True
      Me.optUseWinNT.Text = "Use Windows NT authentication"
      Me.optUseWinNT.FlatStyle = System.Windows.Forms.FlatStyle.System
      '
      'optUseSQL
      '
      Me.optUseSQL.ForeColor = System.Drawing.SystemColors.WindowText
      Me.optUseSQL.Location = New System.Drawing.Point(9, 93)
      Me.optUseSQL.Name = "optUseSQL"
      Me.optUseSQL.Size = New System.Drawing.Size(222, 16)
      Me.optUseSQL.TabIndex = 1
      Me.optUseSQL.Text = "Use SQL Server authentication"
      Me.optUseSQL.FlatStyle = System.Windows.Forms.FlatStyle.System
      '
      'SQLServerLoginForm
      '
      Me.AcceptButton = Me.OKBtn
      Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
      Me.ClientSize = New System.Drawing.Size(240, 221)
      Me.Controls.Add(Me.optUseSQL)
      Me.Controls.Add(Me.optUseWinNT)
      Me.Controls.Add(Me.TestLinkLabel)
      Me.Controls.Add(Me.PasswordTextBox)
      Me.Controls.Add(Me.LoginNameTextBox)
      Me.Controls.Add(Me.PasswordLabel)
      Me.Controls.Add(Me.LoginLabel)
      Me.Description = "Enter the login name and password for this server."
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
      Me.ImageWidth = 10
      Me.MinimumSize = New System.Drawing.Size(184, 184)
      Me.Name = "SQLServerLoginForm"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "SQL Server Login"
      Me.Title = "Connect to %1"
      Me.TopPanelHeight = 60
      Me.Controls.SetChildIndex(Me.LoginLabel, 0)
      Me.Controls.SetChildIndex(Me.PasswordLabel, 0)
      Me.Controls.SetChildIndex(Me.LoginNameTextBox, 0)
      Me.Controls.SetChildIndex(Me.PasswordTextBox, 0)
      Me.Controls.SetChildIndex(Me.TestLinkLabel, 0)
      Me.Controls.SetChildIndex(Me.optUseWinNT, 0)
      Me.Controls.SetChildIndex(Me.optUseSQL, 0)
      Me.ResumeLayout(False)

    End Sub

#End Region

  End Class
End Namespace
