' Stand-in for the host's SQL Server database (part of the host stand-in, see the README).
' One SQLite file holds the host's tables and the plug-in's own. The host stand-in calls it
' directly; the code's own SqlClient connections reach it through a small TDS listener on
' 127.0.0.1 (ConnectionString). T-SQL is translated to SQLite in one place.
Namespace HostDatabase
    Public NotInheritable Class Database
        Private Shared _current As Database

        ''' <summary>The database that Open last opened.</summary>
        Public Shared ReadOnly Property Current As Database
            Get
                Return _current
            End Get
        End Property

        ''' <summary>Opens (creating when missing) the SQLite file at path and makes it Current.</summary>
        Public Shared Function Open(path As String) As Database
            Throw New NotImplementedException()
        End Function

        Public ReadOnly Property Path As String

        ''' <summary>A SqlClient connection string that reaches this database through the TDS listener.</summary>
        Public ReadOnly Property ConnectionString As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        ''' <summary>Runs one or more statements; parameters are @p0, @p1, ... Returns the rows affected.</summary>
        Public Function Execute(sql As String, ParamArray parameters() As Object) As Integer
            Throw New NotImplementedException()
        End Function

        Public Function Query(sql As String, ParamArray parameters() As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Scalar(sql As String, ParamArray parameters() As Object) As Object
            Throw New NotImplementedException()
        End Function

        ''' <summary>Runs a script of many statements (GO lines separate batches).</summary>
        Public Sub RunScript(script As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub BeginTransaction()
            Throw New NotImplementedException()
        End Sub

        Public Sub Commit()
            Throw New NotImplementedException()
        End Sub

        Public Sub Rollback()
            Throw New NotImplementedException()
        End Sub

        Public ReadOnly Property TranCount As Integer

        Public Sub Close()
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
