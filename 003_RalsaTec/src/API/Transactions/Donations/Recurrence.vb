' Plain data describing a recurring donation schedule: a frequency, a day, a weekday, a month and
' a date range.
Namespace API.Transactions.Donations
  Public NotInheritable Class Recurrence

#Region " Public Enums "

    ''' <summary>
    ''' Members are numbered from 1, so a Frequency field that was never set holds 0, which names no
    ''' member.
    ''' </summary>
    Public Enum ERecurrenceFrequency
      Weekly = 1
      Monthly = 2
      Quarterly = 3
      Annually = 4
    End Enum

#End Region ' Public Enums

#Region " Public Members "

    Public DayOfWeek As DayOfWeek
    Public Day As Integer
    Public Month As Integer
    Public Frequency As ERecurrenceFrequency
    Public StartDate As DateTime
    Public EndDate As DateTime

#End Region ' Public Members

  End Class
End Namespace
