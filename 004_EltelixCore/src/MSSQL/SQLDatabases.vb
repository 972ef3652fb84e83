' Collects SQL Server helpers for three jobs: listing the databases on a server, building a
' connection string from separate settings, and turning column type definitions into T-SQL type
' text. SQLDatabases switches the supplied connection to master and reads sysdatabases into
' SQLDBInfo values. SQLConnectionString extends the shared ConnectionString class and appends SQL
' Server keys to the base text in ToString. SQLColumnTypeDef and the serializable SQLColumnDef
' describe a column's name, type, size, default and flags.
Namespace MSSQL

    ''' <summary>
    ''' Works on a connection the caller owns and has opened. List changes that connection's current
    ''' database to master and leaves it there.
    ''' </summary>
    Public Class SQLDatabases
        Private moSQLCon As System.Data.SqlClient.SqlConnection

        Public Structure SQLDBInfo
            Public ID As Integer
            Public Name As String
            Public FileName As String
            Public FilePath As String
            Public FullPath As String
        End Structure

        Public Sub New(ByVal SqlConnection As System.Data.SqlClient.SqlConnection)
            moSQLCon = SqlConnection
        End Sub

        ''' <summary>
        ''' Returns an ArrayList of boxed SQLDBInfo values, one per row of sysdatabases. Any
        ''' exception is swallowed, so the caller gets the entries read before the failure, or an
        ''' empty list.
        ''' </summary>
        Public Function List() As System.Collections.ArrayList
            Dim moDBInfo As SQLDBInfo
            Dim moTAL As New System.Collections.ArrayList
            Dim moReader As System.Data.SqlClient.SqlDataReader = Nothing
            Try
                With moSQLCon
                    .ChangeDatabase("master")

                    Dim moCM As System.Data.SqlClient.SqlCommand
                    moCM = .CreateCommand

                    moCM.CommandText = "SELECT Name, FileName FROM sysdatabases"
                    moReader = moCM.ExecuteReader
                    While moReader.Read
                        ' Uses a fresh structure per row. Add copies the value into the list by
                        ' boxing, so later rows do not overwrite earlier entries.
                        Dim moDBInfoTmp As New SQLDBInfo
                        moDBInfo = moDBInfoTmp
                        moDBInfo.Name = moReader.GetString(0)
                        moDBInfo.FileName = moReader.GetString(1)
                        ' Keeps only the file-name part of the stored physical path, so
                        ' D:\data\sales.mdf becomes sales.mdf.
                        moDBInfo.FileName = System.IO.Path.GetFileName(moDBInfo.FileName)
                        ' GetFullPath on a bare file name resolves against this process's current
                        ' directory, not against the server's data folder.
                        moDBInfo.FullPath = System.IO.Path.GetFullPath(moDBInfo.FileName)
                        moTAL.Add(moDBInfo)
                    End While
                    ' Closed and cleared here so that the Finally block does not close it a second
                    ' time.
                    moReader.Close()
                    moReader = Nothing
                End With
            Catch
            Finally
                If Not moReader Is Nothing Then
                    moReader.Close()
                End If
            End Try

            Return moTAL
        End Function
    End Class


    ''' <summary>
    ''' Adds SQL Server settings to the base connection string. Integrated login and pooling default
    ''' to on; connection reset defaults to off.
    ''' </summary>
    Public Class SQLConnectionString
        Inherits Eltelix.Core.Connections.ConnectionString

        Private _useIntegratedLogin As Boolean = True
        Private _initialCatalog As String
        Private _applicationName As String
        Private _pooling As Boolean = True
        Private _connectionReset As Boolean

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Copies settings from a ConnectionProps object. The application name comes from the
        ''' current AppDomain, not from connProps.
        ''' </summary>
        Public Sub New(ByVal connProps As Connections.ConnectionProps)
            With Me
                .ServerName = connProps.ServerName
                .UseIntegratedLogin = connProps.UseIntegratedLogin
                .UserName = connProps.UserName
                .Password = connProps.Password
                .InitialCatalog = connProps.DatabaseName
                .ApplicationName = System.AppDomain.CurrentDomain.SetupInformation.ApplicationName
                .Pooling = connProps.Pooling
                .ConnectionReset = connProps.ConnectionReset
            End With
        End Sub

        Public Property InitialCatalog() As String
            Get
                Return _initialCatalog
            End Get
            Set(ByVal Value As String)
                _initialCatalog = Value
            End Set
        End Property

        ''' <summary>
        ''' Acts as an alias for the inherited DataSource property.
        ''' </summary>
        Public Property ServerName() As String
            Get
                Return Me.DataSource
            End Get
            Set(ByVal Value As String)
                Me.DataSource = Value
            End Set
        End Property

        Public Property Pooling() As Boolean
            Get
                Return _pooling
            End Get
            Set(ByVal Value As Boolean)
                _pooling = Value
            End Set
        End Property

        Public Property ConnectionReset() As Boolean
            Get
                Return _connectionReset
            End Get
            Set(ByVal Value As Boolean)
                _connectionReset = Value
            End Set
        End Property

        Public Property UseIntegratedLogin() As Boolean
            Get
                Return _useIntegratedLogin
            End Get
            Set(ByVal Value As Boolean)
                _useIntegratedLogin = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts from the base class's text and appends key=value; pairs. Pooling and Connection
        ''' Reset are written only when false. For example, integrated login with catalog Sales and
        ''' default flags appends integrated security=SSPI;initial catalog=Sales;Connection
        ''' Reset='false'; because _connectionReset starts False.
        ''' </summary>
        Public Overrides Function ToString() As String
            If (UseIntegratedLogin = True) Then
                ' Clears the inherited credentials on this instance itself before the base text is
                ' built. They are left out of the result and stay cleared afterwards.
                Me.Password = Nothing
                Me.UserName = Nothing
            End If

            Dim connString As New System.Text.StringBuilder(MyBase.ToString)

            If Not _applicationName Is Nothing Then
                connString.Append("Application Name=")
                connString.Append(_applicationName)
                connString.Append(";")
            End If

            If (UseIntegratedLogin = True) Then
                connString.Append("integrated security=SSPI;")
            Else
                connString.Append("integrated security='false';")
            End If

            If Not _initialCatalog Is Nothing Then
                connString.Append("initial catalog=")
                connString.Append(_initialCatalog)
                connString.Append(";")
            End If

            If Not _pooling Then
                connString.Append("Pooling='false';")
            End If


            If Not _connectionReset Then
                connString.Append("Connection Reset='false';")
            End If

            Return connString.ToString()
        End Function

        Public Property ApplicationName() As String
            Get
                Return _applicationName
            End Get
            Set(ByVal Value As String)
                _applicationName = Value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' Pairs a SqlDbType with a size; only the char, binary and variable-length types use the size.
    ''' </summary>
    <Serializable()> Public Structure SQLColumnTypeDef
        Public ColType As SqlDbType
        Public ColSize As Integer

        Public Sub New(ByVal type As SqlDbType, ByVal size As Integer)
            ColType = type
            ColSize = size
        End Sub

        ''' <summary>
        ''' Maps the type to T-SQL text. Sized types use ColSize when it is positive and 255
        ''' otherwise, so VarChar with 50 gives varchar (50) and with 0 gives varchar (255). Types
        ''' not listed also fall back to varchar (255).
        ''' </summary>
        Public Function GetSQLTypeText() As String
            Select Case ColType
                Case SqlDbType.Money
                    Return "money"

                Case SqlDbType.VarChar
                    If (ColSize > 0) Then
                        Return "varchar (" & ColSize & ")"
                    End If
                    Return "varchar (255)"

                Case SqlDbType.NVarChar
                    If (ColSize > 0) Then
                        Return "nvarchar (" & ColSize & ")"
                    End If
                    Return "nvarchar (255)"

                Case SqlDbType.Char
                    If (ColSize > 0) Then
                        Return "char (" & ColSize & ")"
                    End If
                    Return "char (255)"

                Case SqlDbType.NChar
                    If (ColSize > 0) Then
                        Return "nchar (" & ColSize & ")"
                    End If
                    Return "nchar (255)"

                Case SqlDbType.DateTime
                    Return "datetime"

                Case SqlDbType.Int
                    Return "int"

                Case SqlDbType.SmallInt
                    Return "smallint"

                Case SqlDbType.BigInt
                    Return "bigint"

                Case SqlDbType.TinyInt
                    Return "tinyint"

                Case SqlDbType.Bit
                    Return "bit"

                Case SqlDbType.UniqueIdentifier
                    Return "uniqueidentifier"

                Case SqlDbType.Float
                    Return "float"

                Case SqlDbType.Decimal
                    Return "decimal"

                Case SqlDbType.Real
                    Return "real"

                Case SqlDbType.SmallMoney
                    Return "smallmoney"

                Case SqlDbType.SmallDateTime
                    Return "smalldatetime"

                Case SqlDbType.Text
                    Return "text"

                Case SqlDbType.NText
                    Return "ntext"

                Case SqlDbType.VarBinary
                    If (ColSize > 0) Then
                        Return "varbinary (" & ColSize & ")"
                    End If
                    Return "varbinary (255)"

                Case SqlDbType.Binary
                    If (ColSize > 0) Then
                        Return "binary (" & ColSize & ")"
                    End If
                    Return "binary (255)"

                Case SqlDbType.Image
                    Return "image"

                Case SqlDbType.Variant
                    Return "sql_variant"

                Case Else
                    Return "varchar (255)"

            End Select

        End Function

    End Structure

    ''' <summary>
    ''' Describes one column: its name, type, default value and flags. It inherits
    ''' BBSerializableObject, and the protected constructor below is its deserialization path.
    ''' </summary>
    <Serializable()> Public Class SQLColumnDef
        Inherits Serialization.BBSerializableObject

        Public ColType As SQLColumnTypeDef
        Public Name As String
        Public DefaultValue As Object
        Public AllowNull As Boolean
        Public Unique As Boolean
        Public IsIdentity As Boolean
        Public IsPrimaryKey As Boolean

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Hands the serialization data straight to the base class constructor; nothing is read
        ''' from it here.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class


End Namespace
