Option Explicit On
Option Strict On

Namespace Connections


	''' <summary>
	''' Serializable holder for SQL connection settings. A new instance uses SQL authentication with
	''' pooling on.
	''' </summary>
	<Serializable()> _
	Public Class ConnectionProps
		Implements ICloneable

		' Property Variables
		Private _ServerName As String
		Private _UseIntegratedLogin As Boolean = False
		Private _UserName As String
		Private _Password As String
		Private _DatabaseName As String

		''' <summary>
		''' Pooling defaults to True. ConnectionReset and UseIntegratedLogin default to False.
		''' </summary>
		Private _Pooling As Boolean = True
		Private _ConnectionReset As Boolean

		' Implementing ICloneable allows the isolation of clonable internals, 
		'	and the option to not allow potential descendents to be clonanble.
		Private _ApplicationName As String


		''' <summary>Gets or sets SQL server name.</summary>
		''' <value>SQL server name.</value>
		Public Property ServerName() As String
			Get
				Return Me._ServerName
			End Get
			Set(ByVal Value As String)
				Me._ServerName = Value
			End Set
		End Property

		''' <summary>Gets or sets SQL account username.</summary>
		''' <value>SQL account username.</value>
		Public Property UserName() As String
			Get
				Return Me._UserName
			End Get
			Set(ByVal Value As String)
				Me._UserName = Value
			End Set
		End Property

		''' <summary>Gets or sets SQL account password.</summary>
		''' <value>SQL account password.</value>
		Public Property Password() As String
			Get
				Return Me._Password
			End Get
			Set(ByVal Value As String)
				Me._Password = Value
			End Set
		End Property

		''' <summary>Gets or sets default database name.</summary>
		''' <value>Name of default database.</value>
		Public Property DatabaseName() As String
			Get
				Return Me._DatabaseName
			End Get
			Set(ByVal Value As String)
				Me._DatabaseName = Value
			End Set
		End Property

		Public Property ApplicationName() As String
			Get
				Return Me._ApplicationName
			End Get
			Set(ByVal Value As String)
				Me._ApplicationName = Value
			End Set
		End Property

		''' <summary>Gets or sets connection type.</summary>
		''' <value>True: Use Windows Authentication. False: Use SQL Authentication.</value>
		Public Property UseIntegratedLogin() As Boolean
			Get
				Return Me._UseIntegratedLogin
			End Get
			Set(ByVal Value As Boolean)
				Me._UseIntegratedLogin = Value
			End Set
		End Property

		Public Property Pooling() As Boolean
			Get
				Return _Pooling
			End Get
			Set(ByVal Value As Boolean)
				_Pooling = Value
			End Set
		End Property

		Public Property ConnectionReset() As Boolean
			Get
				Return _ConnectionReset
			End Get
			Set(ByVal Value As Boolean)
				_ConnectionReset = Value
			End Set
		End Property

		''' <summary>
		''' Typed clone. The copy is a MemberwiseClone of the runtime type, so a subclass instance
		''' clones as that subclass. Every field here is a String or a Boolean, so the copy can be
		''' changed without touching the source.
		''' </summary>
		Public Overridable Function Clone() As ConnectionProps
			Return CType(nClone(), ConnectionProps)
		End Function

		''' <summary>
		''' Shared by the typed Clone and the ICloneable implementation so both return the same kind
		''' of copy.
		''' </summary>
		Protected Function nClone() As Object
			Return MyBase.MemberwiseClone
		End Function

		''' <summary>
		''' Kept private so the public Clone can return ConnectionProps instead of Object.
		''' </summary>
		Private Function System_ICloneable_Clone() As Object Implements System.ICloneable.Clone
			Return Me.nClone()
		End Function

		''' <summary>Designated constructor. Sets all class variables to defaults.</summary>
		''' <param name="serverName">Name of SQL Server</param>
		''' <param name="databaseName">Name of default SQL database</param>
		''' <param name="userName">SQL account username</param>
		''' <param name="passWord">SQL account password</param>
		''' <remarks>
		''' The purpose of this constructor is to allow a consumer to 
		''' instantaite and set all class variables in one statement:
		''' [CODE]
		''' Dim props As ConnectionProps = _
		''' New ConnectionProps(<servername>,<database>,<username>, <password>)
		''' [/CODE]
		''' </remarks>
		Public Sub New(ByVal serverName As String, ByVal databaseName As String, ByVal userName As String, ByVal passWord As String)
			' UseIntegratedLogin stays False and Pooling stays True, as with the default
			' constructor.
			Me._ServerName = serverName
			Me._DatabaseName = databaseName
			Me._UserName = userName
			Me._Password = passWord
		End Sub

		''' <summary>Default constructor. Sets Use Intergated Login property to False.</summary>
		''' <remarks>A SQL login requires a UserName and password. An error may be thrown if <see cref="UseIntegratedLogin">UseIntegrateLogin</see>
		''' is set to False and <see cref="UserName">UserName</see> and <see cref="Password">Password</see>
		''' are not supplied.
		''' </remarks>
		Public Sub New()
		End Sub

		''' <summary>
		''' Built again on every read, so later property changes show up in the returned string.
		''' </summary>
		Public Overridable ReadOnly Property SQLConnectionString() As String
			Get
				Return New MSSQL.SQLConnectionString(Me).ToString
			End Get
		End Property
	End Class
End Namespace
