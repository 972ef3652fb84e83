' Presents a schedule editor group box whose combo boxes, check boxes and time picker are
' converted to and from SQL-DMO style job schedule numbers. Callers set and read the public
' Frequency* and ActiveStartTimeOfDay properties. Setters store the value in a backing field and
' push it into the controls. Getters recompute the field from the current state of the controls.
' On Load the lists are filled and the stored fields are applied again, so values set before the
' control is shown are kept. Each control change raises ScheduleChanged, which carries the
' plain-English summary built by ToString.
Imports SQLDMO
Imports System.Globalization

Namespace Controls

	Public Class Schedule
		Inherits BBGroupBox

#Region " Windows Form Designer generated code "

		''' <summary>
		''' Child tab indices are numbered from the group box's own TabIndex as it stands right
		''' after InitializeComponent, so the controls tab in this order. Changing TabIndex later
		''' does not renumber them.
		''' </summary>
		Public Sub New()
			MyBase.New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()

			'Add any initialization after the InitializeComponent() call
			Me.lblFrequency.TabIndex = Me.TabIndex + 1
			Me.cboFrequency.TabIndex = Me.TabIndex + 2
			Me.lblAt.TabIndex = Me.TabIndex + 3
			Me.dtAt.TabIndex = Me.TabIndex + 4
			Me.lblInterval.TabIndex = Me.TabIndex + 5
			Me.cboDailyInterval.TabIndex = Me.TabIndex + 6
			Me.cboWeeklyInterval.TabIndex = Me.TabIndex + 7
			Me.lblWeeklyOn.TabIndex = Me.TabIndex + 8
			Me.chkSun.TabIndex = Me.TabIndex + 9
			Me.chkMon.TabIndex = Me.TabIndex + 10
			Me.chkTue.TabIndex = Me.TabIndex + 11
			Me.chkWed.TabIndex = Me.TabIndex + 12
			Me.chkThu.TabIndex = Me.TabIndex + 13
			Me.chkFri.TabIndex = Me.TabIndex + 14
			Me.chkSat.TabIndex = Me.TabIndex + 15
			Me.cboMonthlyFInterval.TabIndex = Me.TabIndex + 16
			Me.lblMonthlyFEvery.TabIndex = Me.TabIndex + 17
			Me.cboMonthlyFIntervalMonth.TabIndex = Me.TabIndex + 18
			Me.cboMonthlyRIntervalWeek.TabIndex = Me.TabIndex + 19
			Me.cboMonthlyRIntervalDay.TabIndex = Me.TabIndex + 20
			Me.cboMonthlyRIntervalMonth.TabIndex = Me.TabIndex + 21

		End Sub

#End Region

#Region " Enum Declarations "
		''' <summary>
		''' Held in m_FrequencyType. Each member maps to one cboFrequency position, from Once at 0
		''' through MonthlyRelativeDay at 4. Unknown matches no position, so setting it leaves the
		''' combo unchanged.
		''' </summary>
		Public Enum Frequency
			[Once] = &H1
			[Daily] = &H4
			[Weekly] = &H8
			[MonthlySpecificDay] = &H10
			[MonthlyRelativeDay] = &H20
			[Unknown] = 0
		End Enum

		''' <summary>
		''' Relative week position, used only for MonthlyRelativeDay. First to Last map to
		''' cboMonthlyRIntervalWeek positions 0 to 4, and the getter never returns Unknown.
		''' </summary>
		Public Enum RelativeFrequency
			[First] = &H1
			[Second] = &H2
			[Third] = &H4
			[Fourth] = &H8
			[Last] = &H10
			[Unknown] = 0
		End Enum

		''' <summary>
		''' The Weekly_ members are bit flags combined with Or into one interval, e.g. Monday,
		''' Wednesday and Friday give 2 + 8 + 32 = 42. The Monthly_ members are plain ordinals 1 to
		''' 10, each equal to its cboMonthlyRIntervalDay position + 1. Names in the two groups share
		''' values, so the meaning depends on the frequency type.
		''' </summary>
		Public Enum SQLDMO_FREQUENCY_INTERVAL
			Weekly_Sunday = 1
			Weekly_Monday = 2
			Weekly_Tuesday = 4
			Weekly_Wednesday = 8
			Weekly_Thursday = 16
			Weekly_Friday = 32
			Weekly_Saturday = 64

			Monthly_Sunday = 1
			Monthly_Monday = 2
			Monthly_Tuesday = 3
			Monthly_Wednesday = 4
			Monthly_Thursday = 5
			Monthly_Friday = 6
			Monthly_Saturday = 7

			Monthly_SpecificDay = 8
			Monthly_EveryWeekday = 9
			Monthly_EveryWeekendDay = 10

		End Enum
#End Region

#Region " Member Variables "
		''' <summary>
		''' ActiveEndDate, ActiveEndTimeOfDay and ActiveStartDate are kept only in these fields; no
		''' control shows them.
		''' </summary>
		Private m_ActiveEndDate As Int32 = 0
		Private m_ActiveEndTimeOfDay As Int32 = 0
		Private m_ActiveStartDate As Int32 = 0
		Private m_ActiveStartTimeOfDay As Int32 = 0
		''' <summary>
		''' Defaults that Load applies again through setDefaults: a new control opens as Weekly,
		''' every week, with interval 1, which the weekly setter turns into Sunday checked.
		''' </summary>
		Private m_FrequencyInterval As Int32 = 1
		Private m_FrequencyRecurrenceFactor As Int32 = 1
		Private m_FrequencyRelativeInterval As RelativeFrequency = RelativeFrequency.First
		Private m_FrequencySubDay As SQLDMO_FREQSUB_TYPE = SQLDMO_FREQSUB_TYPE.SQLDMOFreqSub_Once
		Private m_FrequencySubDayInterval As Int32 = 1
		Private m_FrequencyType As Frequency = Frequency.Weekly
#End Region

#Region " Events "
		''' <summary>
		''' Raised by handelScheduleChange after any edit, including the selections made in code
		''' while Load fills the controls.
		''' </summary>
		Public Event ScheduleChanged(ByVal sender As Object, ByVal e As ScheduleEventArgs)
#End Region

#Region " Member Functions "

		''' <summary>
		''' Reads cboFrequency.SelectedIndex directly rather than m_FrequencyType, so the text is
		''' right whichever SelectedIndexChanged handler runs first. For example, weekly with the
		''' second cboWeeklyInterval entry and Monday and Friday checked gives "Occurs every 2 weeks
		''' on Monday and Friday at " plus the short time in the current culture.
		''' </summary>
		Public Overrides Function ToString() As String
			Dim sbOutput As New System.Text.StringBuilder("Occurs ")

			Dim totalDays As Int32

			Select Case cboFrequency.SelectedIndex

				Case 0
					'Once
					sbOutput.Append("once")

				Case 1
					'Daily
					sbOutput.Append("every ").Append(cboDailyInterval.SelectedItem)

				Case 2
					'Weekly
					sbOutput.Append("every ").Append(cboWeeklyInterval.SelectedItem)
					' With no days ticked, the weekly text stops after the interval, e.g. "Occurs
					' every week at ...".
					totalDays = Me.dayCount
					If totalDays > 0 Then
						sbOutput.Append(" on ").Append(Me.buildDayString())
					End If

				Case 3
					'Monthly Specific Day
					sbOutput.Append("on the ").Append(cboMonthlyFInterval.SelectedItem).Append(" of every ").Append(cboMonthlyFIntervalMonth.SelectedItem)

				' Relative monthly: positions 1, 2 and 2 in the week, day and month combos read
				' "on the second Tuesday of every 3rd month".
				Case 4
					sbOutput.Append("on the ").Append(cboMonthlyRIntervalWeek.SelectedItem & " ").Append(cboMonthlyRIntervalDay.SelectedItem & " ")
					sbOutput.Append("of every ").Append(cboMonthlyRIntervalMonth.SelectedItem)

			End Select

			' The time part is appended for every frequency, including Once.
			sbOutput.Append(" at ").Append(Me.dtAt.Value.ToShortTimeString())

			Return sbOutput.ToString

		End Function

		Private Property ActiveEndDate() As Int32
			Get
				Return Me.m_ActiveEndDate
			End Get
			Set(ByVal Value As Int32)
				Me.m_ActiveEndDate = Value
			End Set
		End Property

		Private Property ActiveEndTimeOfDay() As Int32
			Get
				Return Me.m_ActiveEndTimeOfDay
			End Get
			Set(ByVal Value As Int32)
				Me.m_ActiveEndTimeOfDay = Value
			End Set
		End Property

		Private Property ActiveStartDate() As Int32
			Get
				Return Me.m_ActiveStartDate
			End Get
			Set(ByVal Value As Int32)
				Me.m_ActiveStartDate = Value
			End Set
		End Property

		''' <summary>
		''' Backed by dtAt rather than m_ActiveStartTimeOfDay, and stored as the integer HHMMSS
		''' through TimeToInt and IntToTime.
		''' </summary>
		Public Property ActiveStartTimeOfDay() As Int32
			Get
				Return Me.TimeToInt(Me.dtAt.Value)
			End Get
			Set(ByVal Value As Int32)
				Me.dtAt.Value = Me.IntToTime(Value)
			End Set
		End Property

		''' <summary>
		''' The meaning depends on m_FrequencyType, which cboFrequency_SelectedIndexChanged keeps in
		''' step with the combo. Set FrequencyType before this property, or the value is applied to
		''' the controls of the wrong type.
		''' </summary>
		Public Property FrequencyInterval() As Int32
			Get
				Dim i As Int32

				' For Once, and for an unselected day combo in the relative case, the last stored
				' value is returned unchanged.
				Select Case Me.m_FrequencyType
					Case Frequency.Once
						' no interval
					Case Frequency.Daily
						' cboDailyInterval positions 0 to 29 give intervals of 1 to 30 days.
						Me.m_FrequencyInterval = Me.cboDailyInterval.SelectedIndex + 1
					Case Frequency.Weekly
						' i starts at 0, so no ticked boxes yields 0; Sunday and Saturday together
						' give 1 + 64 = 65.
						If Me.chkSun.Checked Then i = i Or SQLDMO_FREQUENCY_INTERVAL.Weekly_Sunday
						If Me.chkMon.Checked Then i = i Or SQLDMO_FREQUENCY_INTERVAL.Weekly_Monday
						If Me.chkTue.Checked Then i = i Or SQLDMO_FREQUENCY_INTERVAL.Weekly_Tuesday
						If Me.chkWed.Checked Then i = i Or SQLDMO_FREQUENCY_INTERVAL.Weekly_Wednesday
						If Me.chkThu.Checked Then i = i Or SQLDMO_FREQUENCY_INTERVAL.Weekly_Thursday
						If Me.chkFri.Checked Then i = i Or SQLDMO_FREQUENCY_INTERVAL.Weekly_Friday
						If Me.chkSat.Checked Then i = i Or SQLDMO_FREQUENCY_INTERVAL.Weekly_Saturday

						Me.m_FrequencyInterval = i
					Case Frequency.MonthlySpecificDay
						' Positions 0 to 30 of cboMonthlyFInterval stand for days 1 to 31 of the
						' month.
						Me.m_FrequencyInterval = Me.cboMonthlyFInterval.SelectedIndex + 1
					Case Frequency.MonthlyRelativeDay

						'---- This is for the monthly recurring relative day
						' 1 = sunday
						' 2 = monday
						' 3 = tuesday
						' 4 = wendsday
						' 5 = thursday
						' 6 = friday
						' 7 = saturday
						' 8 = day
						' 9 = weekday
						' 10 = wekend day

						Select Case Me.cboMonthlyRIntervalDay.SelectedIndex
							Case 0
								Me.m_FrequencyInterval = 1
							Case 1
								Me.m_FrequencyInterval = 2
							Case 2
								Me.m_FrequencyInterval = 3
							Case 3
								Me.m_FrequencyInterval = 4
							Case 4
								Me.m_FrequencyInterval = 5
							Case 5
								Me.m_FrequencyInterval = 6
							Case 6
								Me.m_FrequencyInterval = 7
							Case 7
								Me.m_FrequencyInterval = 8
							Case 8
								Me.m_FrequencyInterval = 9
							Case 9
								Me.m_FrequencyInterval = 10
						End Select
				End Select

				Return Me.m_FrequencyInterval

			End Get
			Set(ByVal Value As Int32)
				' Stores the value first, then mirrors it into the controls of the current type.
				' The outer Catch swallows failures, such as selecting in an empty combo before
				' Load fills it. Load later applies the stored value again.
				Me.m_FrequencyInterval = Value
				Try
					Select Case Me.m_FrequencyType
						Case Frequency.Once
							' no interval
						Case Frequency.Daily
							Try
								' An out-of-range day count, e.g. 31 or 0, falls back to every
								' day. While the list is still empty the fallback also throws, and
								' the outer Catch absorbs that.
								Me.cboDailyInterval.SelectedIndex = Value - 1
							Catch
								Me.cboDailyInterval.SelectedIndex = 0
							End Try
						Case Frequency.Weekly
							' Each box is set from its own bit, e.g. 42 ticks Monday, Wednesday
							' and Friday and clears the rest. Each box whose state changes raises
							' CheckStateChanged and so ScheduleChanged.
							Me.chkSun.Checked = CBool(Me.m_FrequencyInterval And SQLDMO_FREQUENCY_INTERVAL.Weekly_Sunday)
							Me.chkMon.Checked = CBool(Me.m_FrequencyInterval And SQLDMO_FREQUENCY_INTERVAL.Weekly_Monday)
							Me.chkTue.Checked = CBool(Me.m_FrequencyInterval And SQLDMO_FREQUENCY_INTERVAL.Weekly_Tuesday)
							Me.chkWed.Checked = CBool(Me.m_FrequencyInterval And SQLDMO_FREQUENCY_INTERVAL.Weekly_Wednesday)
							Me.chkThu.Checked = CBool(Me.m_FrequencyInterval And SQLDMO_FREQUENCY_INTERVAL.Weekly_Thursday)
							Me.chkFri.Checked = CBool(Me.m_FrequencyInterval And SQLDMO_FREQUENCY_INTERVAL.Weekly_Friday)
							Me.chkSat.Checked = CBool(Me.m_FrequencyInterval And SQLDMO_FREQUENCY_INTERVAL.Weekly_Saturday)
						Case Frequency.MonthlySpecificDay
							Try
								Me.cboMonthlyFInterval.SelectedIndex = Value - 1
							Catch
								Me.cboMonthlyFInterval.SelectedIndex = 0
							End Try
						Case Frequency.MonthlyRelativeDay
							' Values outside 1 to 10 leave the day combo on its current entry.
							Select Case Value
								Case 1
									Me.cboMonthlyRIntervalDay.SelectedIndex = 0
								Case 2
									Me.cboMonthlyRIntervalDay.SelectedIndex = 1
								Case 3
									Me.cboMonthlyRIntervalDay.SelectedIndex = 2
								Case 4
									Me.cboMonthlyRIntervalDay.SelectedIndex = 3
								Case 5
									Me.cboMonthlyRIntervalDay.SelectedIndex = 4
								Case 6
									Me.cboMonthlyRIntervalDay.SelectedIndex = 5
								Case 7
									Me.cboMonthlyRIntervalDay.SelectedIndex = 6
								Case 8
									Me.cboMonthlyRIntervalDay.SelectedIndex = 7
								Case 9
									Me.cboMonthlyRIntervalDay.SelectedIndex = 8
								Case 10
									Me.cboMonthlyRIntervalDay.SelectedIndex = 9
							End Select

					End Select
				Catch
				End Try
			End Set
		End Property

		''' <summary>
		''' Follows the same pattern as FrequencyInterval: the getter refreshes the field from the
		''' combo of the current type, while Once and Daily return the stored value. A combo with no
		''' selection gives 0, which is reported as 1.
		''' </summary>
		Public Property FrequencyRecurrenceFactor() As Int32
			Get
				Select Case Me.m_FrequencyType
					Case Frequency.Weekly
						Me.m_FrequencyRecurrenceFactor = Me.cboWeeklyInterval.SelectedIndex + 1
					Case Frequency.MonthlySpecificDay
						Me.m_FrequencyRecurrenceFactor = Me.cboMonthlyFIntervalMonth.SelectedIndex + 1
					Case Frequency.MonthlyRelativeDay
						Me.m_FrequencyRecurrenceFactor = Me.cboMonthlyRIntervalMonth.SelectedIndex + 1
				End Select

				If Me.m_FrequencyRecurrenceFactor > 0 Then
					Return Me.m_FrequencyRecurrenceFactor
				Else
					Return 1
				End If
			End Get
			Set(ByVal Value As Int32)
				Me.m_FrequencyRecurrenceFactor = Value
				Try
					Select Case Me.m_FrequencyType
						Case Frequency.Weekly
							' cboWeeklyInterval has only three entries, so a value above 3 throws
							' and is swallowed. The combo keeps its entry, and the getter then
							' reports that entry rather than the stored value.
							Me.cboWeeklyInterval.SelectedIndex = Value - 1
						Case Frequency.MonthlySpecificDay
							Me.cboMonthlyFIntervalMonth.SelectedIndex = Value - 1
						Case Frequency.MonthlyRelativeDay
							Me.cboMonthlyRIntervalMonth.SelectedIndex = Value - 1
					End Select
				Catch
				End Try
			End Set
		End Property

		''' <summary>
		''' Outside MonthlyRelativeDay, reading resets the field to Unknown and the getter reports
		''' First, so callers always receive a nonzero position.
		''' </summary>
		Public Property FrequencyRelativeInterval() As RelativeFrequency
			Get
				If Me.m_FrequencyType = Frequency.MonthlyRelativeDay Then
					Select Case Me.cboMonthlyRIntervalWeek.SelectedIndex
						Case 0
							Me.m_FrequencyRelativeInterval = RelativeFrequency.First
						Case 1
							Me.m_FrequencyRelativeInterval = RelativeFrequency.Second
						Case 2
							Me.m_FrequencyRelativeInterval = RelativeFrequency.Third
						Case 3
							Me.m_FrequencyRelativeInterval = RelativeFrequency.Fourth
						Case 4
							Me.m_FrequencyRelativeInterval = RelativeFrequency.Last
					End Select
				Else
					Me.m_FrequencyRelativeInterval = RelativeFrequency.Unknown
				End If

				If Me.m_FrequencyRelativeInterval > 0 Then
					Return Me.m_FrequencyRelativeInterval
				Else
					Return RelativeFrequency.First
				End If
			End Get
			Set(ByVal Value As RelativeFrequency)
				' Acts only while the type is MonthlyRelativeDay. Unknown or combined flag values
				' match no case and leave the week combo unchanged.
				Me.m_FrequencyRelativeInterval = Value
				Try
					Select Case Me.m_FrequencyType
						Case Frequency.MonthlyRelativeDay
							Select Case Me.m_FrequencyRelativeInterval
								Case RelativeFrequency.First
									Me.cboMonthlyRIntervalWeek.SelectedIndex = 0
								Case RelativeFrequency.Second
									Me.cboMonthlyRIntervalWeek.SelectedIndex = 1
								Case RelativeFrequency.Third
									Me.cboMonthlyRIntervalWeek.SelectedIndex = 2
								Case RelativeFrequency.Fourth
									Me.cboMonthlyRIntervalWeek.SelectedIndex = 3
								Case RelativeFrequency.Last
									Me.cboMonthlyRIntervalWeek.SelectedIndex = 4
							End Select
					End Select
				Catch
				End Try
			End Set
		End Property

		''' <summary>
		''' FrequencySubDay and FrequencySubDayInterval are only stored; no control reflects them.
		''' </summary>
		Private Property FrequencySubDay() As SQLDMO_FREQSUB_TYPE
			Get
				Return Me.m_FrequencySubDay
			End Get
			Set(ByVal Value As SQLDMO_FREQSUB_TYPE)
				Me.m_FrequencySubDay = Value
			End Set
		End Property

		Private Property FrequencySubDayInterval() As Int32
			Get
				Return Me.m_FrequencySubDayInterval
			End Get
			Set(ByVal Value As Int32)
				Me.m_FrequencySubDayInterval = Value
			End Set
		End Property

		''' <summary>
		''' The getter follows cboFrequency and falls back to the stored type when nothing is
		''' selected. The setter checks Items.Count because the combo is empty before Load, so the
		''' stored type must wait for setDefaults.
		''' </summary>
		Public Property FrequencyType() As Frequency
			Get

				Select Case Me.cboFrequency.SelectedIndex
					Case 0
						Me.m_FrequencyType = Frequency.Once
					Case 1
						Me.m_FrequencyType = Frequency.Daily
					Case 2
						Me.m_FrequencyType = Frequency.Weekly
					Case 3
						Me.m_FrequencyType = Frequency.MonthlySpecificDay
					Case 4
						Me.m_FrequencyType = Frequency.MonthlyRelativeDay
				End Select

				Return Me.m_FrequencyType

			End Get
			Set(ByVal Value As Frequency)

				Me.m_FrequencyType = Value

				Try
					If Me.cboFrequency.Items.Count > 0 Then
						' Selecting an entry raises cboFrequency_SelectedIndexChanged, which
						' writes the same value back to m_FrequencyType and switches the visible
						' panel.
						Select Case Me.m_FrequencyType
							Case Frequency.Once
								Me.cboFrequency.SelectedIndex = 0
							Case Frequency.Daily
								Me.cboFrequency.SelectedIndex = 1
							Case Frequency.Weekly
								Me.cboFrequency.SelectedIndex = 2
							Case Frequency.MonthlySpecificDay
								Me.cboFrequency.SelectedIndex = 3
							Case Frequency.MonthlyRelativeDay
								Me.cboFrequency.SelectedIndex = 4
						End Select
					End If
				Catch
				End Try
			End Set
		End Property

		''' <summary>
		''' Fills every list and selects position 0 in each. Each selection raises ScheduleChanged,
		''' and the cboFrequency selection resets m_FrequencyType to Once, which is why
		''' Schedule_Load saves the type beforehand.
		''' </summary>
		Private Sub setupControls()
			Dim items As Windows.Forms.ComboBox.ObjectCollection
			Dim i As Int32

			With Me.cboDailyInterval
				items = .Items
				items.Clear()
				items.Add("day")
				' Positions 0 to 29 hold "day" and then "2 days" to "30 days", matching
				' FrequencyInterval = position + 1.
				For i = 2 To 30
					items.Add(i.ToString & " days")
				Next i
				.SelectedIndex = 0
			End With

			With Me.cboWeeklyInterval
				items = .Items
				items.Clear()
				items.Add("week")
				items.Add("2 weeks")
				items.Add("3 weeks")
				.SelectedIndex = 0
			End With

			With Me.cboMonthlyFInterval
				items = .Items
				items.Clear()

				' The suffix is chosen per number: 1 reads "first day", 21 and 31 take "st", 2 and
				' 22 take "nd", 3 and 23 take "rd", and the rest, including 11 to 13, take "th".
				For i = 1 To 31
					Select Case i
						Case 1
							items.Add("first day")
						Case 21, 31
							items.Add(i.ToString & "st")
						Case 2, 22
							items.Add(i.ToString & "nd")
						Case 3, 23
							items.Add(i.ToString & "rd")
						Case Else
							items.Add(i.ToString & "th")
					End Select
				Next i
				.SelectedIndex = 0
			End With

			' This order must match the Monthly_ ordinals: Sunday at position 0 is interval 1, and
			' Weekend Day at position 9 is interval 10.
			With Me.cboMonthlyRIntervalDay
				items = .Items
				items.Clear()
				items.Add("Sunday")
				items.Add("Monday")
				items.Add("Tuesday")
				items.Add("Wednesday")
				items.Add("Thursday")
				items.Add("Friday")
				items.Add("Saturday")
				items.Add("Day")
				items.Add("Weekday")
				items.Add("Weekend Day")
				.SelectedIndex = 0
			End With

			With Me.cboMonthlyRIntervalWeek
				items = .Items
				items.Clear()
				items.Add("first")
				items.Add("second")
				items.Add("third")
				items.Add("fourth")
				items.Add("last")
				.SelectedIndex = 0
			End With

			With Me.cboMonthlyRIntervalMonth
				items = .Items
				items.Clear()
				For i = 1 To 12
					Select Case i
						Case 1
							items.Add("month")
						Case 2
							items.Add(i.ToString & "nd month")
						Case 3
							items.Add(i.ToString & "rd month")
						Case Else
							items.Add(i.ToString & "th month")
					End Select
				Next i
				.SelectedIndex = 0
			End With

			With Me.cboMonthlyFIntervalMonth
				items = .Items
				items.Clear()
				For i = 1 To 12
					Select Case i
						Case 1
							items.Add("month")
						Case 2
							items.Add(i.ToString & "nd month")
						Case 3
							items.Add(i.ToString & "rd month")
						Case Else
							items.Add(i.ToString & "th month")
					End Select
				Next i
				.SelectedIndex = 0
			End With

			With Me.cboFrequency
				items = .Items
				items.Clear()
				items.Add("Once")
				items.Add("Daily")
				items.Add("Weekly")
				items.Add("Monthly (specific day)")
				items.Add("Monthly (relative day)")
				.SelectedIndex = 0
			End With

			' Today at 00:00:01, which TimeToInt stores as 1.
			Me.dtAt.Value = Date.Today.AddSeconds(1)

			' The pattern is the current culture's short time, the same form that ToString prints.
			Me.dtAt.CustomFormat = DateTimeFormatInfo.CurrentInfo.ShortTimePattern
		End Sub

		''' <summary>
		''' Pushes each stored field back through its setter so the controls show it. FrequencyType
		''' goes first because the other setters choose their controls from m_FrequencyType.
		''' </summary>
		Private Sub setDefaults()
			Me.FrequencyType = Me.m_FrequencyType
			Me.FrequencyInterval = Me.m_FrequencyInterval
			Me.FrequencyRecurrenceFactor = Me.m_FrequencyRecurrenceFactor
			Me.FrequencyRelativeInterval = Me.m_FrequencyRelativeInterval
			Me.FrequencySubDay = Me.m_FrequencySubDay
			Me.FrequencySubDayInterval = Me.m_FrequencySubDayInterval
		End Sub

		''' <summary>
		''' keepType protects the stored type from setupControls, whose cboFrequency selection
		''' overwrites m_FrequencyType with Once. Without it, every control would open as Once.
		''' </summary>
		Private Sub Schedule_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
			Dim keepType As Frequency = Me.m_FrequencyType
			Me.setupControls()
			Me.m_FrequencyType = keepType
			Me.setDefaults()
		End Sub

		Private Sub cboFrequency_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFrequency.SelectedIndexChanged
			' Shows the label text and the single panel for the chosen type; Once hides the label
			' and all four panels.
			If sender Is Me.cboFrequency Then

				Select Case Me.cboFrequency.SelectedIndex
					Case 0 'once
						Me.lblInterval.Visible = False
					Case 1, 2 'daily, weekly
						With Me.lblInterval
							.Text = "every"
							.Visible = True
						End With

					Case 3, 4 'monthly
						With Me.lblInterval
							.Text = "on the"
							.Visible = True
						End With
				End Select

				Select Case Me.cboFrequency.SelectedIndex
					Case 0
						Me.m_FrequencyType = Frequency.Once
					Case 1
						Me.m_FrequencyType = Frequency.Daily
					Case 2
						Me.m_FrequencyType = Frequency.Weekly
					Case 3
						Me.m_FrequencyType = Frequency.MonthlySpecificDay
					Case 4
						Me.m_FrequencyType = Frequency.MonthlyRelativeDay
				End Select

				Me.pnlDaily.Visible = (Me.cboFrequency.SelectedIndex = 1)
				Me.pnlWeekDays.Visible = (Me.cboFrequency.SelectedIndex = 2)
				Me.pnlMonthlyF.Visible = (Me.cboFrequency.SelectedIndex = 3)
				Me.pnlMonthlyR.Visible = (Me.cboFrequency.SelectedIndex = 4)

			End If
		End Sub

		''' <summary>
		''' A single handler serves every editing control, so each change, whether made in code or
		''' by the user, raises ScheduleChanged with the current summary text.
		''' </summary>
		Private Sub handelScheduleChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFrequency.SelectedIndexChanged, cboWeeklyInterval.SelectedIndexChanged, cboMonthlyFIntervalMonth.SelectedIndexChanged, cboMonthlyRIntervalWeek.SelectedIndexChanged, cboMonthlyRIntervalDay.SelectedIndexChanged, cboMonthlyRIntervalMonth.SelectedIndexChanged, cboMonthlyFInterval.SelectedIndexChanged, dtAt.TextChanged, chkSun.CheckStateChanged, chkMon.CheckStateChanged, chkTue.CheckStateChanged, chkWed.CheckStateChanged, chkThu.CheckStateChanged, chkFri.CheckStateChanged, chkSat.CheckStateChanged, cboDailyInterval.SelectedIndexChanged

			RaiseEvent ScheduleChanged(Me, New ScheduleEventArgs(Me.ToString))

		End Sub

		''' <summary>
		''' Packs the time as HHMMSS digits into an integer, e.g. 14:05:09 becomes "140509" and then
		''' 140509. The date part is dropped.
		''' </summary>
		Private Function TimeToInt(ByVal FromTime As Date) As Int32
			Dim s As New System.Text.StringBuilder

			s.Append(FromTime.Hour.ToString("00"))
			s.Append(FromTime.Minute.ToString("00"))
			s.Append(FromTime.Second.ToString("00"))

			Return CInt(s.ToString)

		End Function

		Private Function IntToTime(ByVal FromInt As Int32) As Date

			Dim s As New System.Text.StringBuilder
			Dim f As String

			f = FromInt.ToString
			' Left-pads to six digits: 90000 gives "00000090000", and the six characters from
			' position 6 are "090000".
			f = Mid("000000" & f, Len(f) + 1, 6)

			' Builds today's date plus "HH:MM:SS" as text and lets CDate parse it in the current
			' culture, e.g. 90000 gives 09:00:00 today. Digit pairs beyond a valid time, such as
			' 250000, make CDate throw.
			s.Append(Now.Date & " ")
			s.Append(Mid(f, 1, 2) & ":")
			s.Append(Mid(f, 3, 2) & ":")
			s.Append(Mid(f, 5, 2))

			Return CDate(s.ToString)
		End Function

		''' <summary>
		''' Counts the ticked day boxes, using the function name as the accumulator, which starts at
		''' 0.
		''' </summary>
		Private Function dayCount() As Int32
			If Me.chkSun.Checked Then dayCount += 1
			If Me.chkMon.Checked Then dayCount += 1
			If Me.chkTue.Checked Then dayCount += 1
			If Me.chkWed.Checked Then dayCount += 1
			If Me.chkThu.Checked Then dayCount += 1
			If Me.chkFri.Checked Then dayCount += 1
			If Me.chkSat.Checked Then dayCount += 1
		End Function

		''' <summary>
		''' Joins the ticked days in Sunday-to-Saturday order. totalDayCount is passed ByRef and
		''' counted down by appendDay to pick each separator.
		''' </summary>
		Private Function buildDayString() As String
			Dim totalDayCount As Int32
			Dim sb As New System.Text.StringBuilder

			totalDayCount = Me.dayCount

			If totalDayCount > 0 Then
				If Me.chkSun.Checked Then
					sb.Append(Me.appendDay("Sunday", totalDayCount))
				End If
				If Me.chkMon.Checked Then
					sb.Append(Me.appendDay("Monday", totalDayCount))
				End If
				If Me.chkTue.Checked Then
					sb.Append(Me.appendDay("Tuesday", totalDayCount))
				End If
				If Me.chkWed.Checked Then
					sb.Append(Me.appendDay("Wednesday", totalDayCount))
				End If
				If Me.chkThu.Checked Then
					sb.Append(Me.appendDay("Thursday", totalDayCount))
				End If
				If Me.chkFri.Checked Then
					sb.Append(Me.appendDay("Friday", totalDayCount))
				End If
				If Me.chkSat.Checked Then
					sb.Append(Me.appendDay("Saturday", totalDayCount))
				End If
			End If

			Return sb.ToString

		End Function

		''' <summary>
		''' Count is ByRef, so the caller's Int32 is converted to String on entry and the
		''' decremented value is written back. With three days the count goes from 3 to 2 (", "),
		''' from 2 to 1 (" and ") and from 1 to 0 (nothing), giving "Monday, Wednesday and Friday".
		''' </summary>
		Private Function appendDay(ByVal Day As String, ByRef Count As String) As String
			Appendday = Day
			Count = CType(Count, Double) - 1
			If CType(Count, Double) = 1 Then
				Appendday = Appendday & " and "
			ElseIf CType(Count, Double) > 0 Then
				Appendday = Appendday & ", "
			End If
		End Function

#End Region

	End Class

End Namespace
