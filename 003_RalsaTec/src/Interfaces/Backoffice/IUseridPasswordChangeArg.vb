Namespace Interfaces.Backoffice
Public Interface IUseridPasswordChangeArg

    'Class containing the arguemnts passed to the callback for changing a userid/password properties

    Property BackofficeId() As Integer
    ''' <summary>
    ''' The current and new user id and password travel together, so one call describes the whole
    ''' change.
    ''' </summary>
    Property UserId() As String
    Property Password() As String
    Property NewUserId() As String
    Property NewPassword() As String

End Interface
End Namespace
