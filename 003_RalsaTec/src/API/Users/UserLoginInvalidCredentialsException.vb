' Raised by LoginUser when the supplied credentials are wrong. Its constructors only forward the
' message and inner exception to APIException.
Namespace API.Users
  Public Class UserLoginInvalidCredentialsException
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
