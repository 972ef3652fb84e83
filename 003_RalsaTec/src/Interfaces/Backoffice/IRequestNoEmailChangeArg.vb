Namespace Interfaces.Backoffice
Public Interface IRequestNoEmailChangeArg
    'Class containing the arguemnts passed to the callback for changing requestNoEmail flag

    Property BackOfficeID As Integer
    ''' <summary>
    ''' Only the resulting flag is carried, not the previous value.
    ''' </summary>
    Property RequestNoEmail As Boolean
    Property EmailAddress As String

End Interface
End Namespace
