''' <summary>
''' Holds one event attendee's ticket, amount, count, survey and identifier values as public fields,
''' with no behaviour.
''' </summary>
Public Class EventAttendee
    Public TicketType As String
    Public AmountTotal As Decimal
    Public CountType As Integer
    Public SurveyData As String
    Public LuminateID As Integer
    Public EventID As Integer
    Public ReceiptAmount As Decimal
    Public UnitIdentifier As String
End Class
