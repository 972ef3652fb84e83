' Stand-in for the online service adapter's REDataBaseAccess: runs the plug-in's own T-SQL, as given, on the
' host's database through SqlClient (HostDatabase.Database.Current.ConnectionString, the host database's
' TDS listener on 127.0.0.1).
Imports System.Data.SqlClient

Namespace Eltelix.WebServices.Adapter.RE

    Public Class REDataBaseAccess
        Public Enum EConnectionType
            Full
            User
        End Enum

        Private _connection As SqlConnection

        Public Sub New(sessionContext As Object, Optional regRoot As String = Nothing)
        End Sub

        Public ReadOnly Property Schema As String = "dbo"

        ''' <summary>The connection OpenConnection opened (Nothing before).</summary>
        Public ReadOnly Property SQLConnection As SqlConnection
            Get
                Return _connection
            End Get
        End Property

        Public Sub OpenConnection(connectionType As EConnectionType)
            CloseConnection()
            _connection = OpenSqlConnection()
        End Sub

        Public Sub CloseConnection()
            If _connection IsNot Nothing Then _connection.Dispose()
            _connection = Nothing
        End Sub

        ''' <summary>A new open connection that the caller owns.</summary>
        Public Function OpenSqlConnection() As SqlConnection
            Dim conn As New SqlConnection(HostDatabase.Database.Current.ConnectionString)
            conn.Open()
            Return conn
        End Function

        ''' <summary>A command on the connection OpenConnection opened.</summary>
        Public Function CreateSqlCommand(sql As String) As SqlCommand
            Return New SqlCommand(sql, _connection)
        End Function

        Public Function ExecuteScalar(sql As String, Optional useOpenConnection As Boolean = False) As Object
            Return Run(sql, useOpenConnection, 30, Function(cmd) cmd.ExecuteScalar())
        End Function

        ''' <summary>useOpenConnection: run on the connection OpenConnection opened, else on a connection of its own.</summary>
        Public Function ExecuteNonQuery(sql As String, useOpenConnection As Boolean, timeout As Integer) As Integer
            Return CInt(Run(sql, useOpenConnection, timeout, Function(cmd) cmd.ExecuteNonQuery()))
        End Function

        Public Function ExecuteDataset(sql As String, useOpenConnection As Boolean) As DataSet
            Return CType(Run(sql, useOpenConnection, 30, Function(cmd)
                                                              Dim ds As New DataSet()
                                                              Using da As New SqlDataAdapter(cmd)
                                                                  da.Fill(ds)
                                                              End Using
                                                              Return ds
                                                          End Function), DataSet)
        End Function

        Private Function Run(sql As String, useOpenConnection As Boolean, timeout As Integer, work As Func(Of SqlCommand, Object)) As Object
            Dim own As SqlConnection = If(useOpenConnection AndAlso _connection IsNot Nothing, Nothing, OpenSqlConnection())
            Try
                Using cmd As New SqlCommand(sql, If(own, _connection))
                    cmd.CommandTimeout = timeout
                    Return work(cmd)
                End Using
            Finally
                If own IsNot Nothing Then own.Dispose()
            End Try
        End Function
    End Class

End Namespace
