Namespace API.Users
  ''' <summary>
  ''' The default property lets users(id) fetch a user by ID and, per its remarks, throws when the
  ''' logged-in user has no access. Per its summary, RecordNewUser does not reject a name already in
  ''' use, so check UserIdAvailable first where duplicates matter.
  ''' </summary>
  Public MustInherit Class Users

#Region " Public Properties - Overridden "

    ''' <summary>
    ''' Gets the current logged in user
    ''' </summary>
    Public MustOverride ReadOnly Property CurrentUser() As User

#End Region ' Public Properties - Overridden

#Region " Indexers "

    ''' <summary>
    ''' Gets a user from a user ID
    ''' </summary>
    ''' <param name="UserId">Id identifier of the users to retrieve</param>
    ''' <remarks>If the Logged in user does not have access to the specified UserId, then an error is thrown</remarks>
    Default Public MustOverride ReadOnly Property GetUserById(ByVal UserId As Integer) As User


#End Region ' Indexers

#Region " Public Methods - Overridden "

    ''' <summary>
    ''' Adds a user to the database even if a user with that same name exists
    ''' </summary>
    ''' <param name="args">The arguments defining the new user to add</param>
    Public MustOverride Function RecordNewUser(ByVal args As NewUserArgs) As User

    ''' <summary>
    ''' Logs the specified user into the current session
    ''' </summary>
    ''' <param name="UserName">The user to log in</param>
    ''' <param name="Password">The password for the user to log in</param>
    ''' <exceptions>
    ''' <exception cref="UserLoginInvalidCredentialsException">Thrown when the supplied credentials were incorrect</exception>
    ''' <exception cref="UserLoginAccountLockedException">Thrown when authentication fails due to a locked account</exception>
    ''' </exceptions>
    Public MustOverride Sub LoginUser(ByVal UserName As String, ByVal Password As String, ByVal CreateRememberMeCookie As Boolean)

    ''' <summary>
    ''' Logs out the current user
    ''' </summary>
    Public MustOverride Sub LogoutCurrentUser()

#End Region ' Public Methods - Overridden

#Region " Public Methods "

    ''' <summary>
    ''' Checks whether a userId is available
    ''' </summary>
    ''' <param name="userName">The user id.</param>
    ''' <returns>True if the userId is available</returns>
    Public MustOverride Function UserIdAvailable(ByVal userName As String) As Boolean
    Public MustOverride Function ProcessSingleSignOnRequest() As Boolean

#End Region ' Public Methods 

  End Class
End Namespace
