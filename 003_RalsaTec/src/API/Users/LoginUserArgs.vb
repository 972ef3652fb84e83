' Username and password pair for a login; the empty constructor leaves both fields Nothing.
Namespace API.Users
  Public Class LoginUserArgs
    Public UserName As String
    Public Password As String

    Public Sub New()

    End Sub
    Public Sub New(ByVal Username As String, ByVal Password As String)
      Me.UserName = Username
      Me.Password = Password
    End Sub

  End Class
End Namespace
