Namespace Controls
	Partial Public Class BBDualList
		Inherits System.Windows.Forms.UserControl

		Friend WithEvents tvLeft As BBTreeView
		Friend WithEvents tvRight As BBTreeView
		Friend WithEvents btnMoveRight As System.Windows.Forms.Button
		Friend WithEvents btnMoveAllRight As System.Windows.Forms.Button
		Friend WithEvents btnMoveLeft As System.Windows.Forms.Button
		Friend WithEvents btnMoveAllLeft As System.Windows.Forms.Button

		Private Sub InitializeComponent()
			Me.tvLeft = New BBTreeView
			Me.tvRight = New BBTreeView
			Me.btnMoveRight = New System.Windows.Forms.Button
			Me.btnMoveAllRight = New System.Windows.Forms.Button
			Me.btnMoveLeft = New System.Windows.Forms.Button
			Me.btnMoveAllLeft = New System.Windows.Forms.Button
			Me.SuspendLayout()
			'
			'tvLeft
			'
			Me.tvLeft.AutoRedraw = True
			Me.tvLeft.AutoScroll = True
			Me.tvLeft.BackColor = System.Drawing.SystemColors.Window
			Me.tvLeft.BackgroundScrollMode = BBTreeView.EBackgroundScrollMode.ScrollBGInBothDirections
			Me.tvLeft.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
			Me.tvLeft.ForeColor = System.Drawing.SystemColors.WindowText
			Me.tvLeft.FullRowSelect = True
			Me.tvLeft.GradientEndColor = System.Drawing.SystemColors.Window
			Me.tvLeft.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Horizontal
			Me.tvLeft.HideSelection = False
			Me.tvLeft.Location = New System.Drawing.Point(0, 0)
			Me.tvLeft.MinItemHeight = 0
			Me.tvLeft.Name = "tvLeft"
			Me.tvLeft.SelectedNode = Nothing
			Me.tvLeft.SelectionColor = System.Drawing.SystemColors.Highlight
			Me.tvLeft.ShowLines = False
			Me.tvLeft.ShowPlusMinus = False
			Me.tvLeft.ShowRootLines = False
			Me.tvLeft.Size = New System.Drawing.Size(136, 232)
			Me.tvLeft.TabIndex = 0
			Me.tvLeft.TreeIndent = 16
			Me.tvLeft.TreeLineColor = System.Drawing.SystemColors.ControlDark
			'
			'tvRight
			'
			Me.tvRight.AutoRedraw = True
			Me.tvRight.AutoScroll = True
			Me.tvRight.BackColor = System.Drawing.SystemColors.Window
			Me.tvRight.BackgroundScrollMode = BBTreeView.EBackgroundScrollMode.ScrollBGInBothDirections
			Me.tvRight.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
			Me.tvRight.ForeColor = System.Drawing.SystemColors.WindowText
			Me.tvRight.FullRowSelect = True
			Me.tvRight.GradientEndColor = System.Drawing.SystemColors.Window
			Me.tvRight.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Horizontal
			Me.tvRight.HideSelection = False
			Me.tvRight.Location = New System.Drawing.Point(178, 0)
			Me.tvRight.MinItemHeight = 0
			Me.tvRight.Name = "tvRight"
			Me.tvRight.SelectedNode = Nothing
			Me.tvRight.SelectionColor = System.Drawing.SystemColors.Highlight
			Me.tvRight.ShowLines = False
			Me.tvRight.ShowPlusMinus = False
			Me.tvRight.ShowRootLines = False
			Me.tvRight.Size = New System.Drawing.Size(136, 232)
			Me.tvRight.TabIndex = 1
			Me.tvRight.TreeIndent = 16
			Me.tvRight.TreeLineColor = System.Drawing.SystemColors.ControlDark
			'
			'btnMoveRight
			'
			Me.btnMoveRight.Location = New System.Drawing.Point(144, 53)
			Me.btnMoveRight.Name = "btnMoveRight"
			Me.btnMoveRight.Size = New System.Drawing.Size(26, 24)
			Me.btnMoveRight.TabIndex = 2
			'
			'btnMoveAllRight
			'
			Me.btnMoveAllRight.Location = New System.Drawing.Point(144, 80)
			Me.btnMoveAllRight.Name = "btnMoveAllRight"
			Me.btnMoveAllRight.Size = New System.Drawing.Size(26, 24)
			Me.btnMoveAllRight.TabIndex = 3
			'
			'btnMoveLeft
			'
			Me.btnMoveLeft.Location = New System.Drawing.Point(144, 120)
			Me.btnMoveLeft.Name = "btnMoveLeft"
			Me.btnMoveLeft.Size = New System.Drawing.Size(26, 24)
			Me.btnMoveLeft.TabIndex = 4
			'
			'btnMoveAllLeft
			'
			Me.btnMoveAllLeft.Location = New System.Drawing.Point(144, 145)
			Me.btnMoveAllLeft.Name = "btnMoveAllLeft"
			Me.btnMoveAllLeft.Size = New System.Drawing.Size(26, 24)
			Me.btnMoveAllLeft.TabIndex = 5
			'
			'BBDualList
			'
			Me.Controls.Add(Me.btnMoveAllLeft)
			Me.Controls.Add(Me.btnMoveLeft)
			Me.Controls.Add(Me.btnMoveAllRight)
			Me.Controls.Add(Me.btnMoveRight)
			Me.Controls.Add(Me.tvRight)
			Me.Controls.Add(Me.tvLeft)
			Me.Name = "BBDualList"
			Me.Size = New System.Drawing.Size(320, 232)
			Me.ResumeLayout(False)

		End Sub

	End Class
End Namespace
