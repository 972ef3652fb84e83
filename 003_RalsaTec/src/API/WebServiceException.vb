' Web-service error type that derives directly from Exception rather than APIException. Its
' constructors only forward the message and inner exception.
Namespace API
  Public Class WebServiceException
    Inherits Exception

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
