' Defines the error raised when recording a donation fails. Besides a message and inner exception,
' it can carry the RecordDonationReply built up before the failure.
Imports RalsaTec.Interfaces.Services

Namespace API.Transactions.Donations
  ''' <summary>
  ''' Thrown if there is an error recording a new donation.
  ''' </summary>
  Public Class RecordDonationException
    Inherits APIException

    ''' <summary>
    ''' Stays Nothing unless the constructor taking a reply was used.
    ''' </summary>
    Public ReplySoFar As RecordDonationReply

    Public Sub New()
    End Sub

    Public Sub New(ByVal message As String)
      MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
      MyBase.New(message, innerException)
    End Sub

    Public Sub New(ByVal Message As String, ByVal ReplySoFar As RecordDonationReply, Optional ByVal innerException As Exception = Nothing)
      MyBase.New(Message, innerException)
      Me.ReplySoFar = ReplySoFar
    End Sub

  End Class
End Namespace
