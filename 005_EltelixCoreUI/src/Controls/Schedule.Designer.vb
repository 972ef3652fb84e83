Namespace Controls

	Partial Class Schedule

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

		Friend WithEvents pnlAt As BBGroupBox
		Friend WithEvents dtAt As System.Windows.Forms.DateTimePicker
		Friend WithEvents lblAt As BBLabel
		Friend WithEvents lblInterval As BBLabel
		Friend WithEvents lblMonthlyREvery As BBLabel
		Friend WithEvents cboFrequency As System.Windows.Forms.ComboBox
		Friend WithEvents lblFrequency As BBLabel
		Friend WithEvents pnlWeekDays As BBGroupBox
		Friend WithEvents cboWeeklyInterval As System.Windows.Forms.ComboBox
		Friend WithEvents lblWeeklyOn As BBLabel
		Friend WithEvents chkSun As BBCheckBox
		Friend WithEvents chkThu As BBCheckBox
		Friend WithEvents chkWed As BBCheckBox
		Friend WithEvents chkFri As BBCheckBox
		Friend WithEvents chkSat As BBCheckBox
		Friend WithEvents chkMon As BBCheckBox
		Friend WithEvents chkTue As BBCheckBox
		Friend WithEvents pnlMonthlyF As BBGroupBox
		Friend WithEvents cboMonthlyRIntervalMonth As System.Windows.Forms.ComboBox
		Friend WithEvents cboMonthlyFInterval As System.Windows.Forms.ComboBox
		Friend WithEvents pnlDaily As BBGroupBox
		Friend WithEvents cboMonthlyFIntervalMonth As System.Windows.Forms.ComboBox
		Friend WithEvents lblMonthlyFEvery As BBLabel
		Friend WithEvents pnlMonthlyR As BBGroupBox
		Friend WithEvents cboDailyInterval As System.Windows.Forms.ComboBox
		Friend WithEvents cboMonthlyRIntervalWeek As System.Windows.Forms.ComboBox
		Friend WithEvents cboMonthlyRIntervalDay As System.Windows.Forms.ComboBox

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			Me.pnlAt = New BBGroupBox
			Me.dtAt = New System.Windows.Forms.DateTimePicker
			Me.lblAt = New BBLabel
			Me.lblInterval = New BBLabel
			Me.cboFrequency = New System.Windows.Forms.ComboBox
			Me.lblFrequency = New BBLabel
			Me.pnlWeekDays = New BBGroupBox
			Me.cboWeeklyInterval = New System.Windows.Forms.ComboBox
			Me.lblWeeklyOn = New BBLabel
			Me.chkSun = New BBCheckBox
			Me.chkThu = New BBCheckBox
			Me.chkWed = New BBCheckBox
			Me.chkFri = New BBCheckBox
			Me.chkSat = New BBCheckBox
			Me.chkMon = New BBCheckBox
			Me.chkTue = New BBCheckBox
			Me.pnlMonthlyF = New BBGroupBox
			Me.cboMonthlyFInterval = New System.Windows.Forms.ComboBox
			Me.cboMonthlyFIntervalMonth = New System.Windows.Forms.ComboBox
			Me.lblMonthlyFEvery = New BBLabel
			Me.pnlDaily = New BBGroupBox
			Me.cboDailyInterval = New System.Windows.Forms.ComboBox
			Me.pnlMonthlyR = New BBGroupBox
			Me.cboMonthlyRIntervalMonth = New System.Windows.Forms.ComboBox
			Me.lblMonthlyREvery = New BBLabel
			Me.cboMonthlyRIntervalWeek = New System.Windows.Forms.ComboBox
			Me.cboMonthlyRIntervalDay = New System.Windows.Forms.ComboBox
			Me.pnlAt.SuspendLayout()
			Me.pnlWeekDays.SuspendLayout()
			Me.pnlMonthlyF.SuspendLayout()
			Me.pnlDaily.SuspendLayout()
			Me.pnlMonthlyR.SuspendLayout()
			Me.SuspendLayout()
			'
			'pnlAt
			'
			Me.pnlAt.BackColor = System.Drawing.Color.Transparent
			Me.pnlAt.Controls.Add(Me.dtAt)
			Me.pnlAt.Location = New System.Drawing.Point(214, -2)
			Me.pnlAt.Name = "pnlAt"
			Me.pnlAt.Size = New System.Drawing.Size(154, 24)
			Me.pnlAt.TabIndex = 700
			Me.pnlAt.UseThemeClass = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemeClass.None
			Me.pnlAt.UseThemePart = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemePart.ButtonGroupBox
			'
			'dtAt
			'
			Me.dtAt.CustomFormat = "h:mm tt"
			Me.dtAt.Format = System.Windows.Forms.DateTimePickerFormat.Custom
			Me.dtAt.Location = New System.Drawing.Point(2, 2)
			Me.dtAt.Name = "dtAt"
			Me.dtAt.ShowUpDown = True
			Me.dtAt.Size = New System.Drawing.Size(72, 20)
			Me.dtAt.TabIndex = 803
			'
			'lblAt
			'
			Me.lblAt.BackColor = System.Drawing.Color.Transparent
			Me.lblAt.Location = New System.Drawing.Point(198, 0)
			Me.lblAt.Name = "lblAt"
			Me.lblAt.ShowToolTip = False
			Me.lblAt.Size = New System.Drawing.Size(16, 21)
			Me.lblAt.TabIndex = 802
			Me.lblAt.Text = "at"
			Me.lblAt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
			Me.lblAt.TrimStyle = BBLabel.BBLabelTrimStyle.EllipsesCharacter
			'
			'lblInterval
			'
			Me.lblInterval.BackColor = System.Drawing.Color.Transparent
			Me.lblInterval.Location = New System.Drawing.Point(0, 26)
			Me.lblInterval.Name = "lblInterval"
			Me.lblInterval.ShowToolTip = False
			Me.lblInterval.Size = New System.Drawing.Size(60, 24)
			Me.lblInterval.TabIndex = 804
			Me.lblInterval.Text = "interval"
			Me.lblInterval.TextAlign = System.Drawing.ContentAlignment.MiddleRight
			Me.lblInterval.TrimStyle = BBLabel.BBLabelTrimStyle.EllipsesCharacter
			'
			'cboFrequency
			'
			Me.cboFrequency.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.cboFrequency.Location = New System.Drawing.Point(62, 0)
			Me.cboFrequency.Name = "cboFrequency"
			Me.cboFrequency.Size = New System.Drawing.Size(136, 21)
			Me.cboFrequency.TabIndex = 801
			'
			'lblFrequency
			'
			Me.lblFrequency.BackColor = System.Drawing.Color.Transparent
			Me.lblFrequency.Location = New System.Drawing.Point(2, 0)
			Me.lblFrequency.Name = "lblFrequency"
			Me.lblFrequency.ShowToolTip = False
			Me.lblFrequency.Size = New System.Drawing.Size(61, 21)
			Me.lblFrequency.TabIndex = 800
			Me.lblFrequency.Text = "Frequency:"
			Me.lblFrequency.TextAlign = System.Drawing.ContentAlignment.MiddleRight
			Me.lblFrequency.TrimStyle = BBLabel.BBLabelTrimStyle.EllipsesCharacter
			'
			'cboWeeklyInterval
			'
			Me.cboWeeklyInterval.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.cboWeeklyInterval.Items.AddRange(New Object() {"12 months"})
			Me.cboWeeklyInterval.Location = New System.Drawing.Point(0, 0)
			Me.cboWeeklyInterval.Name = "cboWeeklyInterval"
			Me.cboWeeklyInterval.Size = New System.Drawing.Size(72, 21)
			Me.cboWeeklyInterval.TabIndex = 806
			'
			'lblWeeklyOn
			'
			Me.lblWeeklyOn.BackColor = System.Drawing.Color.Transparent
			Me.lblWeeklyOn.Location = New System.Drawing.Point(72, 0)
			Me.lblWeeklyOn.Name = "lblWeeklyOn"
			Me.lblWeeklyOn.ShowToolTip = False
			Me.lblWeeklyOn.Size = New System.Drawing.Size(18, 21)
			Me.lblWeeklyOn.TabIndex = 807
			Me.lblWeeklyOn.Text = "on"
			Me.lblWeeklyOn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
			Me.lblWeeklyOn.TrimStyle = BBLabel.BBLabelTrimStyle.EllipsesCharacter
			'
			'chkSun
			'
			Me.chkSun.BackColor = System.Drawing.Color.Transparent
			Me.chkSun.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
			Me.chkSun.Location = New System.Drawing.Point(87, 1)
			Me.chkSun.Name = "chkSun"
			Me.chkSun.Size = New System.Drawing.Size(30, 20)
			Me.chkSun.TabIndex = 808
			Me.chkSun.Text = "S"
			Me.chkSun.TextAlign = System.Drawing.ContentAlignment.MiddleRight
			'
			'chkThu
			'
			Me.chkThu.BackColor = System.Drawing.Color.Transparent
			Me.chkThu.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
			Me.chkThu.Location = New System.Drawing.Point(235, 1)
			Me.chkThu.Name = "chkThu"
			Me.chkThu.Size = New System.Drawing.Size(30, 20)
			Me.chkThu.TabIndex = 812
			Me.chkThu.Text = "T"
			Me.chkThu.TextAlign = System.Drawing.ContentAlignment.MiddleRight
			'
			'chkWed
			'
			Me.chkWed.BackColor = System.Drawing.Color.Transparent
			Me.chkWed.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
			Me.chkWed.Location = New System.Drawing.Point(198, 1)
			Me.chkWed.Name = "chkWed"
			Me.chkWed.Size = New System.Drawing.Size(30, 20)
			Me.chkWed.TabIndex = 811
			Me.chkWed.Text = "W"
			Me.chkWed.TextAlign = System.Drawing.ContentAlignment.MiddleRight
			'
			'chkFri
			'
			Me.chkFri.BackColor = System.Drawing.Color.Transparent
			Me.chkFri.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
			Me.chkFri.Location = New System.Drawing.Point(272, 1)
			Me.chkFri.Name = "chkFri"
			Me.chkFri.Size = New System.Drawing.Size(30, 20)
			Me.chkFri.TabIndex = 813
			Me.chkFri.Text = "F"
			Me.chkFri.TextAlign = System.Drawing.ContentAlignment.MiddleRight
			'
			'chkSat
			'
			Me.chkSat.BackColor = System.Drawing.Color.Transparent
			Me.chkSat.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
			Me.chkSat.Location = New System.Drawing.Point(309, 1)
			Me.chkSat.Name = "chkSat"
			Me.chkSat.Size = New System.Drawing.Size(30, 20)
			Me.chkSat.TabIndex = 814
			Me.chkSat.Text = "S"
			Me.chkSat.TextAlign = System.Drawing.ContentAlignment.MiddleRight
			'
			'chkMon
			'
			Me.chkMon.BackColor = System.Drawing.Color.Transparent
			Me.chkMon.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
			Me.chkMon.Location = New System.Drawing.Point(124, 1)
			Me.chkMon.Name = "chkMon"
			Me.chkMon.Size = New System.Drawing.Size(30, 20)
			Me.chkMon.TabIndex = 809
			Me.chkMon.Text = "M"
			Me.chkMon.TextAlign = System.Drawing.ContentAlignment.MiddleRight
			'
			'chkTue
			'
			Me.chkTue.BackColor = System.Drawing.Color.Transparent
			Me.chkTue.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
			Me.chkTue.Location = New System.Drawing.Point(161, 1)
			Me.chkTue.Name = "chkTue"
			Me.chkTue.Size = New System.Drawing.Size(30, 20)
			Me.chkTue.TabIndex = 810
			Me.chkTue.Text = "T"
			Me.chkTue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
			'
			'pnlWeekDays
			'
			Me.pnlWeekDays.BackColor = System.Drawing.Color.Transparent
			Me.pnlWeekDays.BorderStyle = System.Windows.Forms.BorderStyle.None
			Me.pnlWeekDays.Location = New System.Drawing.Point(62, 26)
			Me.pnlWeekDays.Name = "pnlWeekDays"
			Me.pnlWeekDays.Size = New System.Drawing.Size(340, 24)
			Me.pnlWeekDays.TabIndex = 702
			Me.pnlWeekDays.UseThemeClass = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemeClass.None
			Me.pnlWeekDays.UseThemePart = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemePart.ButtonGroupBox
			Me.pnlWeekDays.Controls.Add(Me.cboWeeklyInterval)
			Me.pnlWeekDays.Controls.Add(Me.lblWeeklyOn)
			Me.pnlWeekDays.Controls.Add(Me.chkSun)
			Me.pnlWeekDays.Controls.Add(Me.chkThu)
			Me.pnlWeekDays.Controls.Add(Me.chkWed)
			Me.pnlWeekDays.Controls.Add(Me.chkFri)
			Me.pnlWeekDays.Controls.Add(Me.chkSat)
			Me.pnlWeekDays.Controls.Add(Me.chkMon)
			Me.pnlWeekDays.Controls.Add(Me.chkTue)
			'
			'pnlMonthlyF
			'
			Me.pnlMonthlyF.BackColor = System.Drawing.Color.Transparent
			Me.pnlMonthlyF.UseThemeClass = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemeClass.None
			Me.pnlMonthlyF.UseThemePart = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemePart.ButtonGroupBox
			Me.pnlMonthlyF.Name = "pnlMonthlyF"
			Me.pnlMonthlyF.Size = New System.Drawing.Size(310, 24)
			Me.pnlMonthlyF.TabIndex = 703
			Me.pnlMonthlyF.Controls.Add(Me.cboMonthlyFInterval)
			Me.pnlMonthlyF.Controls.Add(Me.cboMonthlyFIntervalMonth)
			Me.pnlMonthlyF.Controls.Add(Me.lblMonthlyFEvery)
			Me.pnlMonthlyF.Location = New System.Drawing.Point(62, 26)
			'
			'cboMonthlyFInterval
			'
			Me.cboMonthlyFInterval.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.cboMonthlyFInterval.Location = New System.Drawing.Point(0, 0)
			Me.cboMonthlyFInterval.Name = "cboMonthlyFInterval"
			Me.cboMonthlyFInterval.Size = New System.Drawing.Size(72, 21)
			Me.cboMonthlyFInterval.TabIndex = 815
			'
			'cboMonthlyFIntervalMonth
			'
			Me.cboMonthlyFIntervalMonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.cboMonthlyFIntervalMonth.Items.AddRange(New Object() {"12 months"})
			Me.cboMonthlyFIntervalMonth.Location = New System.Drawing.Point(116, 0)
			Me.cboMonthlyFIntervalMonth.Name = "cboMonthlyFIntervalMonth"
			Me.cboMonthlyFIntervalMonth.Size = New System.Drawing.Size(96, 21)
			Me.cboMonthlyFIntervalMonth.TabIndex = 817
			'
			'lblMonthlyFEvery
			'
			Me.lblMonthlyFEvery.BackColor = System.Drawing.Color.Transparent
			Me.lblMonthlyFEvery.Location = New System.Drawing.Point(72, 0)
			Me.lblMonthlyFEvery.Name = "lblMonthlyFEvery"
			Me.lblMonthlyFEvery.ShowToolTip = False
			Me.lblMonthlyFEvery.Size = New System.Drawing.Size(44, 21)
			Me.lblMonthlyFEvery.TabIndex = 816
			Me.lblMonthlyFEvery.Text = "of every"
			Me.lblMonthlyFEvery.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
			Me.lblMonthlyFEvery.TrimStyle = BBLabel.BBLabelTrimStyle.EllipsesCharacter
			'
			'pnlDaily
			'
			Me.pnlDaily.BackColor = System.Drawing.Color.Transparent
			Me.pnlDaily.UseThemeClass = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemeClass.None
			Me.pnlDaily.UseThemePart = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemePart.ButtonGroupBox
			Me.pnlDaily.Location = New System.Drawing.Point(62, 26)
			Me.pnlDaily.Name = "pnlDaily"
			Me.pnlDaily.Size = New System.Drawing.Size(310, 24)
			Me.pnlDaily.TabIndex = 701
			Me.pnlDaily.Controls.Add(Me.cboDailyInterval)
			'
			'cboDailyInterval
			'
			Me.cboDailyInterval.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.cboDailyInterval.Location = New System.Drawing.Point(0, 0)
			Me.cboDailyInterval.Name = "cboDailyInterval"
			Me.cboDailyInterval.Size = New System.Drawing.Size(72, 21)
			Me.cboDailyInterval.TabIndex = 805
			'
			'pnlMonthlyR
			'
			Me.pnlMonthlyR.BackColor = System.Drawing.Color.Transparent
			Me.pnlMonthlyR.UseThemeClass = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemeClass.None
			Me.pnlMonthlyR.UseThemePart = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemePart.ButtonGroupBox
			Me.pnlMonthlyR.Location = New System.Drawing.Point(62, 26)
			Me.pnlMonthlyR.Name = "pnlMonthlyR"
			Me.pnlMonthlyR.Size = New System.Drawing.Size(310, 24)
			Me.pnlMonthlyR.TabIndex = 704
			Me.pnlMonthlyR.Controls.Add(Me.cboMonthlyRIntervalMonth)
			Me.pnlMonthlyR.Controls.Add(Me.lblMonthlyREvery)
			Me.pnlMonthlyR.Controls.Add(Me.cboMonthlyRIntervalWeek)
			Me.pnlMonthlyR.Controls.Add(Me.cboMonthlyRIntervalDay)
			'
			'cboMonthlyRIntervalMonth
			'
			Me.cboMonthlyRIntervalMonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.cboMonthlyRIntervalMonth.Items.AddRange(New Object() {"12 months"})
			Me.cboMonthlyRIntervalMonth.Location = New System.Drawing.Point(214, 0)
			Me.cboMonthlyRIntervalMonth.Name = "cboMonthlyRIntervalMonth"
			Me.cboMonthlyRIntervalMonth.Size = New System.Drawing.Size(96, 21)
			Me.cboMonthlyRIntervalMonth.TabIndex = 818
			'
			'lblMonthlyREvery
			'
			Me.lblMonthlyREvery.BackColor = System.Drawing.Color.Transparent
			Me.lblMonthlyREvery.Location = New System.Drawing.Point(170, 0)
			Me.lblMonthlyREvery.Name = "lblMonthlyREvery"
			Me.lblMonthlyREvery.ShowToolTip = False
			Me.lblMonthlyREvery.Size = New System.Drawing.Size(44, 21)
			Me.lblMonthlyREvery.TabIndex = 820
			Me.lblMonthlyREvery.Text = "of every"
			Me.lblMonthlyREvery.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
			Me.lblMonthlyREvery.TrimStyle = BBLabel.BBLabelTrimStyle.EllipsesCharacter
			'
			'cboMonthlyRIntervalWeek
			'
			Me.cboMonthlyRIntervalWeek.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.cboMonthlyRIntervalWeek.Location = New System.Drawing.Point(0, 0)
			Me.cboMonthlyRIntervalWeek.Name = "cboMonthlyRIntervalWeek"
			Me.cboMonthlyRIntervalWeek.Size = New System.Drawing.Size(72, 21)
			Me.cboMonthlyRIntervalWeek.TabIndex = 819
			'
			'cboMonthlyRIntervalDay
			'
			Me.cboMonthlyRIntervalDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.cboMonthlyRIntervalDay.Location = New System.Drawing.Point(74, 0)
			Me.cboMonthlyRIntervalDay.Name = "cboMonthlyRIntervalDay"
			Me.cboMonthlyRIntervalDay.Size = New System.Drawing.Size(96, 21)
			Me.cboMonthlyRIntervalDay.TabIndex = 821
			'
			'Schedule
			'
			Me.Controls.Add(Me.pnlAt)
			Me.Controls.Add(Me.lblAt)
			Me.Controls.Add(Me.lblInterval)
			Me.Controls.Add(Me.cboFrequency)
			Me.Controls.Add(Me.lblFrequency)
			Me.Controls.Add(Me.pnlWeekDays)
			Me.Controls.Add(Me.pnlMonthlyF)
			Me.Controls.Add(Me.pnlDaily)
			Me.Controls.Add(Me.pnlMonthlyR)
			Me.DockPadding.Bottom = 2
			Me.DockPadding.Left = 2
			Me.DockPadding.Right = 2
			Me.DockPadding.Top = 2
			Me.Name = "Schedule"
			Me.Size = New System.Drawing.Size(402, 54)
			Me.pnlAt.ResumeLayout(False)
			Me.pnlWeekDays.ResumeLayout(False)
			Me.pnlMonthlyF.ResumeLayout(False)
			Me.pnlDaily.ResumeLayout(False)
			Me.pnlMonthlyR.ResumeLayout(False)
			Me.ResumeLayout(False)

		End Sub

	End Class

End Namespace
