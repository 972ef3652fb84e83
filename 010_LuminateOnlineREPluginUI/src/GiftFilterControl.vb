Imports Eltelix.WebServices.Adapter.RE.LO.Data

''' <summary>
''' Groups the gift and registration filters and answers for them as one; callers read the saved
''' state through the properties below. Count takes the loaded transactions, and the label shows how
''' many of them pass the choices on screen.
''' </summary>
Friend Class GiftFilterControl
    Inherits GenericFilterControl

    Friend ReadOnly AppealFilterControl As New AppealFilterControl
    Friend ReadOnly FundFilterControl As New FundFilterControl
    Friend ReadOnly EventFilterControl As New EventFilterControl
    Friend ReadOnly OnlineOfflineFilterControl As New OnlineOfflineFilterControl
    Private ReadOnly LabelCount As New Label With {.AutoSize = True, .Margin = New Padding(3, 8, 3, 3)}

    Private filters As New List(Of IGiftFilter)
    Private gifts As New List(Of GiftTransaction)
    Private registrations As New List(Of TeamRaiserRegistrationTransaction)
    Private calendarRegistrations As New List(Of LOCalendarEventRegistrationTransaction)

    Public Sub New()
        MyBase.New()
        filters.Add(AppealFilterControl)
        filters.Add(FundFilterControl)
        filters.Add(EventFilterControl)
        filters.Add(OnlineOfflineFilterControl)
        For Each f As IGiftFilter In filters
            Controls.Add(CType(f, Control))
            f.Setup()
            AddHandler f.ReCount, AddressOf ReCount
        Next
        Controls.Add(LabelCount)
        ' Sized here as on the panel's designer: the event filter's own size leaves no room for its list.
        EventFilterControl.Size = AppealFilterControl.Size
    End Sub

    Public ReadOnly Property EventID As Integer
        Get
            Return EventFilterControl.EventID
        End Get
    End Property

    Public ReadOnly Property FundID As Integer
        Get
            Return FundFilterControl.FundID
        End Get
    End Property

    Public ReadOnly Property AppealID As Integer
        Get
            Return AppealFilterControl.AppealID
        End Get
    End Property

    ''' <summary>
    ''' No payment type filter is on this panel, so no payment type is singled out.
    ''' </summary>
    Public ReadOnly Property PaymentTypes As Dictionary(Of String, CheckBoxState)
        Get
            Return New Dictionary(Of String, CheckBoxState)
        End Get
    End Property

    ''' <summary>
    ''' 0 both, 1 online only, 2 offline only, 3 neither.
    ''' </summary>
    Public ReadOnly Property IsOnline As Integer
        Get
            Return OnlineOfflineFilterControl.IsOnline
        End Get
    End Property

    ''' <summary>
    ''' No tribute filter is on this panel: 0, gifts with and without a tribute.
    ''' </summary>
    Public ReadOnly Property IsTribute As Integer
        Get
            Return 0
        End Get
    End Property

    Public Sub Count(ByVal giftList As List(Of GiftTransaction), ByVal registrationList As List(Of TeamRaiserRegistrationTransaction), ByVal calendarRegistrationList As List(Of LOCalendarEventRegistrationTransaction))
        gifts = giftList
        registrations = registrationList
        calendarRegistrations = calendarRegistrationList
        ReCount()
    End Sub

    ''' <summary>
    ''' Counts the loaded transactions that pass the choices on screen, before they are applied.
    ''' </summary>
    Private Sub ReCount()
        Dim n As Integer = 0
        For Each g As GiftTransaction In gifts
            If filters.All(Function(f) f.PassesTemp(g)) Then n += 1
        Next
        For Each r As TeamRaiserRegistrationTransaction In registrations
            If filters.All(Function(f) f.PassesTemp(r)) Then n += 1
        Next
        For Each r As LOCalendarEventRegistrationTransaction In calendarRegistrations
            If filters.All(Function(f) f.PassesTemp(r)) Then n += 1
        Next
        LabelCount.Text = String.Format("{0} of {1} transactions match", n, gifts.Count + registrations.Count + calendarRegistrations.Count)
    End Sub

    Public Overrides Sub Apply_Click()
        For Each f As IGiftFilter In filters
            f.Save()
        Next
    End Sub

    Public Overrides Function GetNumActiveFilters() As Integer
        Return filters.Where(Function(f) f.IsActive()).Count()
    End Function

    Public Overrides Sub Reload()
        For Each f As IGiftFilter In filters
            f.Setup()
        Next
    End Sub

    Public Overrides Sub Reset()
        For Each f As IGiftFilter In filters
            f.Reset()
            f.Setup()
        Next
    End Sub

    ''' <summary>
    ''' Gifts and both kinds of registration are filtered; any other object passes.
    ''' </summary>
    Public Overrides Function Passes(ByVal trans As Object) As Boolean
        For Each f As IGiftFilter In filters
            If f.IsActive() Then
                If TypeOf trans Is GiftTransaction AndAlso Not f.Passes(CType(trans, GiftTransaction)) Then Return False
                If TypeOf trans Is TeamRaiserRegistrationTransaction AndAlso Not f.Passes(CType(trans, TeamRaiserRegistrationTransaction)) Then Return False
                If TypeOf trans Is LOCalendarEventRegistrationTransaction AndAlso Not f.Passes(CType(trans, LOCalendarEventRegistrationTransaction)) Then Return False
            End If
        Next
        Return True
    End Function

End Class
