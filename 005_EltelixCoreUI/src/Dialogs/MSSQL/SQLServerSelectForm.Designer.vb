Namespace Dialogs.MSSQL
Partial Public Class SQLServerSelectForm

	Friend WithEvents SvrListBox As System.Windows.Forms.ListBox
	Friend WithEvents RefreshListLinkLabel As System.Windows.Forms.LinkLabel
	Friend WithEvents lnkServerList As System.Windows.Forms.LinkLabel
	Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
	Private components As System.ComponentModel.IContainer

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.SvrListBox = New System.Windows.Forms.ListBox()
		Me.RefreshListLinkLabel = New System.Windows.Forms.LinkLabel()
		Me.lnkServerList = New System.Windows.Forms.LinkLabel()
		Me.TextBox1 = New System.Windows.Forms.TextBox()
		Me.SuspendLayout()
		'
		'ApplyBtn
		'
		Me.ApplyBtn.Name = "ApplyBtn"
		Me.ApplyBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
		'
		'CustomBtn
		'
		Me.CustomBtn.Name = "CustomBtn"
		Me.CustomBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
		'
		'CancelBtn
		'
		Me.CancelBtn.Location = New System.Drawing.Point(212, 10)
		Me.CancelBtn.Name = "CancelBtn"
		Me.CancelBtn.TabIndex = 1004
		Me.CancelBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
		'
		'FinishBtn
		'
		Me.FinishBtn.Name = "FinishBtn"
		Me.FinishBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
		'
		'NextBtn
		'
		Me.NextBtn.Name = "NextBtn"
		Me.NextBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
		'
		'BackBtn
		'
		Me.BackBtn.Name = "BackBtn"
		Me.BackBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
		'
		'OKBtn
		'
		Me.OKBtn.Location = New System.Drawing.Point(154, 10)
		Me.OKBtn.Name = "OKBtn"
		Me.OKBtn.TabIndex = 1003
		Me.OKBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
		'
		'SvrListBox
		'
		Me.SvrListBox.Location = New System.Drawing.Point(8, 112)
		Me.SvrListBox.Name = "SvrListBox"
		Me.SvrListBox.Size = New System.Drawing.Size(255, 160)
		Me.SvrListBox.TabIndex = 4
		'
		'RefreshListLinkLabel
		'
		Me.RefreshListLinkLabel.Location = New System.Drawing.Point(8, 280)
		Me.RefreshListLinkLabel.Name = "RefreshListLinkLabel"
		Me.RefreshListLinkLabel.Size = New System.Drawing.Size(62, 14)
		Me.RefreshListLinkLabel.TabIndex = 5
		Me.RefreshListLinkLabel.TabStop = True
		Me.RefreshListLinkLabel.Text = "Refresh list"
		Me.RefreshListLinkLabel.Visible = False
		'
		'lnkServerList
		'
		Me.lnkServerList.Location = New System.Drawing.Point(128, 280)
		Me.lnkServerList.Name = "lnkServerList"
		Me.lnkServerList.Size = New System.Drawing.Size(133, 14)
		Me.lnkServerList.TabIndex = 6
		Me.lnkServerList.TabStop = True
		Me.lnkServerList.Text = "Available Servers"
		Me.lnkServerList.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'TextBox1
		'
		Me.TextBox1.Location = New System.Drawing.Point(8, 80)
		Me.TextBox1.Name = "TextBox1"
		Me.TextBox1.Size = New System.Drawing.Size(256, 20)
		Me.TextBox1.TabIndex = 1
		Me.TextBox1.Text = ""
		'
		'SQLServerSelectForm
		'
		Me.AcceptButton = Me.OKBtn
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(270, 336)
		Me.Controls.Add(Me.TextBox1)
		Me.Controls.Add(Me.lnkServerList)
		Me.Controls.Add(Me.RefreshListLinkLabel)
		Me.Controls.Add(Me.SvrListBox)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MinimumSize = New System.Drawing.Size(184, 184)
		Me.Name = "SQLServerSelectForm"
		Me.ShowPictureBox = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Available SQL Servers"
		Me.Controls.SetChildIndex(Me.SvrListBox, 0)
		Me.Controls.SetChildIndex(Me.RefreshListLinkLabel, 0)
		Me.Controls.SetChildIndex(Me.lnkServerList, 0)
		Me.Controls.SetChildIndex(Me.TextBox1, 0)
		Me.ResumeLayout(False)

	End Sub

End Class
End Namespace
