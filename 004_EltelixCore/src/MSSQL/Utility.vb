Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Security

Namespace MSSQL

  ''' <summary>
  ''' This class wraps stored procedures defined on the database server, so 
  ''' that these stored procedures can be accessed from .NET.
  ''' </summary>
  Public Class Utility

#Region "Constants"
#End Region

#Region "Enums"

    ''' <summary>
    '''   The mode applied to the lock
    ''' </summary>
    Public Enum ApplicationLockMode

      ''' <summary>
      '''   The lock is a shared application lock, which ensures that the resource will give consistent view of the data. Shared lock forbids the modification of the resource, by the owner of the lock. Other requestors who require shared or update locking are also allowed access. They get a more consistent view of the data than would be provided by no locking. However, other processes requiring exclusive locks, such as those being used to modify the data, are blocked. Further, connections requiring intent-exclusive are also blocked.
      ''' </summary>
      [Shared] = 1

      ''' <summary>
      '''   The lock is an update lock. This forbids execution of the same resource exclusively by any other owner. Other requestors using Shared or Update Lock modes are permitted access.
      ''' </summary>
      Update = 2

      ''' <summary>
      '''   The lock is an exclusive lock. It forbids another owner to grab a lock of the same resource. This is the default lock mode.
      ''' </summary>
      Exclusive = 3

      ''' <summary>
      '''   The lock is an intent-exclusive application lock. This allows the owner of the lock to request exclusive access from its child resources. All other requestors are allowed access to the resources to which this holder of intent-exclusive lock requests exclusive access. For instance, if a connection has intent-exclusive lock on resource A, and is requesting exclusive lock on resource B, any other connection requesting shared access on resource A or B would be permitted access.
      ''' </summary>
      IntentExclusive = 4

      ''' <summary>
      '''   The lock is an intent-shared application lock. This allows the owner of the lock to request exclusive access from its child resources. All other requestors are allowed access to the resources to which this holder of intent-exclusive lock requests exclusive access. For instance, if a connection has intent-exclusive lock on resource A, and is requesting exclusive lock on resource B, any other connection requesting exclusive lock on resource A or B would be permitted access.
      ''' </summary>
      IntentShared = 5

    End Enum

    ''' <summary>
    ''' The owner of the lock acquired by the application
    ''' </summary>
    ''' <remarks>Session specifies that the lock gets associated with the session's ID. If multiple database connections are tied to a single LOGIN, as in a transaction pooling mechanism, an application can be designed to acquire a lock in one connection and use it in another connection. Transaction specifies that the lock gets associated with the current transaction. Lock owner as Transaction requires lock mode other than Session. Otherwise it would be an erroneous call leading to SQL Server error</remarks>
    Public Enum ApplicationLockOwner

      ''' <summary>
      ''' The lock is associated with the scope of the current transaction
      ''' </summary>
      Transaction = 1

      ''' <summary>
      ''' Lock is associated with the scope of the session, regardless of any transactions.
      ''' </summary>
      ''' <remarks>A connection can have up to 32 application locks, with each lock possibly present multiple times (as long as it has different lock-modes). For instance, a connection can have a lock on resource A with lock mode as Shared and the same connection can also have a Update lock on the same Resource A.</remarks>
      Session = 2

    End Enum

    ''' <summary>
    ''' Options that can be set at the database level. These options control behavior of a whole database.
    ''' </summary>
    Public Enum DatabaseOption
      ''' <summary>
      ''' optionText maps each member to the sp_dboption option name, so a new member needs a
      ''' matching case there.
      ''' </summary>
      Auto_create_statistics
      Auto_update_statistics
      Autoclose
      Autoshrink
      ANSI_null_default
      ANSI_nulls
      ANSI_warnings
      Arithabort
      Concat_null_yields_null
      Cursor_close_on_commit
      DBO_use_only
      Default_to_local_cursor
      Merge_publish
      Numeric_roundabort
      Offline
      Published
      Quoted_identifier
      Read_only
      Recursive_triggers
      Select_into_bulkcopy
      Single_user
      Subscribed
      Torn_page_detection
      Trunc_log_on_chkpt
    End Enum

    ''' <summary>
    ''' Codes returned by calls to <see cref="GetApplicationLock"/>.
    ''' </summary>
    Public Enum GetApplicationLockResult As Integer

#Region "Errors encountered"
      ''' <summary>
      '''   The lock request timed out.
      ''' </summary>
      LockRequestTimedOut = -1

      ''' <summary>
      '''   The lock request was canceled.
      ''' </summary>
      LockRequestWasCancelled = -2

      ''' <summary>
      '''   The lock request was chosen as a deadlock victim.
      ''' </summary>
      LockRequestWasChosenAsADeadlockVictim = -3
#End Region

      ''' <summary>
      '''   There is an error in the parameter validation or in other parts of the call.
      ''' </summary>
      ParameterValidationOrOtherCallError = -999

#Region "Successful locks"
      ''' <summary>
      '''   The lock was successfully granted synchronously.
      ''' </summary>
      LockWasSuccessfullyGrantedSynchronously = 0

      ''' <summary>
      '''   The lock was granted successfully after waiting for other incompatible locks to be released.
      ''' </summary>
      LockWasGrantedSuccessfullyAfterWaitingForOtherIncompatibleLocksToBeReleased = 1
#End Region

    End Enum

    ''' <summary>
    '''   Codes returned by calls to <see cref="ReleaseApplicationLock"/>.
    ''' </summary>
    Public Enum ReleaseApplicationLockResult

      ''' <summary>
      '''   The lock was successfully released.
      ''' </summary>
      LockWasSuccessfullyReleased = 0

      ''' <summary>
      '''   There is an error in the parameter validation or in other parts of the call.
      ''' </summary>
      ParameterValidationOrOtherCallError = -999

    End Enum

    ''' <summary>
    ''' SetIsolationLevel turns each member into its T-SQL keyword.
    ''' </summary>
    Public Enum SQLIsolationLevel
      Read_Commited
      Read_UnCommited
      Repeatable_Read
      Serializable
    End Enum


#End Region

#Region "RegKeys"
#End Region

#Region "Functions/Subs"

#Region "Platform independent security related functions"
    Private _conn As SqlConnection
    ''' <summary>
    ''' The caller owns the connection and must open it first. Nothing in this class opens or closes
    ''' it.
    ''' </summary>
    Public Sub New(ByVal conn As SqlConnection)
      _conn = conn
    End Sub
#Region "Current User"
    Public Function CurrentUserDBName() As String
      Dim cmd As SqlCommand = _conn.CreateCommand()

      cmd.CommandText = "SELECT CURRENT_USER"

      Return CType(cmd.ExecuteScalar, String)

    End Function

    Public Function CurrentUserID() As Integer
      Dim cmd As SqlCommand = _conn.CreateCommand()

      cmd.CommandText = "SELECT USER_ID()"

      Return CType(cmd.ExecuteScalar, Integer)

    End Function

    Public Function UserDBName(ByVal userid As Integer) As String
      Dim cmd As SqlCommand = _conn.CreateCommand()

      ' userid is an Integer, so only digits reach the SQL text.
      cmd.CommandText = "SELECT USER_NAME(" & userid & ")"

      Return CType(cmd.ExecuteScalar, String)
    End Function

    Public Function CurrentUserLoginName() As String
      Dim cmd As SqlCommand = _conn.CreateCommand()

      cmd.CommandText = "SELECT SUSER_SNAME()"

      Return CType(cmd.ExecuteScalar, String)
    End Function

    Public Function IsMember(ByVal groupOrRole As String) As Boolean
      Dim cmd As SqlCommand = _conn.CreateCommand()

      cmd.CommandText = "select IS_MEMBER(@role)"
      ' Passed as a parameter, so the role name is never part of the SQL text.
      cmd.Parameters.Add("@role", groupOrRole)

      Dim result As Object = cmd.ExecuteScalar
      ' IS_MEMBER returns 1, 0, or NULL for an unknown group or role. Both 0 and NULL fall through
      ' to the default False.
      If Not IsDBNull(result) AndAlso CType(result, Integer) = 1 Then
        Return True
      End If
    End Function


    Public Function GetContextInfo() As Byte()
      Dim cmd As SqlCommand = _conn.CreateCommand()

      ' Reads the context_info of this connection's own session.
      cmd.CommandText = "SELECT context_info FROM master.dbo.sysprocesses WHERE spid = @@spid"

      Return CType(cmd.ExecuteScalar(), Byte())

    End Function


    Public Function KillProcess(ByVal SPID As Integer) As Boolean
      If CanKillProcess(SPID) Then
        Dim cmd As SqlCommand = _conn.CreateCommand()
        ' SPID is an Integer and has already passed CanKillProcess.
        cmd.CommandText = "Kill " & SPID
        Try
          cmd.ExecuteNonQuery()
          Return True
        Catch ex As System.InvalidOperationException
          Return False
        End Try
      Else
        Return False
      End If
    End Function


    Public Function CanKillProcess(ByVal SPID As Integer) As Boolean
      ' Session ids are positive. The own session is refused, since a session cannot end itself.
      If SPID <= 0 Then Return False

      If SPID.Equals(CurrentProcessID) Then Return False

      Dim cmd As SqlCommand = _conn.CreateCommand()

      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "master.dbo.sp_Who"
      Dim dr As SqlDataReader = cmd.ExecuteReader
      While dr.Read
        ' Val accepts the spid column whether it arrives as a number or as text.
        If Val(dr("spid")) = SPID Then
          Select Case CStr(dr("cmd")).Trim.ToUpper
            ' The listed commands and plain SELECT are refused. Any other command may be killed.
            Case "CHECKPOINT SLEEP", "LAZY WRITER", "LOCK MONITOR", "SELECT", "SIGNAL HANDLER"
              dr.Close()
              Return False
            Case Else
              dr.Close()
              Return True
          End Select
        End If
      End While
      ' An spid that sp_who does not list gives False.
      dr.Close()
    End Function


#Region "Application Locks"
    ''' <summary>
    ''' Tells you if your current connection has a lock on a certain resource
    ''' </summary>
    ''' <param name="Resource">The resource name to check</param>
    ''' <returns>True or false if the current connection has a lock on a resource </returns>
    ''' <remarks>Shrodinger test on locks, as far as I can tell, locks cant be tested without locking them. 
    ''' This function is meant to test if the CURRENT connection has a lock, if another connection has a lock on the resource you are 
    ''' testing for, it will wait until the other program releases it, acquires it, then releases it. This can take without time limit!
    ''' </remarks>
    Public Function HasApplicationLock(ByVal Resource As String) As Boolean
      Try
        ' With a timeout of 0 the request does not wait. True is returned only for a negative
        ' code: timeout, cancel, deadlock victim or a failed call. The Finally block releases
        ' once, which also drops a lock this check has just been granted.
        Return GetApplicationLock(Resource, ApplicationLockMode.Exclusive, ApplicationLockOwner.Session, 0) < 0
      Catch
        Return False
      Finally
        Try
          ReleaseApplicationLock(Resource, ApplicationLockOwner.Session)
        Catch
        End Try
      End Try
    End Function


    ''' <summary>
    ''' Places a lock in the current connection semaphore on a certain resource
    ''' </summary>
    ''' <param name="Resource">The resource to lock</param>
    ''' <param name="LockMode">The mode to lock in, defaults to exclusive</param>
    ''' <param name="LockOwner">The owner of the lock, defaults to the current app session</param>
    ''' <param name="LockTimeout">If there are other locks on the resource, this tells the lock the time to wait until force lock</param>
    ''' <returns>Result from the lock sp, actually returns the sp's resultcode value</returns>
    ''' <remarks>Reading sp_getapplock in SQL2000 books online gives some nice hints on how our sql server handles the processing as does sp_Who. 
    ''' basically a lock asypically timesout in about 3 seconds during my tests.</remarks>
    Public Function GetApplicationLock( _
        ByVal Resource As String, _
        Optional ByVal LockMode As ApplicationLockMode = ApplicationLockMode.Exclusive, _
        Optional ByVal LockOwner As ApplicationLockOwner = ApplicationLockOwner.Session, _
        Optional ByVal LockTimeout As Integer = 0) As GetApplicationLockResult

      Dim cmd As SqlCommand = _conn.CreateCommand()
      With cmd
        .CommandText = "master.dbo.sp_getapplock"
        .CommandType = CommandType.StoredProcedure
        ' 255 characters is the size sp_getapplock accepts for a resource name.
        .Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value = Resource
        ' Mode and owner are sent as enum names, for example "IntentExclusive" and "Session".
        ' These are the literal values sp_getapplock accepts, so the members must not be renamed.
        .Parameters.Add("@Lockmode", SqlDbType.NVarChar, 32).Value = System.Enum.GetName(GetType(ApplicationLockMode), LockMode)
        .Parameters.Add("@Lockowner", SqlDbType.NVarChar, 32).Value = System.Enum.GetName(GetType(ApplicationLockOwner), LockOwner)
        ' Timeout is in milliseconds. With 0, an ungrantable lock returns -1 at once.
        .Parameters.Add("@Locktimeout", SqlDbType.Int).Value = LockTimeout
        'Return value parameter
        .Parameters.Add("@Return", SqlDbType.Int).Direction = ParameterDirection.ReturnValue
      End With

      Try
        cmd.ExecuteScalar()
        Return CType(CType(cmd.Parameters("@Return").Value, Integer), GetApplicationLockResult)
      Catch e As Exception
        ' Every client-side failure maps to -999, the same code the procedure uses for its own
        ' validation errors.
        Return GetApplicationLockResult.ParameterValidationOrOtherCallError
      Finally
        If Not cmd Is Nothing Then
          cmd.Dispose()
          cmd = Nothing
        End If
      End Try

    End Function
    ''' <summary>
    ''' Unlock a resource
    ''' </summary>
    ''' <param name="Resource">The resource to unlock</param>
    ''' <param name="LockOwner">The owner of the lock, it should just be selected as the app session</param>
    ''' <returns>
    ''' Result from the unlock sp, actually returns the sp's resultcode value, 
    ''' it is not uncommon for a sp to return a bool instead, 
    ''' but Microsoft has a policy that they should return a result code</returns>
    ''' <remarks>Unlock the current connections lock on a resource, 
    ''' the session option ensures that your lock will stay around between transaction context
    ''' See GetApplicationLock for more information
    ''' </remarks>
    Public Function ReleaseApplicationLock(ByRef Resource As String, Optional ByVal LockOwner As ApplicationLockOwner = ApplicationLockOwner.Session) As ReleaseApplicationLockResult


      Dim cmd As SqlCommand = _conn.CreateCommand()
      With cmd
        .CommandText = "master.dbo.sp_releaseapplock"
        .CommandType = CommandType.StoredProcedure
        ' Resource is ByRef but only read.
        .Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value = Resource
        .Parameters.Add("@Lockowner", SqlDbType.NVarChar, 32).Value = System.Enum.GetName(GetType(ApplicationLockOwner), LockOwner)
        'Return value parameter
        .Parameters.Add("@Return", SqlDbType.Int).Direction = ParameterDirection.ReturnValue
      End With

      Try
        cmd.ExecuteScalar()
        Return CType(CType(cmd.Parameters("@Return").Value, Integer), ReleaseApplicationLockResult)
      Catch e As Exception
        Return ReleaseApplicationLockResult.ParameterValidationOrOtherCallError
      Finally
        If Not cmd Is Nothing Then
          cmd.Dispose()
          cmd = Nothing
        End If
      End Try

    End Function

#End Region

    ''' <summary>
    ''' Allows easy access to the sp_Who2 sproc. Returns all connected users in particular database
    ''' </summary>
    ''' <param name="DatabaseName">The database name to check connection for</param>
    ''' <returns>A string of the connected users</returns>
    Public Function ConnectedUsers(ByVal DatabaseName As String) As String
      Dim cmd As SqlCommand = _conn.CreateCommand()

      Dim pValue As String
      cmd.CommandType = CommandType.StoredProcedure
      ' sp_who2 lists every session on the server. The filter below keeps those in the given
      ' database.
      cmd.CommandText = "master.dbo.sp_Who2"
      Dim dr As SqlDataReader = cmd.ExecuteReader
      While dr.Read
        If IsDBNull(dr("dbName")) = False Then
          If StrComp(CType(dr("dbName"), String), DatabaseName) = 0 Then
            ' Logins are joined with "; ", e.g. "sa; webapp". A login appears once per session.
            ' The result is Nothing when no session uses the database.
            pValue &= CType(IIf(Len(pValue) > 0, "; ", ""), String) & CStr(dr("login"))
          End If
        End If
      End While
      dr.Close()

      Return pValue

    End Function

    ''' <summary>
    ''' Gets the primary key of the server process for my connection, this value can be used by sp_Who to see all connect process info
    ''' </summary>
    ''' <returns>The current process primary id</returns>
    Public Function CurrentProcessID() As Integer
      ' Used by CanKillProcess to keep a connection from killing itself.
      Dim cmd As SqlCommand = _conn.CreateCommand

      cmd.CommandText = "SELECT @@SPID AS 'ID'"

      Return CType(cmd.ExecuteScalar, Integer)
    End Function

    ''' <summary>
    ''' Sets or gets a specific database's option values set in the system tables
    ''' </summary>
    ''' <param name="DatabaseName">The DB to check for option values</param>
    ''' <param name="DatabaseOption">The option to set or get</param>
    ''' <value> The enabled status of the option</value>
    ''' <returns> The enabled status of the option</returns>
    ''' <remarks>Uses the sp_Dboption sproc, if you are not sysadm, you cant set these values, only get them, checks user permissions as required</remarks>
    Public Property DBOption(ByVal DatabaseName As String, ByVal DatabaseOption As DatabaseOption) As Boolean
      Get
        Dim cmd As SqlCommand = _conn.CreateCommand()

        Dim sbText As New Text.StringBuilder
        With sbText
          .Append("master.dbo.sp_dboption")
        End With
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandText = sbText.ToString

        cmd.Parameters.Add("@dbname", DatabaseName)
        cmd.Parameters.Add("@optname", optionText(DatabaseOption))

        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
          dr = cmd.ExecuteReader
          ' Only the first row is read. Column 1 holds the setting as ON or OFF. With no rows the
          ' default False is returned.
          While dr.Read
            'while reading a true answer, sql server returns attributes of the option, but the text value used to set it
            'TRUE or FALSE, notice, the text display of the option names is not the same as the return value can be used 
            'as an option name itself
            If StrComp(dr.GetString(1), "on", CompareMethod.Text) = 0 Then
              dr.Close()
              Return True
            Else
              dr.Close()
              Return False
            End If
          End While
          dr.Close()
        Catch
          ' Any error while reading closes the reader and is passed on to the caller.
          If Not dr Is Nothing Then dr.Close()
          Throw
        End Try
      End Get

      Set(ByVal Value As Boolean)

        Dim cmd As SqlCommand = _conn.CreateCommand()
        Dim sbText As New Text.StringBuilder
        With sbText
          .Append("master.dbo.sp_dboption")
        End With
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandText = sbText.ToString

        cmd.Parameters.Add("@dbname", DatabaseName)
        cmd.Parameters.Add("@optname", optionText(DatabaseOption))
        ' sp_dboption takes TRUE or FALSE as text. Failures, such as missing permission, are
        ' passed on to the caller.
        cmd.Parameters.Add("@optvalue", CStr(IIf(Value, "TRUE", "FALSE")))

        Try
          cmd.ExecuteNonQuery()
        Catch
          Throw
        End Try
      End Set
    End Property

    ''' <summary>
    ''' The text must match sp_dboption's option names exactly, punctuation included, e.g. "Trunc.
    ''' log on chkpt.". A member with no case returns Nothing.
    ''' </summary>
    Private Function optionText(ByVal DatabaseOption As DatabaseOption) As String
      Select Case DatabaseOption
        Case DatabaseOption.Auto_create_statistics : Return "Auto create statistics"
        Case DatabaseOption.Auto_update_statistics : Return "Auto update statistics"
        Case DatabaseOption.Autoclose : Return "Autoclose"
        Case DatabaseOption.Autoshrink : Return "Autoshrink"
        Case DatabaseOption.ANSI_null_default : Return "ANSI null default"
        Case DatabaseOption.ANSI_nulls : Return "ANSI nulls"
        Case DatabaseOption.ANSI_warnings : Return "ANSI warnings"
        Case DatabaseOption.Arithabort : Return "Arithabort"
        Case DatabaseOption.Concat_null_yields_null : Return "Concat null yields null"
        Case DatabaseOption.Cursor_close_on_commit : Return "Cursor close on commit"
        Case DatabaseOption.DBO_use_only : Return "DBO use only"
        Case DatabaseOption.Default_to_local_cursor : Return "Default to local cursor"
        Case DatabaseOption.Merge_publish : Return "Merge publish"
        Case DatabaseOption.Numeric_roundabort : Return "Numeric roundabort"
        Case DatabaseOption.Offline : Return "Offline"
        Case DatabaseOption.Published : Return "Published"
        Case DatabaseOption.Quoted_identifier : Return "Quoted identifier"
        Case DatabaseOption.Read_only : Return "Read only"
        Case DatabaseOption.Recursive_triggers : Return "Recursive triggers"
        Case DatabaseOption.Select_into_bulkcopy : Return "Select into/bulkcopy"
        Case DatabaseOption.Single_user : Return "Single user"
        Case DatabaseOption.Subscribed : Return "Subscribed"
        Case DatabaseOption.Torn_page_detection : Return "Torn page detection"
        Case DatabaseOption.Trunc_log_on_chkpt : Return "Trunc. log on chkpt."
      End Select
    End Function


    Public Sub SetIsolationLevel(ByVal level As SQLIsolationLevel)
      Dim levelText As String
      Select Case level
        Case SQLIsolationLevel.Read_Commited
          levelText = "READ COMMITTED"
        Case SQLIsolationLevel.Read_UnCommited
          levelText = "READ UNCOMMITTED"
        Case SQLIsolationLevel.Repeatable_Read
          levelText = "REPEATABLE READ"
        Case SQLIsolationLevel.Serializable
          levelText = "SERIALIZABLE"
        ' Any value outside the enum falls back to READ UNCOMMITTED.
        Case Else
          levelText = "READ UNCOMMITTED"
      End Select
      Dim cmd As SqlCommand = _conn.CreateCommand
      ' The level holds for this connection's session until it is set again.
      cmd.CommandText = "SET TRANSACTION ISOLATION LEVEL " & levelText
      cmd.ExecuteNonQuery()
    End Sub

    Public Shared Sub SetIsolationLevel(ByVal conn As SqlConnection, ByVal level As SQLIsolationLevel)
      ' For one-off use on a connection without keeping a Utility instance.
      Dim u As New Utility(conn)
      u.SetIsolationLevel(level)
    End Sub
#End Region
#End Region
#End Region

#Region "Classes"
#End Region

  End Class
End Namespace
