' Exposes site settings as abstract read-only values: the password length and case rules, the
' default page ID, and the AppFx connection details.
Imports Eltelix.NetCommunity.WebService.Interfaces

Namespace API.Settings
    Public MustInherit Class Settings
        ''' <summary>
        ''' A derived class decides where each value comes from, and nothing can be written back
        ''' through this class.
        ''' </summary>
        Public MustOverride ReadOnly Property PasswordMinLength() As Integer
        Public MustOverride ReadOnly Property PasswordCaseSensitive() As Boolean
        Public MustOverride ReadOnly Property DefaultPageID() As Integer
        Public MustOverride ReadOnly Property AppFxUrl() As String
        Public MustOverride ReadOnly Property AppFxAppName() As String
        Public MustOverride ReadOnly Property AppFxDatabase() As String
        Public MustOverride ReadOnly Property AppFxUser() As String
        Public MustOverride ReadOnly Property AppFxPassword() As String
    End Class
End Namespace
