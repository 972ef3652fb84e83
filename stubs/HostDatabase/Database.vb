' Stand-in for the host's SQL Server database (part of the host stand-in, see the README).
' One SQLite file holds the host's tables and the plug-in's own. The host stand-in calls it
' directly; the code's own SqlClient connections reach it through a small TDS listener on
' 127.0.0.1 (ConnectionString). T-SQL is translated to SQLite in one place.
Imports System.Globalization
Imports Mono.Data.Sqlite

Namespace HostDatabase
    Public NotInheritable Class Database
        Private Shared _current As Database
        Private ReadOnly _conn As SqliteConnection
        ''' <summary>All access to the one SQLite connection goes through this lock.</summary>
        Friend ReadOnly Lock As New Object()
        Private ReadOnly _direct As New Session(1)
        Private _sessionIds As Integer = 50
        Private _tds As TdsServer
        Private _textColumns As HashSet(Of String)
        Private ReadOnly _procs As New Dictionary(Of String, ProcDef)(StringComparer.OrdinalIgnoreCase)

        ' Stored procedures are kept as text; sys.* and INFORMATION_SCHEMA are views over sqlite_master.
        Private Const Setup As String = "PRAGMA synchronous = OFF; PRAGMA busy_timeout = 5000;
CREATE TABLE IF NOT EXISTS __procs (name TEXT PRIMARY KEY COLLATE NOCASE, definition TEXT);
CREATE TEMP VIEW sys_objects AS
 SELECT rowid AS object_id, name COLLATE NOCASE AS name, CASE type WHEN 'view' THEN 'V' ELSE 'U' END AS type,
  CASE type WHEN 'view' THEN 'VIEW' ELSE 'USER_TABLE' END AS type_desc, 1 AS schema_id, 0 AS parent_object_id
  FROM main.sqlite_master WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite%' AND name <> '__procs'
 UNION ALL SELECT 1000000 + rowid, name COLLATE NOCASE, 'U', 'USER_TABLE', 1, 0 FROM sqlite_temp_master WHERE type = 'table'
 UNION ALL SELECT 2000000 + rowid, name COLLATE NOCASE, 'P', 'SQL_STORED_PROCEDURE', 1, 0 FROM main.__procs;
CREATE TEMP VIEW sysobjects AS SELECT object_id AS id, name, type AS xtype, type, 1 AS uid, 0 AS parent_obj FROM sys_objects;
CREATE TEMP VIEW sys_tables AS SELECT * FROM sys_objects WHERE type = 'U';
CREATE TEMP VIEW sys_views AS SELECT * FROM sys_objects WHERE type = 'V';
CREATE TEMP VIEW sys_procedures AS SELECT * FROM sys_objects WHERE type = 'P';
CREATE TEMP VIEW sys_schemas AS SELECT 1 AS schema_id, 'dbo' AS name;
CREATE TEMP VIEW sys_columns AS SELECT o.object_id, p.name COLLATE NOCASE AS name, p.cid + 1 AS column_id, p.type AS type_name,
  1 - p.""notnull"" AS is_nullable FROM sys_objects o JOIN pragma_table_info(o.name) p WHERE o.type IN ('U', 'V');
CREATE TEMP VIEW sys_indexes AS SELECT o.object_id, m.name COLLATE NOCASE AS name, 2 AS index_id
  FROM main.sqlite_master m JOIN sys_objects o ON o.name = m.tbl_name WHERE m.type = 'index';
CREATE TEMP VIEW information_schema_tables AS SELECT 'RE7' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, name AS TABLE_NAME,
  CASE type WHEN 'V' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM sys_objects WHERE type IN ('U', 'V');
CREATE TEMP VIEW information_schema_columns AS SELECT 'RE7' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, o.name AS TABLE_NAME,
  p.name COLLATE NOCASE AS COLUMN_NAME, p.cid + 1 AS ORDINAL_POSITION, p.dflt_value AS COLUMN_DEFAULT,
  CASE WHEN p.""notnull"" THEN 'NO' ELSE 'YES' END AS IS_NULLABLE,
  lower(CASE WHEN instr(p.type, '(') > 0 THEN substr(p.type, 1, instr(p.type, '(') - 1) ELSE p.type END) AS DATA_TYPE
  FROM sys_objects o JOIN pragma_table_info(o.name) p WHERE o.type IN ('U', 'V');
CREATE TEMP VIEW information_schema_routines AS SELECT 'dbo' AS ROUTINE_SCHEMA, name AS ROUTINE_NAME, 'PROCEDURE' AS ROUTINE_TYPE
  FROM sys_objects WHERE type = 'P';"

        ''' <summary>The database that Open last opened.</summary>
        Public Shared ReadOnly Property Current As Database
            Get
                Return _current
            End Get
        End Property

        ''' <summary>Opens (creating when missing) the SQLite file at path and makes it Current.</summary>
        Public Shared Function Open(path As String) As Database
            _current = New Database(path)
            Return _current
        End Function

        Private Sub New(path As String)
            _Path = path
            _conn = New SqliteConnection("Data Source=" & path)
            _conn.Open()
            Exec(Setup)
        End Sub

        Public ReadOnly Property Path As String

        ''' <summary>A SqlClient connection string that reaches this database through the TDS listener.</summary>
        Public ReadOnly Property ConnectionString As String
            Get
                SyncLock Lock
                    If _tds Is Nothing Then _tds = New TdsServer(Me)
                End SyncLock
                Return "Data Source=127.0.0.1," & _tds.Port & ";Initial Catalog=RE7;User ID=sa;Password=x;Encrypt=false;Pooling=true"
            End Get
        End Property

        ''' <summary>Runs one or more statements; parameters are @p0, @p1, ... Returns the rows affected.</summary>
        Public Function Execute(sql As String, ParamArray parameters() As Object) As Integer
            Dim n = -1
            For Each r In Run(sql, parameters)
                If r.Count >= 0 Then n = Math.Max(n, 0) + r.Count
            Next
            Return n
        End Function

        Public Function Query(sql As String, ParamArray parameters() As Object) As DataTable
            Dim r = Run(sql, parameters).FirstOrDefault(Function(x) x.Columns IsNot Nothing)
            Return If(r Is Nothing, New DataTable(), r.ToDataTable())
        End Function

        Public Function Scalar(sql As String, ParamArray parameters() As Object) As Object
            Dim r = Run(sql, parameters).FirstOrDefault(Function(x) x.Columns IsNot Nothing)
            Return If(r Is Nothing OrElse r.Rows.Count = 0, Nothing, r.Rows(0)(0))
        End Function

        ''' <summary>Runs a script of many statements (GO lines separate batches).</summary>
        Public Sub RunScript(script As String)
            Run(script, Nothing)
        End Sub

        Private Function Run(sql As String, parameters() As Object) As List(Of Result)
            SyncLock Lock
                Dim sc As New Scope(Me, _direct)
                For k = 0 To If(parameters Is Nothing, 0, parameters.Length) - 1
                    sc.Vars("p" & k) = If(parameters(k), DBNull.Value)
                Next
                Dim b As New Batch(Me, _direct)
                b.Run(sql, sc)
                Return b.Results
            End SyncLock
        End Function

        Public Sub BeginTransaction()
            SyncLock Lock
                TranBegin(_direct)
            End SyncLock
        End Sub

        Public Sub Commit()
            SyncLock Lock
                TranCommit(_direct)
            End SyncLock
        End Sub

        ''' <summary>Undoes the innermost open transaction level.</summary>
        Public Sub Rollback()
            SyncLock Lock
                TranRollback(_direct, 1)
            End SyncLock
        End Sub

        ''' <summary>Open transaction levels, nested ones (savepoints) included.</summary>
        Public ReadOnly Property TranCount As Integer

        Public Sub Close()
            SyncLock Lock
                If _tds IsNot Nothing Then _tds.Stop()
                _conn.Close()
                If _current Is Me Then _current = Nothing
            End SyncLock
        End Sub

#Region "Transactions (the first level is BEGIN/COMMIT, nested ones are savepoints)"
        Friend Sub TranBegin(s As Session)
            ' SQL Server gives each connection its own transaction. Here every session runs on the
            ' one SQLite connection and _TranCount is shared, so a transaction begun by one
            ' session also holds every other session's statements until it ends, and its levels
            ' nest with theirs.
            Exec(If(_TranCount = 0, "BEGIN", "SAVEPOINT t" & _TranCount))
            _TranCount += 1
            s.TranDepth += 1
        End Sub

        Friend Sub TranCommit(s As Session)
            If s.TranDepth = 0 Then Throw New SqlError("The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
            _TranCount -= 1
            s.TranDepth -= 1
            s.LastRollback = False
            Exec(If(_TranCount = 0, "COMMIT", "RELEASE t" & _TranCount))
            If s.TranDepth = 0 Then s.Savepoints.Clear()
        End Sub

        ''' <summary>Undoes the session's innermost levels (T-SQL's ROLLBACK undoes all of them).</summary>
        Friend Sub TranRollback(s As Session, levels As Integer)
            If s.TranDepth = 0 Then Throw New SqlError("The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
            For k = 1 To Math.Min(levels, s.TranDepth)
                _TranCount -= 1
                s.TranDepth -= 1
                Exec(If(_TranCount = 0, "ROLLBACK", "ROLLBACK TO t" & _TranCount & "; RELEASE t" & _TranCount))
            Next
            s.LastRollback = True
            If s.TranDepth = 0 Then s.Savepoints.Clear()
            _procs.Clear()
            _textColumns = Nothing
        End Sub

        Friend Sub Savepoint(s As Session, name As String)
            If s.TranDepth = 0 Then Throw New SqlError("Cannot perform a savepoint: no transaction is active.")
            Exec("SAVEPOINT " & QuoteId(name))
            s.Savepoints.Add(name)
        End Sub

        Friend Sub RollbackTo(name As String)
            Exec("ROLLBACK TO " & QuoteId(name))
        End Sub
#End Region

#Region "Sessions"
        Friend Function NewSession() As Session
            SyncLock Lock
                _sessionIds += 1
                Return New Session(_sessionIds)
            End SyncLock
        End Function

        ''' <summary>What ends with a connection: its open transaction and temp tables.</summary>
        Friend Sub ResetSession(s As Session, keepTransaction As Boolean)
            If s.TranDepth > 0 AndAlso Not keepTransaction AndAlso _conn.State = ConnectionState.Open Then TranRollback(s, s.TranDepth)
            For Each t In s.TempTables
                Exec("DROP TABLE IF EXISTS temp." & QuoteId(t))
            Next
            s.TempTables.Clear()
            s.NoCount = False
            s.FmtOnly = False
        End Sub
#End Region

#Region "SQLite access (lock held)"
        Private Function Command(sql As String, sc As Scope, names As IEnumerable(Of String)) As SqliteCommand
            Dim cmd = _conn.CreateCommand()
            cmd.CommandText = sql
            For Each n In names
                cmd.Parameters.Add(New SqliteParameter("@" & n, BindValue(sc.Vars(n))))
            Next
            Return cmd
        End Function

        ''' <summary>How a .NET value is kept in SQLite: dates as 'yyyy-MM-dd HH:mm:ss.fff', bits as 1/0, GUIDs as text.</summary>
        Friend Shared Function BindValue(v As Object) As Object
            If v Is Nothing OrElse v Is DBNull.Value Then Return DBNull.Value
            If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
            If TypeOf v Is Date OrElse TypeOf v Is Guid Then Return Result.Text(v)
            ' The offset is dropped and the moment is stored as local time, where SQL Server's
            ' datetimeoffset keeps the offset.
            If TypeOf v Is DateTimeOffset Then Return Result.Text(CType(v, DateTimeOffset).LocalDateTime)
            ' Decimals are kept as doubles, so they lose their exactness (0.1 becomes the nearest
            ' binary fraction), where SQL Server stores decimal and money values exactly.
            If TypeOf v Is Decimal OrElse TypeOf v Is Single Then Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
            If TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse TypeOf v Is UInteger Then Return Convert.ToInt64(v)
            If TypeOf v Is TimeSpan OrElse TypeOf v Is Char OrElse v.GetType().IsEnum Then Return If(v.GetType().IsEnum, CObj(Convert.ToInt64(v)), v.ToString())
            Return v
        End Function

        Private Shared Function Clean(ex As SqliteException) As SqlError
            Dim lines = ex.Message.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Return New SqlError(lines(lines.Length - 1))
        End Function

        Friend Function NonQuery(sql As String, sc As Scope, names As IEnumerable(Of String)) As Integer
            Using cmd = Command(sql, sc, names)
                Try
                    Return cmd.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw Clean(ex)
                End Try
            End Using
        End Function

        Friend Function ReadResult(sql As String, sc As Scope, names As IEnumerable(Of String)) As Result
            Using cmd = Command(sql, sc, names)
                Try
                    Using r = cmd.ExecuteReader()
                        Return Result.FromReader(r)
                    End Using
                Catch ex As SqliteException
                    Throw Clean(ex)
                End Try
            End Using
        End Function

        Friend Function ScalarRaw(sql As String, sc As Scope, names As IEnumerable(Of String)) As Object
            Using cmd = Command(sql, sc, names)
                Try
                    Return cmd.ExecuteScalar()
                Catch ex As SqliteException
                    Throw Clean(ex)
                End Try
            End Using
        End Function

        Private Sub Exec(sql As String, ParamArray values() As Object)
            Using cmd = _conn.CreateCommand()
                cmd.CommandText = sql
                For k = 0 To values.Length - 1
                    cmd.Parameters.Add(New SqliteParameter("@p" & k, values(k)))
                Next
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw Clean(ex)
                End Try
            End Using
        End Sub

        Friend ReadOnly Property SqliteVersion As String
            Get
                Return _conn.ServerVersion
            End Get
        End Property

        ''' <summary>True when every table column of that name has a text type (+ then joins strings).</summary>
        Friend Function IsTextColumn(name As String) As Boolean
            If _textColumns Is Nothing Then
                Dim text As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase), other As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                Using cmd = _conn.CreateCommand()
                    cmd.CommandText = "SELECT p.name, p.type FROM sys_objects o JOIN pragma_table_info(o.name) p WHERE o.type = 'U'"
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            If IsTextType(r.GetString(1)) Then text.Add(r.GetString(0)) Else other.Add(r.GetString(0))
                        End While
                    End Using
                End Using
                text.ExceptWith(other)
                _textColumns = text
            End If
            Return _textColumns.Contains(name)
        End Function

        Friend Sub SchemaChanged()
            _textColumns = Nothing
        End Sub

        ''' <summary>What SqlBulkCopy asks about its destination: one row per column.</summary>
        Friend Function TableCollations(table As String) As Result
            Dim r As New Result With {.Columns = New List(Of Column) From {
                New Column With {.Name = "colid", .Type = ColType.Int}, New Column With {.Name = "name", .Type = ColType.Text, .Size = 128},
                New Column With {.Name = "tds_collation", .Type = ColType.Binary, .Size = 5}, New Column With {.Name = "collation_name", .Type = ColType.Text, .Size = 128}}}
            Using cmd = _conn.CreateCommand()
                cmd.CommandText = "SELECT cid, name, type FROM pragma_table_info(@t)"
                cmd.Parameters.Add(New SqliteParameter("@t", table))
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        Dim text = IsTextType(rd.GetString(2))
                        ' Every text column reports SQL_Latin1_General_CP1_CI_AS with the shared
                        ' TdsServer.Collation, whatever the column is declared with. SQL Server
                        ' reports each column's own collation.
                        r.Rows.Add({CInt(rd.GetInt64(0)) + 1, rd.GetString(1), If(text, CObj(TdsServer.Collation), DBNull.Value), If(text, CObj("SQL_Latin1_General_CP1_CI_AS"), DBNull.Value)})
                    End While
                End Using
            End Using
            Return r
        End Function

        ''' <summary>Inserts the rows of a bulk load, all or none.</summary>
        Friend Function BulkInsert(table As String, cols As List(Of String), rows As List(Of Object())) As Integer
            Dim sql = "INSERT INTO " & QuoteId(table) & " (" & String.Join(", ", cols.Select(Function(c) QuoteId(c))) & ") VALUES (" & String.Join(", ", cols.Select(Function(c, k) "@b" & k)) & ")"
            Dim outer = _TranCount = 0
            Exec(If(outer, "BEGIN", "SAVEPOINT bulk"))
            Try
                Using cmd = _conn.CreateCommand()
                    cmd.CommandText = sql
                    For k = 0 To cols.Count - 1
                        cmd.Parameters.Add(New SqliteParameter("@b" & k))
                    Next
                    For Each row In rows
                        For k = 0 To cols.Count - 1
                            cmd.Parameters(k).Value = BindValue(row(k))
                        Next
                        cmd.ExecuteNonQuery()
                    Next
                End Using
                Exec(If(outer, "COMMIT", "RELEASE bulk"))
            Catch ex As SqliteException
                Exec(If(outer, "ROLLBACK", "ROLLBACK TO bulk; RELEASE bulk"))
                Throw Clean(ex)
            End Try
            Return rows.Count
        End Function
#End Region

#Region "Stored procedures"
        Friend Function GetProc(name As String) As ProcDef
            Dim p As ProcDef = Nothing
            If _procs.TryGetValue(name, p) Then Return p
            Using cmd = _conn.CreateCommand()
                cmd.CommandText = "SELECT definition FROM __procs WHERE name = @n"
                cmd.Parameters.Add(New SqliteParameter("@n", name))
                Dim def = cmd.ExecuteScalar()
                If def Is Nothing OrElse def Is DBNull.Value Then Return Nothing
                p = ProcDef.Parse(Tokenize(CStr(def)))
            End Using
            _procs(name) = p
            Return p
        End Function

        ''' <summary>CREATE / ALTER / CREATE OR ALTER PROCEDURE: the definition is kept as T-SQL.</summary>
        Friend Sub SaveProc(t As List(Of Tok))
            Dim def = ProcDef.Parse(t), exists = GetProc(def.Name) IsNot Nothing
            If t(0).Kw("CREATE") AndAlso Not t(1).Kw("OR") AndAlso exists Then Throw New SqlError("There is already an object named '" & def.Name & "' in the database.")
            If t(0).Kw("ALTER") AndAlso Not exists Then Throw New SqlError("Cannot find the object '" & def.Name & "'.")
            Dim k = 1
            While Not t(k).Kw("PROC", "PROCEDURE") : k += 1 : End While
            Exec("INSERT OR REPLACE INTO __procs (name, definition) VALUES (@p0, @p1)", def.Name, "CREATE " & ToText(t.GetRange(k, t.Count - k)))
            _procs.Remove(def.Name)
        End Sub

        Friend Sub DropProc(name As String, ifExists As Boolean)
            If GetProc(name) Is Nothing Then
                If ifExists Then Return
                Throw New SqlError("Cannot drop the procedure '" & name & "', because it does not exist.")
            End If
            Exec("DELETE FROM __procs WHERE name = @p0", name)
            _procs.Remove(name)
        End Sub
#End Region
    End Class
End Namespace
