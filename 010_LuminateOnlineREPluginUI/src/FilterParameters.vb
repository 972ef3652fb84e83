Imports LuminateOnlineREPluginUI.ConstituentFilterControl

Public Class FilterParameters
    ' Date Filter
    Public Property StartDate As DateTime
    Public Property EndDate As DateTime
    ''' <summary>
    ''' Starts True, so a new instance covers all dates while StartDate and EndDate remain
    ''' DateTime.MinValue.
    ''' </summary>
    Public Property AllDates As Boolean = True

    ' Max Transactions Filter
    Public Property MaxTransactions As Integer

    ' Gift Filter
    Public Property GiftStatus As GiftStatus

    Public Property PasswordUpdate As Boolean = False

    ''' <summary>
    ''' Defaults to "constituent" until another filter type is assigned.
    ''' </summary>
    Public Property FilterType As String = "constituent"

    ' Event Filter
    Public Property EventID As Integer

    ' client filter ids
    Public Property FundID As Integer

    Public Property AppealID As Integer

    ' Online Filter
    Public Property Online As Integer

    ' Tribute Filter
    Public Property Tribute As Integer

    ' Payment Type Filter
    Public Property PaymentType As Dictionary(Of String, CheckBoxState)
End Class
