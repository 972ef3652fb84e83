Imports Eltelix.WebServices.Adapter.RE.LO.Data

''' <summary>
''' Keeps two states: the saved fields used by Passes and the live picker and radio values used by
''' PassesTemp, and Save copies the live values into the saved fields.
''' </summary>
Friend Class DateFilterControl
    Implements IFilter, IGiftFilter, IConstitFilter
    '
    ' Properties
    '
    Public Property startDate As DateTime = DateTime.UtcNow.AddDays(-7).Date

    ''' <summary>
    ''' The end defaults to today's UTC date and the start to seven days before it, so the default
    ''' range covers eight calendar days.
    ''' </summary>
    Public Property endDate As DateTime = DateTime.UtcNow.Date

    ''' <summary>
    ''' When True the filter is inactive, and every transaction passes without its date being read.
    ''' </summary>
    Public Property allDates As Boolean = True
    '
    ' Methods
    '
    Public Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Uses the saved range, so picker changes have no effect here until Save runs.
    ''' </summary>
    Public Function Passes(trans As GiftTransaction) As Boolean Implements IGiftFilter.Passes

        If Not IsActive() Then
            Return True
        End If
        Return PassesInternal(trans.Gift.GiftDate, allDates, startDate, endDate)

    End Function

    ''' <summary>
    ''' Registrations are judged by the date of their fee gift, so they follow the same rule as
    ''' ordinary gifts.
    ''' </summary>
    Public Function Passes(trans As TeamRaiserRegistrationTransaction) As Boolean Implements IGiftFilter.Passes

        Return Passes(trans.RegistrationFee)

    End Function

    Public Function Passes(trans As LOCalendarEventRegistrationTransaction) As Boolean Implements IGiftFilter.Passes

        Return Passes(trans.RegistrationFee)

    End Function

    Public Function Passes(trans As ConstituentTransaction) As Boolean Implements IConstitFilter.Passes

        If Not IsActive() Then
            Return True
        End If
        Return PassesInternal(trans.Origin.TransactionDate.Date, allDates, startDate, endDate)

    End Function

    ''' <summary>
    ''' Both bounds are inclusive at day level: with start seven days ago and end today, a gift
    ''' dated today passes because endD.CompareTo(dt) is 0, not negative.
    ''' </summary>
    Private Shared Function PassesInternal(dString As String, all As Boolean, startD As DateTime, endD As DateTime)

        Dim ret As Boolean

        If (all) Then

            ret = True

        Else

            Dim dt As DateTime
            ' A date string that cannot be parsed falls to the Else branch and passes instead of
            ' being excluded.
            If (DateTime.TryParse(dString, dt)) Then

                ' A Local parsed value is moved to UTC before being cut to a date, so it is
                ' compared on the same UTC basis as the default bounds.
                If (dt.Kind = DateTimeKind.Local) Then
                    dt = dt.ToUniversalTime()
                End If
                dt = dt.Date

                ret = ((startD.CompareTo(dt) <= 0) AndAlso Not (endD.CompareTo(dt) < 0))

            Else

                ret = True

            End If

        End If

        Return ret

    End Function

    Public Function IsActive() As Boolean Implements IFilter.IsActive

        Return Not allDates

    End Function

    ''' <summary>
    ''' Restores the default state and then calls Setup, so the controls show the reset values.
    ''' </summary>
    Public Sub Reset() Implements IFilter.Reset

        allDates = True

        RadioButtonAllDates.Checked = True

        endDate = DateTime.UtcNow.Date
        startDate = DateTime.UtcNow.AddDays(-7).Date

        EnableDateSelection(Not allDates)

        Setup()

    End Sub

    Public Sub Setup() Implements IFilter.Setup

        RadioButtonAllDates.Checked = allDates
        RadioButtonSpecificPeriod.Checked = Not allDates

        StartDateTimePicker.Enabled = Not allDates
        EndDateTimePicker.Enabled = Not allDates

        ' A start of DateTime.MinValue is shown as the picker's MinDate, since a DateTimePicker
        ' refuses values below MinDate.
        If startDate = DateTime.MinValue Then
            StartDateTimePicker.Value = StartDateTimePicker.MinDate()
        Else
            StartDateTimePicker.Value = startDate
        End If

        ' A stored end later than today's local date is shown as today.
        If endDate > DateTime.Now.Date Then
            EndDateTimePicker.Value = DateTime.Now.Date
        Else
            EndDateTimePicker.Value = endDate
        End If

    End Sub

    ''' <summary>
    ''' Truncates the picker values to dates, so PassesInternal compares whole days.
    ''' </summary>
    Public Sub [Save]() Implements IFilter.Save

        startDate = StartDateTimePicker.Value.Date
        endDate = EndDateTimePicker.Value.Date
        allDates = RadioButtonAllDates.Checked

    End Sub

    Private Sub EnableDateSelection(enabled As Boolean)

        StartDateTimePicker.Enabled = enabled
        EndDateTimePicker.Enabled = enabled
        LabelStart.Enabled = enabled
        LabelEnd.Enabled = enabled

    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, so switching either one toggles the pickers and
    ''' labels and tells listeners to recount.
    ''' </summary>
    Private Sub RadioButtonSpecificPeriod_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonSpecificPeriod.CheckedChanged, _
                                                                                                   RadioButtonAllDates.CheckedChanged

        EnableDateSelection(Not RadioButtonAllDates.Checked)
        RaiseEvent ReCount()

    End Sub

    Private Sub StartDateTimePicker_ValueChanged(sender As Object, e As EventArgs) Handles StartDateTimePicker.ValueChanged

        ' Keeps end on or after start; changing the other picker fires its own ValueChanged, so
        ' ReCount can be raised twice.
        If EndDateTimePicker.Value < StartDateTimePicker.Value Then
            EndDateTimePicker.Value = StartDateTimePicker.Value
        End If

        RaiseEvent ReCount()

    End Sub

    Private Sub EndDateTimePicker_ValueChanged(sender As Object, e As EventArgs) Handles EndDateTimePicker.ValueChanged

        If EndDateTimePicker.Value < StartDateTimePicker.Value Then
            StartDateTimePicker.Value = EndDateTimePicker.Value
        End If

        RaiseEvent ReCount()

    End Sub

    ''' <summary>
    ''' Reads the current control values, so a result is available before Save commits them.
    ''' </summary>
    Public Function PassesTemp(g As GiftTransaction) As Boolean Implements IGiftFilter.PassesTemp

        Return PassesInternal(g.Gift.GiftDate, RadioButtonAllDates.Checked, StartDateTimePicker.Value, EndDateTimePicker.Value)

    End Function

    Public Function PassesTemp(r As TeamRaiserRegistrationTransaction) As Boolean Implements IGiftFilter.PassesTemp

        Return PassesTemp(r.RegistrationFee)

    End Function

    Public Function PassesTemp(r As LOCalendarEventRegistrationTransaction) As Boolean Implements IGiftFilter.PassesTemp

        Return PassesTemp(r.RegistrationFee)

    End Function

    '
    ' Events
    '
    Public Event ReCount As IFilter.ReCountEventHandler Implements IFilter.ReCount

End Class
