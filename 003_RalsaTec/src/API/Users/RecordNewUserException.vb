' Error type raised when adding a new user fails. Its constructors only pass the message and inner
' exception on to APIException.
Namespace API.Users
  Public Class RecordNewUserException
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
