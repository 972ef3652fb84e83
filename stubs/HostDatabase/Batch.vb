' Part of the stand-in for the host's SQL Server database (see Database.vb): runs T-SQL batches
' statement by statement on SQLite - variables, IF/ELSE, WHILE, stored procedures, transactions -
' translating each SQL statement with TSql.vb. The caller holds the database lock.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace HostDatabase

    ''' <summary>Per connection state: the direct API has one, each TDS connection its own.</summary>
    Friend Class Session
        Public ReadOnly Id As Integer
        Public TranDepth As Integer          ' transaction levels this session has open
        Public LastRollback As Boolean       ' how its last transaction ended
        Public NoCount, FmtOnly As Boolean
        Public BulkTable As String           ' target of the last "insert bulk"
        ''' <summary>
        ''' #temp tables are made in the temp schema of the one SQLite connection that every session
        ''' shares. In SQL Server, a local temporary table is seen only by its own connection; here
        ''' any session can read or drop another's. This set only names the tables to drop when the
        ''' session resets.
        ''' </summary>
        Public ReadOnly TempTables As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Savepoints As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(id As Integer)
            Me.Id = id
        End Sub
    End Class

    ''' <summary>The variables of one batch or procedure call (names without @).</summary>
    Friend Class Scope
        Public ReadOnly Db As Database, Session As Session
        Public ReadOnly Vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Types As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Tables As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) ' table variables
        Public RowCount, ReturnValue As Integer

        Public Sub New(db As Database, session As Session)
            Me.Db = db
            Me.Session = session
        End Sub

        Public Function VarIsText(name As String) As Boolean
            Dim ty As String = Nothing, v As Object = Nothing
            If Types.TryGetValue(name, ty) AndAlso ty IsNot Nothing Then Return IsTextType(ty)
            Return Vars.TryGetValue(name, v) AndAlso (TypeOf v Is String OrElse TypeOf v Is Guid)
        End Function

        Public Function IsTextColumn(name As String) As Boolean
            Return Db.IsTextColumn(name)
        End Function

        Public Function TypeOfVar(name As String) As String
            Dim ty As String = Nothing
            Types.TryGetValue(name, ty)
            Return ty
        End Function
    End Class

    ''' <summary>An argument of a procedure call (EXEC text or RPC).</summary>
    Friend Class Arg
        Public Name As String        ' without @; Nothing when positional
        Public Value As Object
        Public IsOutput, IsDefault As Boolean
        Public OutVar As String      ' EXEC ... @x OUTPUT: the caller's variable
    End Class

    Friend Class ProcParam
        Public Name, Type As String, [Default] As List(Of Tok), IsOutput As Boolean
    End Class

    ''' <summary>A stored procedure: CREATE PROC name @p type [= default] [OUTPUT], ... AS body.</summary>
    Friend Class ProcDef
        Public Name As String, Body As Stmt
        Public ReadOnly Params As New List(Of ProcParam)

        Public Shared Function Parse(t As List(Of Tok)) As ProcDef
            Dim i = 1
            If t(i).Kw("OR") Then i += 2
            i += 1
            Dim e = ChainEnd(t, i)
            Dim p As New ProcDef With {.Name = t(e - 1).Text}
            i = e
            If t(i).Kw(";") Then i += 2 ' ;1
            Dim paren = t(i).Kw("(")
            If paren Then i += 1
            While i < t.Count AndAlso t(i).Kind = TK.Var
                Dim pp As New ProcParam With {.Name = t(i).Text}
                i += 1
                If t(i).Kw("AS") Then i += 1
                Dim ts = i
                i = ParamEnd(t, i)
                pp.Type = String.Concat(t.GetRange(ts, i - ts).Select(Function(x) x.Text))
                If t(i).Kw("=") Then
                    Dim ds = i + 1
                    i = ParamEnd(t, ds)
                    pp.Default = t.GetRange(ds, i - ds)
                End If
                While t(i).Kw("OUTPUT", "OUT", "READONLY", "VARYING")
                    If t(i).Kw("OUTPUT", "OUT") Then pp.IsOutput = True
                    i += 1
                End While
                p.Params.Add(pp)
                If t(i).Kw(",") Then i += 1
            End While
            If paren AndAlso t(i).Kw(")") Then i += 1
            If t(i).Kw("WITH") Then ' WITH RECOMPILE / EXECUTE AS OWNER ...
                Do
                    i += 1
                Loop Until t(i).Kw("AS") AndAlso Not t(i - 1).Kw("EXECUTE", "EXEC")
            End If
            If Not t(i).Kw("AS") Then Throw New SqlError("Incorrect syntax near '" & t(i).Text & "'.")
            p.Body = New Stmt With {.Kind = "BLOCK"}
            p.Body.Parts.AddRange(TSql.Parse(t.GetRange(i + 1, t.Count - i - 1)))
            Return p
        End Function

        Private Shared Function ParamEnd(t As List(Of Tok), i As Integer) As Integer
            Dim depth = 0
            While i < t.Count
                If t(i).Kw("(") Then depth += 1
                If t(i).Kw(")") Then
                    If depth = 0 Then Exit While
                    depth -= 1
                End If
                If depth = 0 AndAlso t(i).Kw(",", "=", "OUTPUT", "OUT", "READONLY", "VARYING", "AS") Then Exit While
                i += 1
            End While
            Return i
        End Function
    End Class

    ''' <summary>Runs T-SQL; what the statements return is collected in Results.</summary>
    Friend Class Batch
        Private ReadOnly _db As Database, _s As Session
        Public ReadOnly Results As New List(Of Result)

        Public Sub New(db As Database, s As Session)
            _db = db
            _s = s
        End Sub

        ''' <summary>Runs a batch (lines reading GO split it further) with the variables of sc.</summary>
        Public Sub Run(sql As String, sc As Scope)
            ' SQL Server itself rejects GO, which only client tools such as sqlcmd treat as a
            ' batch separator. Here a line holding nothing but GO splits the text, but a count
            ' after it (GO 5) is not recognised as a separator.
            For Each part In Regex.Split(sql, "^[ \t]*GO[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                Try
                    For Each st In Parse(Tokenize(part))
                        If Not Exec(st, sc) Then Exit For
                    Next
                Finally
                    DropTableVars(sc)
                End Try
            Next
        End Sub

        ' False once RETURN has run.
        Private Function Exec(st As Stmt, sc As Scope) As Boolean
            Select Case st.Kind
                Case "BLOCK"
                    For Each p In st.Parts
                        If Not Exec(p, sc) Then Return False
                    Next
                Case "IF"
                    If Truth(st.Toks, sc) Then Return Exec(st.Parts(0), sc)
                    If st.Parts.Count > 1 Then Return Exec(st.Parts(1), sc)
                Case "WHILE"
                    While Truth(st.Toks, sc)
                        If Not Exec(st.Parts(0), sc) Then Return False
                    End While
                Case Else
                    Return Simple(st.Toks, sc)
            End Select
            Return True
        End Function

        Private Function Simple(t As List(Of Tok), sc As Scope) As Boolean
            Select Case t(0).Text.ToUpperInvariant()
                Case "DECLARE" : DeclareVars(t, sc)
                Case "SET" : SetStmt(t, sc)
                Case "SELECT"
                    Dim k = 1
                    If t(k).Kw("TOP") Then k = If(t(k + 1).Kw("("), Match(t, k + 1) + 1, k + 2)
                    If k + 1 < t.Count AndAlso t(k).Kind = TK.Var AndAlso t(k + 1).Kw("=") Then AssignSelect(t, k, sc) Else Sql(t, sc)
                Case "EXEC", "EXECUTE" : ExecStmt(t, sc)
                Case "CREATE", "ALTER"
                    Dim k = If(t(1).Kw("OR"), 3, 1)
                    If t(k).Kw("PROC", "PROCEDURE") Then _db.SaveProc(t) Else Sql(t, sc)
                Case "DROP"
                    If Not t(1).Kw("PROC", "PROCEDURE") Then
                        Sql(t, sc)
                    Else
                        Dim i = If(t(2).Kw("IF"), 4, 2)
                        For Each it In SplitCommas(t, i, t.Count)
                            _db.DropProc(t(ChainEnd(t, it(0)) - 1).Text, i = 4)
                        Next
                    End If
                Case "BEGIN" : _db.TranBegin(_s)
                Case "COMMIT" : _db.TranCommit(_s)
                Case "ROLLBACK"
                    If t.Count > 2 AndAlso _s.Savepoints.Contains(t(2).Text) Then _db.RollbackTo(t(2).Text) Else _db.TranRollback(_s, _s.TranDepth)
                Case "SAVE" : _db.Savepoint(_s, t(2).Text)
                Case "RETURN"
                    sc.ReturnValue = If(t.Count > 1, CInt(Eval(t, 1, t.Count, sc)), 0)
                    Return False
                Case "RAISERROR", "THROW"
                    Dim args = SplitCommas(t, If(t(1).Kw("("), 2, 1), If(t(1).Kw("("), Match(t, 1), t.Count))
                    ' The substitution arguments of RAISERROR are never applied, so a placeholder
                    ' such as %d stays in the text. A message given as a number becomes the error
                    ' text itself, where SQL Server looks it up. Severities up to 10 raise
                    ' nothing, where SQL Server sends them to the client as messages.
                    Dim m = args(If(t(0).Kw("THROW"), 1, 0)), sev = If(t(0).Kw("THROW"), 16, CInt(Eval(t, args(1)(0), args(1)(1), sc)))
                    If sev > 10 Then Throw New SqlError(Convert.ToString(Eval(t, m(0), m(1), sc), CultureInfo.InvariantCulture))
                ' These statements are accepted and skipped, where SQL Server carries each of them
                ' out. PRINT sends no message, GRANT, DENY and REVOKE change no permissions, and
                ' USE switches no database.
                Case "PRINT", "GRANT", "DENY", "REVOKE", "USE" ' nothing to do here
                Case "MERGE", "BREAK", "CONTINUE"
                    ' SQL Server runs MERGE, BREAK and CONTINUE; here they always raise an error.
                    Throw New SqlError(t(0).Text.ToUpperInvariant() & " is not supported by the host database stand-in.")
                Case Else : Sql(t, sc)
            End Select
            Return True
        End Function

        ''' <summary>A query, DML or DDL statement: translated and run on SQLite.</summary>
        Private Sub Sql(t As List(Of Tok), sc As Scope)
            Dim tr As New Translator(sc)
            Dim text = tr.Statement(t)
            If tr.IsQuery Then
                Dim r = _db.ReadResult(text, sc, tr.Params)
                sc.RowCount = r.Rows.Count
                ' Under SET FMTONLY ON, SQL Server executes nothing and returns only column
                ' metadata. Here the statement still runs against the data, DML on the branch
                ' below included, and only the rows of a query are dropped.
                If _s.FmtOnly Then r.Rows.Clear()
                Results.Add(r)
            ElseIf text <> "" Then
                Dim n = _db.NonQuery(text, sc, tr.Params)
                Dim cmd = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, t(0).Text.ToUpperInvariant())
                If cmd >= 0 Then
                    sc.RowCount = n
                    Results.Add(New Result With {.Count = n, .Cmd = 195 + cmd})
                End If
            End If
            If tr.IsDdl Then _db.SchemaChanged()
            If tr.CreatedTemp IsNot Nothing Then _s.TempTables.Add(tr.CreatedTemp)
            If tr.DroppedTemp IsNot Nothing Then _s.TempTables.Remove(tr.DroppedTemp)
        End Sub

        ''' <summary>The value of the expression [a, b) (as SQLite gives it).</summary>
        Private Function Eval(t As List(Of Tok), a As Integer, b As Integer, sc As Scope) As Object
            Dim tr As New Translator(sc)
            Dim e = tr.Expression(t, a, b)
            Return _db.ScalarRaw("SELECT " & e, sc, tr.Params)
        End Function

        Private Function Truth(cond As List(Of Tok), sc As Scope) As Boolean
            Dim tr As New Translator(sc)
            Dim e = tr.Expression(cond, 0, cond.Count)
            Return Convert.ToInt64(_db.ScalarRaw("SELECT CASE WHEN " & e & " THEN 1 ELSE 0 END", sc, tr.Params)) = 1
        End Function

        ' DECLARE @a int [= x], @t TABLE (...): a table variable is a temp table named "@t".
        Private Sub DeclareVars(t As List(Of Tok), sc As Scope)
            For Each it In SplitCommas(t, 1, t.Count)
                Dim k = it(0), name = t(k).Text
                k += 1
                If t(k).Kw("AS") Then k += 1
                If t(k).Kw("TABLE") Then
                    Dim def As New List(Of Tok) From {New Tok(TK.Word, "CREATE"), New Tok(TK.Word, "TABLE"), New Tok(TK.Quoted, "@" & name)}
                    def.AddRange(t.GetRange(k + 1, it(1) - k - 1))
                    ' Every table variable of a name maps to the same temp table. So a procedure
                    ' declaring @t drops and replaces its caller's @t, and drops it again when it
                    ' returns. SQL Server keeps the table variables of each scope apart.
                    _db.NonQuery("DROP TABLE IF EXISTS temp." & QuoteId("@" & name), sc, {})
                    _db.NonQuery(New Translator(sc).Statement(def), sc, {})
                    sc.Tables.Add(name)
                Else
                    Dim eq = k
                    While eq < it(1) AndAlso Not t(eq).Kw("=") : eq += 1 : End While
                    sc.Types(name) = String.Concat(t.GetRange(k, eq - k).Select(Function(x) x.Text))
                    sc.Vars(name) = If(eq < it(1), Coerce(Eval(t, eq + 1, it(1), sc), sc.Types(name)), DBNull.Value)
                End If
            Next
        End Sub

        Private Sub SetStmt(t As List(Of Tok), sc As Scope)
            If t(1).Kind = TK.Var Then
                Dim name = t(1).Text, op = t(2).Text, v As Object
                If Not sc.Vars.ContainsKey(name) Then Throw New SqlError("Must declare the scalar variable ""@" & name & """.")
                If op = "=" Then
                    v = Eval(t, 3, t.Count, sc)
                Else ' SET @v += x
                    Dim e As New List(Of Tok) From {t(1), New Tok(TK.Op, op.Substring(0, 1)), New Tok(TK.Op, "(")}
                    e.AddRange(t.GetRange(3, t.Count - 3))
                    e.Add(New Tok(TK.Op, ")"))
                    v = Eval(e, 0, e.Count, sc)
                End If
                sc.Vars(name) = Coerce(v, sc.TypeOfVar(name))
                sc.RowCount = 1
            ElseIf t(1).Kw("NOCOUNT") Then
                _s.NoCount = t(2).Kw("ON")
            ElseIf t(1).Kw("FMTONLY") Then
                _s.FmtOnly = t(2).Kw("ON")
            End If ' other SET options (ANSI_NULLS, XACT_ABORT, isolation level ...) change nothing here
        End Sub

        ' SELECT @a = x, @b = y FROM ...: the last row's values go to the variables.
        Private Sub AssignSelect(t As List(Of Tok), k As Integer, sc As Scope)
            Dim f = FindTop(t, k, t.Count, "FROM")
            Dim names As New List(Of String), q = t.GetRange(0, k)
            For Each it In SplitCommas(t, k, If(f < 0, t.Count, f))
                names.Add(t(it(0)).Text)
                If names.Count > 1 Then q.Add(New Tok(TK.Op, ","))
                q.AddRange(t.GetRange(it(0) + 2, it(1) - it(0) - 2))
            Next
            If f >= 0 Then q.AddRange(t.GetRange(f, t.Count - f))
            Dim tr As New Translator(sc)
            Dim r = _db.ReadResult(tr.Statement(q), sc, tr.Params)
            sc.RowCount = r.Rows.Count
            If r.Rows.Count = 0 Then Return
            For j = 0 To names.Count - 1
                sc.Vars(names(j)) = Coerce(r.Rows(r.Rows.Count - 1)(j), sc.TypeOfVar(names(j)))
            Next
        End Sub

        ' EXEC [@rc =] proc [@p =] value [OUTPUT], ... / EXEC ('dynamic sql')
        Private Sub ExecStmt(t As List(Of Tok), sc As Scope)
            Dim i = 1, retVar As String = Nothing
            If t(i).Kind = TK.Var AndAlso i + 1 < t.Count AndAlso t(i + 1).Kw("=") Then retVar = t(i).Text : i += 2
            If t(i).Kw("(") Then
                Run(Convert.ToString(Eval(t, i + 1, Match(t, i), sc), CultureInfo.InvariantCulture), New Scope(_db, _s))
                Return
            End If
            Dim e = ChainEnd(t, i)
            Dim name = If(t(i).Kind = TK.Var, Convert.ToString(sc.Vars(t(i).Text)), t(e - 1).Text)
            Dim args As New List(Of Arg)
            For Each it In SplitCommas(t, e, t.Count)
                Dim k = it(0), b = it(1), a As New Arg()
                If t(k).Kind = TK.Var AndAlso k + 1 < b AndAlso t(k + 1).Kw("=") Then a.Name = t(k).Text : k += 2
                a.IsOutput = t(b - 1).Kw("OUTPUT", "OUT")
                If a.IsOutput Then b -= 1
                If t(k).Kw("DEFAULT") Then
                    a.IsDefault = True
                ElseIf b = k + 1 AndAlso t(k).Kind = TK.Var AndAlso sc.Vars.ContainsKey(t(k).Text) Then
                    a.Value = sc.Vars(t(k).Text)
                    If a.IsOutput Then a.OutVar = t(k).Text
                Else
                    a.Value = Eval(t, k, b, sc)
                End If
                args.Add(a)
            Next
            Dim rv = CallProc(name, args, sc)
            For Each a In args
                If a.OutVar IsNot Nothing Then sc.Vars(a.OutVar) = a.Value
            Next
            If retVar IsNot Nothing Then sc.Vars(retVar) = rv
        End Sub

        ''' <summary>Calls a stored procedure (or sp_executesql); OUTPUT arguments get their values back.</summary>
        Public Function CallProc(name As String, args As List(Of Arg), sc As Scope) As Integer
            Select Case name.ToUpperInvariant()
                Case "SP_EXECUTESQL"
                    Dim inner As New Scope(_db, _s), declared As New List(Of String)
                    If args.Count > 1 Then
                        Dim d = Tokenize(Convert.ToString(args(1).Value))
                        For Each it In SplitCommas(d, 0, d.Count)
                            Dim te = it(0) + 1
                            While te < it(1) AndAlso Not d(te).Kw("OUTPUT", "OUT", "=") : te += 1 : End While
                            inner.Types(d(it(0)).Text) = String.Concat(d.GetRange(it(0) + 1, te - it(0) - 1).Select(Function(x) x.Text))
                            inner.Vars(d(it(0)).Text) = DBNull.Value
                            declared.Add(d(it(0)).Text)
                        Next
                    End If
                    For k = 2 To args.Count - 1 ' named, or in the order declared
                        If args(k).Name Is Nothing Then args(k).Name = declared(k - 2)
                        inner.Vars(args(k).Name) = If(args(k).Value, DBNull.Value)
                    Next
                    Run(Convert.ToString(args(0).Value), inner)
                    For Each a In args.Skip(2)
                        If a.IsOutput Then a.Value = inner.Vars(a.Name)
                    Next
                    Return 0
                Case "SP_TABLECOLLATIONS_100", "SP_TABLECOLLATIONS_90", "SP_TABLECOLLATIONS"
                    Results.Add(_db.TableCollations(ObjName(Convert.ToString(args(0).Value))))
                    Return 0
            End Select
            Dim p = _db.GetProc(name)
            If p Is Nothing Then Throw New SqlError("Could not find stored procedure '" & name & "'.")
            For Each a In args
                If a.Name IsNot Nothing AndAlso Not p.Params.Any(Function(x) String.Equals(x.Name, a.Name, StringComparison.OrdinalIgnoreCase)) Then
                    Throw New SqlError("@" & a.Name & " is not a parameter for procedure " & p.Name & ".")
                End If
            Next
            If args.Count > p.Params.Count Then Throw New SqlError("Procedure or function " & p.Name & " has too many arguments specified.")
            Dim child As New Scope(_db, _s), given(p.Params.Count - 1) As Arg
            For k = 0 To p.Params.Count - 1
                Dim pp = p.Params(k)
                Dim a = args.FirstOrDefault(Function(x) String.Equals(x.Name, pp.Name, StringComparison.OrdinalIgnoreCase))
                If a Is Nothing AndAlso k < args.Count AndAlso args(k).Name Is Nothing Then a = args(k)
                given(k) = a
                child.Types(pp.Name) = pp.Type
                If a IsNot Nothing AndAlso Not a.IsDefault Then
                    child.Vars(pp.Name) = Coerce(a.Value, pp.Type)
                ElseIf pp.Default IsNot Nothing Then
                    child.Vars(pp.Name) = DBNull.Value
                    child.Vars(pp.Name) = Coerce(Eval(pp.Default, 0, pp.Default.Count, child), pp.Type)
                Else
                    Throw New SqlError("Procedure or function '" & p.Name & "' expects parameter '@" & pp.Name & "', which was not supplied.")
                End If
            Next
            Dim noCount = _s.NoCount ' SET NOCOUNT inside a procedure ends with it
            Try
                Exec(p.Body, child)
            Finally
                DropTableVars(child)
                _s.NoCount = noCount
            End Try
            For k = 0 To p.Params.Count - 1
                If p.Params(k).IsOutput AndAlso given(k) IsNot Nothing AndAlso given(k).IsOutput Then given(k).Value = child.Vars(p.Params(k).Name)
            Next
            Return child.ReturnValue
        End Function

        Private Sub DropTableVars(sc As Scope)
            For Each name In sc.Tables
                _db.NonQuery("DROP TABLE IF EXISTS temp." & QuoteId("@" & name), sc, {})
            Next
            sc.Tables.Clear()
        End Sub

        ''' <summary>A value converted to the .NET type of a declared T-SQL type (variables and parameters).</summary>
        Public Shared Function Coerce(v As Object, type As String) As Object
            If v Is Nothing OrElse v Is DBNull.Value OrElse String.IsNullOrEmpty(type) Then Return If(v, DBNull.Value)
            Dim u = type.ToUpperInvariant(), p = u.IndexOf("("c), inv = CultureInfo.InvariantCulture
            If p >= 0 Then u = u.Substring(0, p)
            Try
                Select Case u.Trim()
                    ' Every integer type becomes Int64 with no range check, so a TINYINT given 300
                    ' keeps 300 where SQL Server raises an arithmetic overflow. Convert also
                    ' rounds fractions (2.7 gives 3) where SQL Server truncates them (2).
                    Case "INT", "INTEGER", "BIGINT", "SMALLINT", "TINYINT" : Return Convert.ToInt64(If(TypeOf v Is Boolean, If(CBool(v), 1, 0), v), inv)
                    Case "BIT" : Return If(TypeOf v Is Boolean, v, Convert.ToDouble(v, inv) <> 0)
                    ' Precision and scale were cut off with the parentheses above, so DECIMAL(5,2)
                    ' keeps 1.2345 whole where SQL Server rounds it to 1.23.
                    Case "DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY" : Return Convert.ToDecimal(v, inv)
                    Case "FLOAT", "REAL" : Return Convert.ToDouble(v, inv)
                    Case "DATETIME", "DATETIME2", "SMALLDATETIME", "DATE" : Return If(TypeOf v Is Date, v, Date.Parse(Convert.ToString(v, inv), inv))
                End Select
                ' Text is never shortened to its declared length, so a VARCHAR(3) variable keeps
                ' 'abcdef' where SQL Server truncates it to 'abc'.
                If IsTextType(u) AndAlso Not TypeOf v Is String Then Return Result.Text(v)
            Catch ex As FormatException
                Throw New SqlError("Conversion failed when converting the value '" & Convert.ToString(v, inv) & "' to data type " & type & ".")
            End Try
            Return v
        End Function
    End Class
End Namespace
