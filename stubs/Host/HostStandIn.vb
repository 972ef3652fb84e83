' Stand-in for the host program itself (the shell, its session and its transactor). It keeps
' all data in the host database (stubs/HostDatabase); the user, rights, products and settings
' are read from that data. It makes no key and checks none.
Imports Eltelix.PIA.RE7.BBInterfaces

Namespace HostStandIn
    Public NotInheritable Class Host
        ''' <summary>The version this stand-in reports as the host's (major, minor, build).</summary>
        Public Const MajorVersion As Integer = 795, MinorVersion As Integer = 1, BuildVersion As Integer = 1

        ''' <summary>Opens the database, applies the host schema when it is missing, then runs the
        ''' seed script (T-SQL INSERTs; the text itself or the path of a file holding it).</summary>
        Public Shared Sub Open(databasePath As String, Optional seedScript As String = Nothing)
            Dim db = Database.Open(databasePath)
            Try
                db.Scalar("SELECT COUNT(*) FROM USERS")
            Catch
                Using s = GetType(Host).Assembly.GetManifestResourceStream("HostSchema.sql"), r As New IO.StreamReader(s)
                    db.RunScript(r.ReadToEnd())
                End Using
            End Try
            If seedScript Is Nothing Then Return
            If IO.File.Exists(seedScript) Then seedScript = IO.File.ReadAllText(seedScript)
            db.RunScript(seedScript)
        End Sub

        Friend Shared ReadOnly Property Db As Database
            Get
                Return Database.Current
            End Get
        End Property
    End Class

    Public Class ShellHost
        Implements IBBShellHost

        Private ReadOnly _sc As SessionContext

        Public Sub New(userName As String)
            _sc = New SessionContext(userName)
        End Sub

        Public ReadOnly Property SessionContext As IBBSessionContext Implements IBBShellHost.SessionContext
            Get
                Return _sc
            End Get
        End Property
    End Class

    ''' <summary>The session of one user of the host: who it is, what it may do, the settings.</summary>
    Public Class SessionContext
        Implements IBBSessionContext, IBBSessionContext2, IBBCOMRoomate

        Private ReadOnly _userId As Integer
        Private _regRoot As String
        Private _caption As String = "RE7"
        Private ReadOnly _security As SecurityAccess
        Private ReadOnly _transactor As New Transactor
        Private Shared _connections As Integer

        ''' <summary>This session's connection number (named locks tell sessions apart by it).</summary>
        Friend ReadOnly ConnectionID As Integer = Process.GetCurrentProcess().Id * 1000 + Threading.Interlocked.Increment(_connections)

        Public Sub New(userName As String)
            Dim id = Host.Db.Scalar("SELECT ID FROM USERS WHERE NAME = @p0", userName)
            If id Is Nothing OrElse IsDBNull(id) Then Throw New ArgumentException("No such user: " & userName)
            _userId = CInt(id)
            _security = New SecurityAccess(_userId)
            _regRoot = "Software\HostStandIn\RE7\System" & IO.Path.GetFileNameWithoutExtension(Host.Db.Path)
        End Sub

        Public Property RegRoot As String Implements IBBSessionContext.RegRoot
            Get
                Return _regRoot
            End Get
            Set(value As String)
                _regRoot = value
            End Set
        End Property

        Public Property MsgBoxCaption As String Implements IBBSessionContext.MsgBoxCaption
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
            End Set
        End Property

        Public ReadOnly Property CurrentUserID As Integer Implements IBBSessionContext.CurrentUserID
            Get
                Return _userId
            End Get
        End Property

        Public ReadOnly Property InstalledCountry As bbInstalledCountries Implements IBBSessionContext.InstalledCountry
            Get
                Return CType(CInt(Host.Db.Scalar("SELECT INSTALLED_COUNTRY FROM GENERAL_INFORMATION")), bbInstalledCountries)
            End Get
        End Property

        Public ReadOnly Property Security As IBBSecurityAccess Implements IBBSessionContext.Security
            Get
                Return _security
            End Get
        End Property

        Public ReadOnly Property SuperData(key As String) As Object Implements IBBSessionContext.SuperData
            Get
                Return New Eltelix.PIA.RE7.SuperData7_2.CSuperData()
            End Get
        End Property

        Public ReadOnly Property Transactor As IBBTransactor Implements IBBSessionContext.Transactor
            Get
                Return _transactor
            End Get
        End Property

        Public ReadOnly Property VersionInfo(which As BBVersionInfo) As Integer Implements IBBSessionContext.VersionInfo
            Get
                Select Case which
                    Case BBVersionInfo.eVI_MajorVersion : Return Host.MajorVersion
                    Case BBVersionInfo.eVI_MinorVersion : Return Host.MinorVersion
                    Case Else : Return Host.BuildVersion
                End Select
            End Get
        End Property

        ''' <summary>The stand-in runs on the user's own machine, never hosted.</summary>
        Public ReadOnly Property SessionEnvironment(lEnvironmentOption As EBBEnvironmentOptions) As Object Implements IBBSessionContext.SessionEnvironment, IBBSessionContext2.SessionEnvironment
            Get
                Return False
            End Get
        End Property

        ''' <summary>Creates the host class whose ProgID this is (the host's classes are this
        ''' assembly's; ProgIDs compare without case).</summary>
        Public Function CreateObjectInSameApartment(progId As String) As Object Implements IBBCOMRoomate.CreateObjectInSameApartment
            Dim t = GetType(Host).Assembly.GetTypes().First(Function(x) x.GetCustomAttributes(GetType(Runtime.InteropServices.ProgIdAttribute), False).
                Cast(Of Runtime.InteropServices.ProgIdAttribute)().Any(Function(a) a.Value.Equals(progId, StringComparison.OrdinalIgnoreCase)))
            Return Activator.CreateInstance(t)
        End Function
    End Class

    ''' <summary>The user's rights, read from USER_RIGHTS (RIGHT_ID, SUB_ID) and USERS.SUPERVISOR.</summary>
    Friend Class SecurityAccess
        Implements IBBSecurityAccess

        Private ReadOnly _userId As Integer

        Public Sub New(userId As Integer)
            _userId = userId
        End Sub

        Public Function AccessTo(rightId As Integer, subId As Integer) As Boolean Implements IBBSecurityAccess.AccessTo
            Return HasSuperVisorRights(_userId) OrElse
                CInt(Host.Db.Scalar("SELECT COUNT(*) FROM USER_RIGHTS WHERE USER_ID = @p0 AND RIGHT_ID = @p1 AND SUB_ID = @p2", _userId, rightId, subId)) > 0
        End Function

        Public Function HasSuperVisorRights(userId As Integer) As Boolean Implements IBBSecurityAccess.HasSuperVisorRights
            Return CInt(Host.Db.Scalar("SELECT COUNT(*) FROM USERS WHERE ID = @p0 AND SUPERVISOR = 1", userId)) > 0
        End Function

        Public Function AccessToActionConstituent(action As ESecurityAccessActionConstituent) As Boolean Implements IBBSecurityAccess.AccessToActionConstituent
            Return AccessTo(RightConstituentAction, action)
        End Function

        Public Function AccessToConstituent(access As ESecurityAccessConstituent) As Boolean Implements IBBSecurityAccess.AccessToConstituent
            Return AccessTo(RightConstituent, access)
        End Function

        Public Function AccessToGift(access As ESecurityAccessGift) As Boolean Implements IBBSecurityAccess.AccessToGift
            Return AccessTo(RightGift, access)
        End Function

        Public Function AccessToCodeTables(codeTable As Integer) As Boolean Implements IBBSecurityAccess.AccessToCodeTables
            Return AccessTo(RightCodeTables, codeTable)
        End Function

        ''' <summary>The RIGHT_ID under which each kind of right is kept; SUB_ID holds the detail.</summary>
        Friend Const RightConstituent As Integer = 1, RightConstituentAction As Integer = 2, RightGift As Integer = 3, RightCodeTables As Integer = 4
    End Class

    ''' <summary>Nested host transactions over the database's own (BeginTrans/Commit/Rollback).</summary>
    Friend Class Transactor
        Implements IBBTransactor

        Private ReadOnly _names As New List(Of String)

        Public Sub BeginTrans(name As String) Implements IBBTransactor.BeginTrans
            Host.Db.BeginTransaction()
            _names.Add(name)
        End Sub

        Public Sub Commit() Implements IBBTransactor.Commit
            Host.Db.Commit()
            _names.RemoveAt(_names.Count - 1)
        End Sub

        Public Sub Rollback() Implements IBBTransactor.Rollback
            Host.Db.Rollback()
            _names.RemoveAt(_names.Count - 1)
        End Sub

        Public ReadOnly Property TranCount As Integer Implements IBBTransactor.TranCount
            Get
                Return Host.Db.TranCount
            End Get
        End Property

        Public ReadOnly Property DescriptionChain As String Implements IBBTransactor.DescriptionChain
            Get
                Return String.Join("\", _names)
            End Get
        End Property
    End Class
End Namespace
