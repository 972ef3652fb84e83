Namespace Wizards
Partial Class ScheduleForm
    Inherits Eltelix.CoreUI.Dialogs.BBPanelDialog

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

    Friend WithEvents IntroductionPanel As System.Windows.Forms.Panel
    Friend WithEvents FinishPanel As System.Windows.Forms.Panel
    Friend WithEvents FinishLabel As System.Windows.Forms.Label
    Friend WithEvents IntroLabel As System.Windows.Forms.Label
    Friend WithEvents DayRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents TheRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents nudDay As Eltelix.CoreUI.Controls.BBNumericUpDown
    Friend WithEvents nudMonth As Eltelix.CoreUI.Controls.BBNumericUpDown
    Friend WithEvents DayMonthLabel As System.Windows.Forms.Label
    Friend WithEvents DayOfEveryLabel As System.Windows.Forms.Label
    Friend WithEvents TheOrdinalComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents TheDayComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents nudTheMonth As Eltelix.CoreUI.Controls.BBNumericUpDown
    Friend WithEvents TheOfEveryLabel As System.Windows.Forms.Label
    Friend WithEvents TheMonthLabel As System.Windows.Forms.Label
    Friend WithEvents MonthlyPanel As System.Windows.Forms.Panel
    Friend WithEvents WeeklyPanel As System.Windows.Forms.Panel
    Friend WithEvents EveryLabel As System.Windows.Forms.Label
    Friend WithEvents EveryWeekOnLabel As System.Windows.Forms.Label
    Friend WithEvents nud1 As Eltelix.CoreUI.Controls.BBNumericUpDown
    Friend WithEvents SunCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MonCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TueCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents ThuCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FriCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SatCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DailyPanel As System.Windows.Forms.Panel
    Friend WithEvents DailyLabel As System.Windows.Forms.Label
    Friend WithEvents nudDaily As Eltelix.CoreUI.Controls.BBNumericUpDown
    Friend WithEvents DailyEveryLabel As System.Windows.Forms.Label
    Friend WithEvents FrequencyPanel As System.Windows.Forms.Panel
    Friend WithEvents FrequencyDailyRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents FrequencyWeeklyRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents FrequencyMonthlyRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents DailyFrequencyPanel As System.Windows.Forms.Panel
    Friend WithEvents DailyFrequencyEveryRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents DailyFrequencyOnceRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents DailyFrequencyOnceDomainUpDown As System.Windows.Forms.DomainUpDown
    Friend WithEvents DailyFrequencyOnceBetweenLabel As System.Windows.Forms.Label
    Friend WithEvents nudDailyFrequencyEvery As Eltelix.CoreUI.Controls.BBNumericUpDown
    Friend WithEvents DailyFrequencyOnceEveryComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DomainUpDown1 As System.Windows.Forms.DomainUpDown
    Friend WithEvents DomainUpDown2 As System.Windows.Forms.DomainUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DurationPanel As System.Windows.Forms.Panel
    Friend WithEvents DurationLabel As System.Windows.Forms.Label
    Friend WithEvents StartDateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents DurationNoEndDateRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents DurationEndDateRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents EndDateTimePicker As System.Windows.Forms.DateTimePicker

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.IntroductionPanel = New System.Windows.Forms.Panel
        Me.IntroLabel = New System.Windows.Forms.Label
        Me.FinishPanel = New System.Windows.Forms.Panel
        Me.FinishLabel = New System.Windows.Forms.Label
        Me.MonthlyPanel = New System.Windows.Forms.Panel
        Me.nudTheMonth = New Eltelix.CoreUI.Controls.BBNumericUpDown
        Me.TheMonthLabel = New System.Windows.Forms.Label
        Me.TheDayComboBox = New System.Windows.Forms.ComboBox
        Me.TheOrdinalComboBox = New System.Windows.Forms.ComboBox
        Me.nudMonth = New Eltelix.CoreUI.Controls.BBNumericUpDown
        Me.DayOfEveryLabel = New System.Windows.Forms.Label
        Me.DayMonthLabel = New System.Windows.Forms.Label
        Me.nudDay = New Eltelix.CoreUI.Controls.BBNumericUpDown
        Me.TheRadioButton = New System.Windows.Forms.RadioButton
        Me.DayRadioButton = New System.Windows.Forms.RadioButton
        Me.TheOfEveryLabel = New System.Windows.Forms.Label
        Me.WeeklyPanel = New System.Windows.Forms.Panel
        Me.SatCheckBox = New System.Windows.Forms.CheckBox
        Me.FriCheckBox = New System.Windows.Forms.CheckBox
        Me.ThuCheckBox = New System.Windows.Forms.CheckBox
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.TueCheckBox = New System.Windows.Forms.CheckBox
        Me.MonCheckBox = New System.Windows.Forms.CheckBox
        Me.SunCheckBox = New System.Windows.Forms.CheckBox
        Me.EveryWeekOnLabel = New System.Windows.Forms.Label
        Me.nud1 = New Eltelix.CoreUI.Controls.BBNumericUpDown
        Me.EveryLabel = New System.Windows.Forms.Label
        Me.DailyPanel = New System.Windows.Forms.Panel
        Me.DailyLabel = New System.Windows.Forms.Label
        Me.nudDaily = New Eltelix.CoreUI.Controls.BBNumericUpDown
        Me.DailyEveryLabel = New System.Windows.Forms.Label
        Me.FrequencyPanel = New System.Windows.Forms.Panel
        Me.FrequencyMonthlyRadioButton = New System.Windows.Forms.RadioButton
        Me.FrequencyWeeklyRadioButton = New System.Windows.Forms.RadioButton
        Me.FrequencyDailyRadioButton = New System.Windows.Forms.RadioButton
        Me.DailyFrequencyPanel = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.DomainUpDown2 = New System.Windows.Forms.DomainUpDown
        Me.DomainUpDown1 = New System.Windows.Forms.DomainUpDown
        Me.DailyFrequencyOnceEveryComboBox = New System.Windows.Forms.ComboBox
        Me.DailyFrequencyOnceBetweenLabel = New System.Windows.Forms.Label
        Me.nudDailyFrequencyEvery = New Eltelix.CoreUI.Controls.BBNumericUpDown
        Me.DailyFrequencyOnceDomainUpDown = New System.Windows.Forms.DomainUpDown
        Me.DailyFrequencyEveryRadioButton = New System.Windows.Forms.RadioButton
        Me.DailyFrequencyOnceRadioButton = New System.Windows.Forms.RadioButton
        Me.DurationPanel = New System.Windows.Forms.Panel
        Me.EndDateTimePicker = New System.Windows.Forms.DateTimePicker
        Me.DurationNoEndDateRadioButton = New System.Windows.Forms.RadioButton
        Me.DurationEndDateRadioButton = New System.Windows.Forms.RadioButton
        Me.StartDateTimePicker1 = New System.Windows.Forms.DateTimePicker
        Me.DurationLabel = New System.Windows.Forms.Label
        Me.ParentPanel.SuspendLayout()
        Me.IntroductionPanel.SuspendLayout()
        Me.FinishPanel.SuspendLayout()
        Me.MonthlyPanel.SuspendLayout()
        Me.WeeklyPanel.SuspendLayout()
        Me.DailyPanel.SuspendLayout()
        Me.FrequencyPanel.SuspendLayout()
        Me.DailyFrequencyPanel.SuspendLayout()
        Me.DurationPanel.SuspendLayout()
        '
        'ParentPanel
        '
        Me.ParentPanel.Controls.Add(Me.DurationPanel)
        Me.ParentPanel.Controls.Add(Me.DailyFrequencyPanel)
        Me.ParentPanel.Controls.Add(Me.FrequencyPanel)
        Me.ParentPanel.Controls.Add(Me.DailyPanel)
        Me.ParentPanel.Controls.Add(Me.WeeklyPanel)
        Me.ParentPanel.Controls.Add(Me.MonthlyPanel)
        Me.ParentPanel.Controls.Add(Me.FinishPanel)
        Me.ParentPanel.Controls.Add(Me.IntroductionPanel)
        Me.ParentPanel.Location = New System.Drawing.Point(6, 52)
        Me.ParentPanel.Name = "ParentPanel"
        Me.ParentPanel.Size = New System.Drawing.Size(752, 376)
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
        Me.OKBtn.Name = "OKBtn"
        '
        'BackBtn
        '
        Me.BackBtn.Location = New System.Drawing.Point(582, 10)
        Me.BackBtn.Name = "BackBtn"
        '
        'NextBtn
        '
        Me.NextBtn.Location = New System.Drawing.Point(640, 10)
        Me.NextBtn.Name = "NextBtn"
        '
        'CancelBtn
        '
        Me.CancelBtn.Location = New System.Drawing.Point(698, 10)
        Me.CancelBtn.Name = "CancelBtn"
        '
        'CustomBtn
        '
        Me.CustomBtn.Name = "CustomBtn"
        '
        'IntroductionPanel
        '
        Me.IntroductionPanel.Controls.Add(Me.IntroLabel)
        Me.IntroductionPanel.Location = New System.Drawing.Point(12, 12)
        Me.IntroductionPanel.Name = "IntroductionPanel"
        Me.IntroductionPanel.Size = New System.Drawing.Size(124, 38)
        Me.IntroductionPanel.TabIndex = 0
        '
        'IntroLabel
        '
        Me.IntroLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.IntroLabel.Location = New System.Drawing.Point(10, 10)
        Me.IntroLabel.Name = "IntroLabel"
        Me.IntroLabel.Size = New System.Drawing.Size(106, 12)
        Me.IntroLabel.TabIndex = 0
        Me.IntroLabel.Text = "Introduction"
        '
        'FinishPanel
        '
        Me.FinishPanel.Controls.Add(Me.FinishLabel)
        Me.FinishPanel.Location = New System.Drawing.Point(140, 14)
        Me.FinishPanel.Name = "FinishPanel"
        Me.FinishPanel.Size = New System.Drawing.Size(132, 40)
        Me.FinishPanel.TabIndex = 1
        '
        'FinishLabel
        '
        Me.FinishLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FinishLabel.Location = New System.Drawing.Point(14, 12)
        Me.FinishLabel.Name = "FinishLabel"
        Me.FinishLabel.Size = New System.Drawing.Size(106, 12)
        Me.FinishLabel.TabIndex = 0
        Me.FinishLabel.Text = "Finish"
        '
        'MonthlyPanel
        '
        Me.MonthlyPanel.Controls.Add(Me.nudTheMonth)
        Me.MonthlyPanel.Controls.Add(Me.TheMonthLabel)
        Me.MonthlyPanel.Controls.Add(Me.TheDayComboBox)
        Me.MonthlyPanel.Controls.Add(Me.TheOrdinalComboBox)
        Me.MonthlyPanel.Controls.Add(Me.nudMonth)
        Me.MonthlyPanel.Controls.Add(Me.DayOfEveryLabel)
        Me.MonthlyPanel.Controls.Add(Me.DayMonthLabel)
        Me.MonthlyPanel.Controls.Add(Me.nudDay)
        Me.MonthlyPanel.Controls.Add(Me.TheRadioButton)
        Me.MonthlyPanel.Controls.Add(Me.DayRadioButton)
        Me.MonthlyPanel.Controls.Add(Me.TheOfEveryLabel)
        Me.MonthlyPanel.Location = New System.Drawing.Point(388, 10)
        Me.MonthlyPanel.Name = "MonthlyPanel"
        Me.MonthlyPanel.Size = New System.Drawing.Size(342, 104)
        Me.MonthlyPanel.TabIndex = 2
        '
        'nudTheMonth
        '
        Me.nudTheMonth.Location = New System.Drawing.Point(291, 30)
        Me.nudTheMonth.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.nudTheMonth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudTheMonth.Name = "nudTheMonth"
        Me.nudTheMonth.Size = New System.Drawing.Size(46, 20)
        Me.nudTheMonth.TabIndex = 9
        Me.nudTheMonth.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'TheMonthLabel
        '
        Me.TheMonthLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TheMonthLabel.Location = New System.Drawing.Point(245, 30)
        Me.TheMonthLabel.Name = "TheMonthLabel"
        Me.TheMonthLabel.Size = New System.Drawing.Size(58, 20)
        Me.TheMonthLabel.TabIndex = 12
        Me.TheMonthLabel.Text = "month(s)"
        Me.TheMonthLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TheDayComboBox
        '
        Me.TheDayComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TheDayComboBox.Location = New System.Drawing.Point(158, 30)
        Me.TheDayComboBox.Name = "TheDayComboBox"
        Me.TheDayComboBox.Size = New System.Drawing.Size(85, 21)
        Me.TheDayComboBox.TabIndex = 7
        '
        'TheOrdinalComboBox
        '
        Me.TheOrdinalComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TheOrdinalComboBox.Location = New System.Drawing.Point(58, 30)
        Me.TheOrdinalComboBox.Name = "TheOrdinalComboBox"
        Me.TheOrdinalComboBox.Size = New System.Drawing.Size(52, 21)
        Me.TheOrdinalComboBox.TabIndex = 6
        '
        'nudMonth
        '
        Me.nudMonth.Location = New System.Drawing.Point(158, 5)
        Me.nudMonth.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.nudMonth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudMonth.Name = "nudMonth"
        Me.nudMonth.Size = New System.Drawing.Size(56, 20)
        Me.nudMonth.TabIndex = 3
        Me.nudMonth.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'DayOfEveryLabel
        '
        Me.DayOfEveryLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DayOfEveryLabel.Location = New System.Drawing.Point(113, 5)
        Me.DayOfEveryLabel.Name = "DayOfEveryLabel"
        Me.DayOfEveryLabel.Size = New System.Drawing.Size(46, 20)
        Me.DayOfEveryLabel.TabIndex = 5
        Me.DayOfEveryLabel.Text = "of every"
        Me.DayOfEveryLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DayMonthLabel
        '
        Me.DayMonthLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DayMonthLabel.Location = New System.Drawing.Point(217, 5)
        Me.DayMonthLabel.Name = "DayMonthLabel"
        Me.DayMonthLabel.Size = New System.Drawing.Size(58, 20)
        Me.DayMonthLabel.TabIndex = 4
        Me.DayMonthLabel.Text = "month(s)"
        Me.DayMonthLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'nudDay
        '
        Me.nudDay.Location = New System.Drawing.Point(58, 5)
        Me.nudDay.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
        Me.nudDay.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudDay.Name = "nudDay"
        Me.nudDay.Size = New System.Drawing.Size(52, 20)
        Me.nudDay.TabIndex = 2
        Me.nudDay.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'TheRadioButton
        '
        Me.TheRadioButton.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TheRadioButton.Location = New System.Drawing.Point(5, 30)
        Me.TheRadioButton.Name = "TheRadioButton"
        Me.TheRadioButton.Size = New System.Drawing.Size(46, 20)
        Me.TheRadioButton.TabIndex = 1
        Me.TheRadioButton.Text = "&The"
        '
        'DayRadioButton
        '
        Me.DayRadioButton.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DayRadioButton.Location = New System.Drawing.Point(5, 5)
        Me.DayRadioButton.Name = "DayRadioButton"
        Me.DayRadioButton.Size = New System.Drawing.Size(46, 20)
        Me.DayRadioButton.TabIndex = 0
        Me.DayRadioButton.Text = "Da&y"
        '
        'TheOfEveryLabel
        '
        Me.TheOfEveryLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TheOfEveryLabel.Location = New System.Drawing.Point(113, 30)
        Me.TheOfEveryLabel.Name = "TheOfEveryLabel"
        Me.TheOfEveryLabel.Size = New System.Drawing.Size(46, 20)
        Me.TheOfEveryLabel.TabIndex = 11
        Me.TheOfEveryLabel.Text = "of every"
        Me.TheOfEveryLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'WeeklyPanel
        '
        Me.WeeklyPanel.Controls.Add(Me.SatCheckBox)
        Me.WeeklyPanel.Controls.Add(Me.FriCheckBox)
        Me.WeeklyPanel.Controls.Add(Me.ThuCheckBox)
        Me.WeeklyPanel.Controls.Add(Me.CheckBox3)
        Me.WeeklyPanel.Controls.Add(Me.TueCheckBox)
        Me.WeeklyPanel.Controls.Add(Me.MonCheckBox)
        Me.WeeklyPanel.Controls.Add(Me.SunCheckBox)
        Me.WeeklyPanel.Controls.Add(Me.EveryWeekOnLabel)
        Me.WeeklyPanel.Controls.Add(Me.nud1)
        Me.WeeklyPanel.Controls.Add(Me.EveryLabel)
        Me.WeeklyPanel.Location = New System.Drawing.Point(384, 130)
        Me.WeeklyPanel.Name = "WeeklyPanel"
        Me.WeeklyPanel.Size = New System.Drawing.Size(342, 104)
        Me.WeeklyPanel.TabIndex = 3
        '
        'SatCheckBox
        '
        Me.SatCheckBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SatCheckBox.Location = New System.Drawing.Point(164, 56)
        Me.SatCheckBox.Name = "SatCheckBox"
        Me.SatCheckBox.Size = New System.Drawing.Size(70, 16)
        Me.SatCheckBox.TabIndex = 14
        Me.SatCheckBox.Text = "Saturday"
        '
        'FriCheckBox
        '
        Me.FriCheckBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FriCheckBox.Location = New System.Drawing.Point(90, 56)
        Me.FriCheckBox.Name = "FriCheckBox"
        Me.FriCheckBox.Size = New System.Drawing.Size(70, 16)
        Me.FriCheckBox.TabIndex = 13
        Me.FriCheckBox.Text = "Friday"
        '
        'ThuCheckBox
        '
        Me.ThuCheckBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ThuCheckBox.Location = New System.Drawing.Point(17, 56)
        Me.ThuCheckBox.Name = "ThuCheckBox"
        Me.ThuCheckBox.Size = New System.Drawing.Size(70, 16)
        Me.ThuCheckBox.TabIndex = 12
        Me.ThuCheckBox.Text = "Thursday"
        '
        'CheckBox3
        '
        Me.CheckBox3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CheckBox3.Location = New System.Drawing.Point(239, 34)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(84, 16)
        Me.CheckBox3.TabIndex = 11
        Me.CheckBox3.Text = "Wednesday"
        '
        'TueCheckBox
        '
        Me.TueCheckBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TueCheckBox.Location = New System.Drawing.Point(164, 34)
        Me.TueCheckBox.Name = "TueCheckBox"
        Me.TueCheckBox.Size = New System.Drawing.Size(70, 16)
        Me.TueCheckBox.TabIndex = 10
        Me.TueCheckBox.Text = "Tuesday"
        '
        'MonCheckBox
        '
        Me.MonCheckBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.MonCheckBox.Location = New System.Drawing.Point(90, 34)
        Me.MonCheckBox.Name = "MonCheckBox"
        Me.MonCheckBox.Size = New System.Drawing.Size(70, 16)
        Me.MonCheckBox.TabIndex = 9
        Me.MonCheckBox.Text = "Monday"
        '
        'SunCheckBox
        '
        Me.SunCheckBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SunCheckBox.Location = New System.Drawing.Point(17, 34)
        Me.SunCheckBox.Name = "SunCheckBox"
        Me.SunCheckBox.Size = New System.Drawing.Size(70, 16)
        Me.SunCheckBox.TabIndex = 8
        Me.SunCheckBox.Text = "Sunday"
        '
        'EveryWeekOnLabel
        '
        Me.EveryWeekOnLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EveryWeekOnLabel.Location = New System.Drawing.Point(97, 5)
        Me.EveryWeekOnLabel.Name = "EveryWeekOnLabel"
        Me.EveryWeekOnLabel.Size = New System.Drawing.Size(68, 20)
        Me.EveryWeekOnLabel.TabIndex = 7
        Me.EveryWeekOnLabel.Text = "week(s) on:"
        Me.EveryWeekOnLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'nud1
        '
        Me.nud1.Location = New System.Drawing.Point(42, 5)
        Me.nud1.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
        Me.nud1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nud1.Name = "nud1"
        Me.nud1.Size = New System.Drawing.Size(52, 20)
        Me.nud1.TabIndex = 6
        Me.nud1.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'EveryLabel
        '
        Me.EveryLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EveryLabel.Location = New System.Drawing.Point(5, 5)
        Me.EveryLabel.Name = "EveryLabel"
        Me.EveryLabel.Size = New System.Drawing.Size(34, 18)
        Me.EveryLabel.TabIndex = 0
        Me.EveryLabel.Text = "E&very"
        Me.EveryLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DailyPanel
        '
        Me.DailyPanel.Controls.Add(Me.DailyLabel)
        Me.DailyPanel.Controls.Add(Me.nudDaily)
        Me.DailyPanel.Controls.Add(Me.DailyEveryLabel)
        Me.DailyPanel.Location = New System.Drawing.Point(382, 246)
        Me.DailyPanel.Name = "DailyPanel"
        Me.DailyPanel.Size = New System.Drawing.Size(342, 104)
        Me.DailyPanel.TabIndex = 4
        '
        'DailyLabel
        '
        Me.DailyLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DailyLabel.Location = New System.Drawing.Point(98, 5)
        Me.DailyLabel.Name = "DailyLabel"
        Me.DailyLabel.Size = New System.Drawing.Size(68, 20)
        Me.DailyLabel.TabIndex = 10
        Me.DailyLabel.Text = "day(s)"
        Me.DailyLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'nudDaily
        '
        Me.nudDaily.Location = New System.Drawing.Point(44, 5)
        Me.nudDaily.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
        Me.nudDaily.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudDaily.Name = "nudDaily"
        Me.nudDaily.Size = New System.Drawing.Size(52, 20)
        Me.nudDaily.TabIndex = 9
        Me.nudDaily.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'DailyEveryLabel
        '
        Me.DailyEveryLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DailyEveryLabel.Location = New System.Drawing.Point(5, 5)
        Me.DailyEveryLabel.Name = "DailyEveryLabel"
        Me.DailyEveryLabel.Size = New System.Drawing.Size(34, 18)
        Me.DailyEveryLabel.TabIndex = 8
        Me.DailyEveryLabel.Text = "E&very"
        Me.DailyEveryLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FrequencyPanel
        '
        Me.FrequencyPanel.Controls.Add(Me.FrequencyMonthlyRadioButton)
        Me.FrequencyPanel.Controls.Add(Me.FrequencyWeeklyRadioButton)
        Me.FrequencyPanel.Controls.Add(Me.FrequencyDailyRadioButton)
        Me.FrequencyPanel.Location = New System.Drawing.Point(14, 62)
        Me.FrequencyPanel.Name = "FrequencyPanel"
        Me.FrequencyPanel.Size = New System.Drawing.Size(342, 104)
        Me.FrequencyPanel.TabIndex = 5
        '
        'FrequencyMonthlyRadioButton
        '
        Me.FrequencyMonthlyRadioButton.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FrequencyMonthlyRadioButton.Location = New System.Drawing.Point(5, 57)
        Me.FrequencyMonthlyRadioButton.Name = "FrequencyMonthlyRadioButton"
        Me.FrequencyMonthlyRadioButton.Size = New System.Drawing.Size(206, 18)
        Me.FrequencyMonthlyRadioButton.TabIndex = 2
        Me.FrequencyMonthlyRadioButton.Text = "&Monthly"
        '
        'FrequencyWeeklyRadioButton
        '
        Me.FrequencyWeeklyRadioButton.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FrequencyWeeklyRadioButton.Location = New System.Drawing.Point(5, 31)
        Me.FrequencyWeeklyRadioButton.Name = "FrequencyWeeklyRadioButton"
        Me.FrequencyWeeklyRadioButton.Size = New System.Drawing.Size(206, 18)
        Me.FrequencyWeeklyRadioButton.TabIndex = 1
        Me.FrequencyWeeklyRadioButton.Text = "&Weekly"
        '
        'FrequencyDailyRadioButton
        '
        Me.FrequencyDailyRadioButton.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FrequencyDailyRadioButton.Location = New System.Drawing.Point(5, 5)
        Me.FrequencyDailyRadioButton.Name = "FrequencyDailyRadioButton"
        Me.FrequencyDailyRadioButton.Size = New System.Drawing.Size(206, 18)
        Me.FrequencyDailyRadioButton.TabIndex = 0
        Me.FrequencyDailyRadioButton.Text = "&Daily"
        '
        'DailyFrequencyPanel
        '
        Me.DailyFrequencyPanel.Controls.Add(Me.Label1)
        Me.DailyFrequencyPanel.Controls.Add(Me.DomainUpDown2)
        Me.DailyFrequencyPanel.Controls.Add(Me.DomainUpDown1)
        Me.DailyFrequencyPanel.Controls.Add(Me.DailyFrequencyOnceEveryComboBox)
        Me.DailyFrequencyPanel.Controls.Add(Me.DailyFrequencyOnceBetweenLabel)
        Me.DailyFrequencyPanel.Controls.Add(Me.nudDailyFrequencyEvery)
        Me.DailyFrequencyPanel.Controls.Add(Me.DailyFrequencyOnceDomainUpDown)
        Me.DailyFrequencyPanel.Controls.Add(Me.DailyFrequencyEveryRadioButton)
        Me.DailyFrequencyPanel.Controls.Add(Me.DailyFrequencyOnceRadioButton)
        Me.DailyFrequencyPanel.Location = New System.Drawing.Point(16, 172)
        Me.DailyFrequencyPanel.Name = "DailyFrequencyPanel"
        Me.DailyFrequencyPanel.Size = New System.Drawing.Size(342, 104)
        Me.DailyFrequencyPanel.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label1.Location = New System.Drawing.Point(242, 58)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 20)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "and"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DomainUpDown2
        '
        Me.DomainUpDown2.Location = New System.Drawing.Point(156, 80)
        Me.DomainUpDown2.Name = "DomainUpDown2"
        Me.DomainUpDown2.Size = New System.Drawing.Size(84, 20)
        Me.DomainUpDown2.TabIndex = 10
        Me.DomainUpDown2.Text = "1:00:00 AM"
        '
        'DomainUpDown1
        '
        Me.DomainUpDown1.Location = New System.Drawing.Point(156, 56)
        Me.DomainUpDown1.Name = "DomainUpDown1"
        Me.DomainUpDown1.Size = New System.Drawing.Size(84, 20)
        Me.DomainUpDown1.TabIndex = 9
        Me.DomainUpDown1.Text = "1:00:00 AM"
        '
        'DailyFrequencyOnceEveryComboBox
        '
        Me.DailyFrequencyOnceEveryComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DailyFrequencyOnceEveryComboBox.Location = New System.Drawing.Point(156, 31)
        Me.DailyFrequencyOnceEveryComboBox.Name = "DailyFrequencyOnceEveryComboBox"
        Me.DailyFrequencyOnceEveryComboBox.Size = New System.Drawing.Size(62, 21)
        Me.DailyFrequencyOnceEveryComboBox.TabIndex = 8
        '
        'DailyFrequencyOnceBetweenLabel
        '
        Me.DailyFrequencyOnceBetweenLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DailyFrequencyOnceBetweenLabel.Location = New System.Drawing.Point(105, 56)
        Me.DailyFrequencyOnceBetweenLabel.Name = "DailyFrequencyOnceBetweenLabel"
        Me.DailyFrequencyOnceBetweenLabel.Size = New System.Drawing.Size(56, 20)
        Me.DailyFrequencyOnceBetweenLabel.TabIndex = 7
        Me.DailyFrequencyOnceBetweenLabel.Text = "Between"
        Me.DailyFrequencyOnceBetweenLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'nudDailyFrequencyEvery
        '
        Me.nudDailyFrequencyEvery.Location = New System.Drawing.Point(105, 31)
        Me.nudDailyFrequencyEvery.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
        Me.nudDailyFrequencyEvery.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudDailyFrequencyEvery.Name = "nudDailyFrequencyEvery"
        Me.nudDailyFrequencyEvery.Size = New System.Drawing.Size(49, 20)
        Me.nudDailyFrequencyEvery.TabIndex = 6
        Me.nudDailyFrequencyEvery.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'DailyFrequencyOnceDomainUpDown
        '
        Me.DailyFrequencyOnceDomainUpDown.Location = New System.Drawing.Point(104, 5)
        Me.DailyFrequencyOnceDomainUpDown.Name = "DailyFrequencyOnceDomainUpDown"
        Me.DailyFrequencyOnceDomainUpDown.Size = New System.Drawing.Size(84, 20)
        Me.DailyFrequencyOnceDomainUpDown.TabIndex = 2
        Me.DailyFrequencyOnceDomainUpDown.Text = "1:00:00 AM"
        '
        'DailyFrequencyEveryRadioButton
        '
        Me.DailyFrequencyEveryRadioButton.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DailyFrequencyEveryRadioButton.Location = New System.Drawing.Point(5, 31)
        Me.DailyFrequencyEveryRadioButton.Name = "DailyFrequencyEveryRadioButton"
        Me.DailyFrequencyEveryRadioButton.Size = New System.Drawing.Size(105, 18)
        Me.DailyFrequencyEveryRadioButton.TabIndex = 1
        Me.DailyFrequencyEveryRadioButton.Text = "Occu&rs every:"
        '
        'DailyFrequencyOnceRadioButton
        '
        Me.DailyFrequencyOnceRadioButton.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DailyFrequencyOnceRadioButton.Location = New System.Drawing.Point(5, 5)
        Me.DailyFrequencyOnceRadioButton.Name = "DailyFrequencyOnceRadioButton"
        Me.DailyFrequencyOnceRadioButton.Size = New System.Drawing.Size(105, 18)
        Me.DailyFrequencyOnceRadioButton.TabIndex = 0
        Me.DailyFrequencyOnceRadioButton.Text = "Occ&urs once at:"
        '
        'DurationPanel
        '
        Me.DurationPanel.Controls.Add(Me.EndDateTimePicker)
        Me.DurationPanel.Controls.Add(Me.DurationNoEndDateRadioButton)
        Me.DurationPanel.Controls.Add(Me.DurationEndDateRadioButton)
        Me.DurationPanel.Controls.Add(Me.StartDateTimePicker1)
        Me.DurationPanel.Controls.Add(Me.DurationLabel)
        Me.DurationPanel.Location = New System.Drawing.Point(18, 282)
        Me.DurationPanel.Name = "DurationPanel"
        Me.DurationPanel.Size = New System.Drawing.Size(342, 104)
        Me.DurationPanel.TabIndex = 7
        '
        'EndDateTimePicker
        '
        Me.EndDateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.EndDateTimePicker.Location = New System.Drawing.Point(236, 6)
        Me.EndDateTimePicker.Name = "EndDateTimePicker"
        Me.EndDateTimePicker.Size = New System.Drawing.Size(94, 20)
        Me.EndDateTimePicker.TabIndex = 5
        '
        'DurationNoEndDateRadioButton
        '
        Me.DurationNoEndDateRadioButton.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DurationNoEndDateRadioButton.Location = New System.Drawing.Point(168, 32)
        Me.DurationNoEndDateRadioButton.Name = "DurationNoEndDateRadioButton"
        Me.DurationNoEndDateRadioButton.Size = New System.Drawing.Size(105, 20)
        Me.DurationNoEndDateRadioButton.TabIndex = 4
        Me.DurationNoEndDateRadioButton.Text = "No end d&ate"
        '
        'DurationEndDateRadioButton
        '
        Me.DurationEndDateRadioButton.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DurationEndDateRadioButton.Location = New System.Drawing.Point(168, 6)
        Me.DurationEndDateRadioButton.Name = "DurationEndDateRadioButton"
        Me.DurationEndDateRadioButton.Size = New System.Drawing.Size(78, 20)
        Me.DurationEndDateRadioButton.TabIndex = 3
        Me.DurationEndDateRadioButton.Text = "&End date:"
        '
        'StartDateTimePicker1
        '
        Me.StartDateTimePicker1.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.StartDateTimePicker1.Location = New System.Drawing.Point(70, 5)
        Me.StartDateTimePicker1.Name = "StartDateTimePicker1"
        Me.StartDateTimePicker1.Size = New System.Drawing.Size(94, 20)
        Me.StartDateTimePicker1.TabIndex = 2
        '
        'DurationLabel
        '
        Me.DurationLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DurationLabel.Location = New System.Drawing.Point(5, 5)
        Me.DurationLabel.Name = "DurationLabel"
        Me.DurationLabel.Size = New System.Drawing.Size(65, 20)
        Me.DurationLabel.TabIndex = 1
        Me.DurationLabel.Text = "&Start date:"
        Me.DurationLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ScheduleForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.AutoSize = True
        Me.ButtonStyle = Eltelix.CoreUI.Dialogs.BBDialog.BBDialogButtons.BackNextCancel
        Me.ClientSize = New System.Drawing.Size(756, 471)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MinimumSize = New System.Drawing.Size(242, 242)
        Me.Name = "ScheduleForm"
        Me.Text = "Schedule Information"
        Me.TopPanelHeight = 45
        Me.ParentPanel.ResumeLayout(False)
        Me.IntroductionPanel.ResumeLayout(False)
        Me.FinishPanel.ResumeLayout(False)
        Me.MonthlyPanel.ResumeLayout(False)
        Me.WeeklyPanel.ResumeLayout(False)
        Me.DailyPanel.ResumeLayout(False)
        Me.FrequencyPanel.ResumeLayout(False)
        Me.DailyFrequencyPanel.ResumeLayout(False)
        Me.DurationPanel.ResumeLayout(False)

    End Sub
End Class
End Namespace
