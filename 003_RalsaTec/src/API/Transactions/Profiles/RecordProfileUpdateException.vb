' Error type for failed profile updates. Its three constructors only pass the message and inner
' exception through to APIException.
Namespace API.Transactions.Profiles
  Public Class RecordProfileUpdateException
    Inherits APIException

    Public Sub New()
    End Sub

    Public Sub New(ByVal message As String)
      MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
      MyBase.New(message, innerException)
    End Sub

  End Class
End Namespace
