Imports System.Data.SqlClient
Imports Eltelix.PIA.RE7.BBInterfaces
Imports HostDb = HostDatabase

''' <summary>
''' SQL access to the host's database for the plug-in's own tables and queries. One connection is
''' held between OpenConnection and CloseConnection; the Execute helpers open their own when asked
''' not to use it.
''' </summary>
Public Class REDataBaseAccess

    Public Enum EConnectionType
        User
        Full
    End Enum

    Private ReadOnly _sc As IBBSessionContext
    Private _connection As SqlConnection

    Public Sub New(ByVal sc As IBBSessionContext)
        _sc = sc
    End Sub

    Public Sub New(ByVal sc As IBBSessionContext, ByVal regRoot As String)
        Me.New(sc)
    End Sub

    Public ReadOnly Property Schema As String
        Get
            Return "dbo"
        End Get
    End Property

    ''' <summary>The connection opened by OpenConnection (Nothing before).</summary>
    Public ReadOnly Property SQLConnection As SqlConnection
        Get
            Return _connection
        End Get
    End Property

    ''' <summary>The host session's database; the host keeps it open for the session.</summary>
    Private Shared Function ConnectionString() As String
        Return HostDb.Database.Current.ConnectionString
    End Function

    Public Sub OpenConnection(ByVal connectionType As EConnectionType)
        If _connection Is Nothing OrElse _connection.State <> ConnectionState.Open Then
            _connection = OpenSqlConnection()
        End If
    End Sub

    ''' <summary>A new open connection, owned by the caller.</summary>
    Public Function OpenSqlConnection() As SqlConnection
        Dim connection As New SqlConnection(ConnectionString())
        connection.Open()
        Return connection
    End Function

    Public Sub CloseConnection()
        If _connection IsNot Nothing Then
            _connection.Dispose()
            _connection = Nothing
        End If
    End Sub

    Public Function CreateSqlCommand(ByVal sql As String) As SqlCommand
        Return New SqlCommand(sql, _connection)
    End Function

    Public Function ExecuteNonQuery(ByVal sql As String, ByVal useOpenConnection As Boolean, ByVal timeout As Integer) As Integer
        Return Run(useOpenConnection, Function(c) New SqlCommand(sql, c) With {.CommandTimeout = timeout}.ExecuteNonQuery())
    End Function

    Public Function ExecuteScalar(ByVal sql As String, Optional ByVal useOpenConnection As Boolean = False) As Object
        Return Run(useOpenConnection, Function(c) New SqlCommand(sql, c).ExecuteScalar())
    End Function

    Public Function ExecuteDataset(ByVal sql As String, ByVal useOpenConnection As Boolean) As DataSet
        Return Run(useOpenConnection, Function(c)
                                          Dim ds As New DataSet
                                          Using adapter As New SqlDataAdapter(New SqlCommand(sql, c))
                                              adapter.Fill(ds)
                                          End Using
                                          Return ds
                                      End Function)
    End Function

    Private Function Run(Of T)(ByVal useOpenConnection As Boolean, ByVal work As Func(Of SqlConnection, T)) As T
        If useOpenConnection AndAlso _connection IsNot Nothing Then Return work(_connection)
        Using connection As SqlConnection = OpenSqlConnection()
            Return work(connection)
        End Using
    End Function

End Class
