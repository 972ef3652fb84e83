' Part of the stand-in for the host's SQL Server database (see Database.vb): the one place where
' T-SQL becomes SQLite. A tokenizer, a statement splitter (T-SQL needs no semicolons) and targeted
' rewrites of the idioms the code's SQL and the revision scripts use. Not a full T-SQL engine.
Imports System.Globalization
Imports System.Text

Namespace HostDatabase

    Friend Enum TK
        Word
        Quoted   ' [name] or "name" (Text without the delimiters)
        Str      ' 'text' or N'text' (Text is the value)
        Num
        Hex      ' 0x1F (Text without 0x)
        Var      ' @name (Text without @)
        SysVar   ' @@name (Text without @@)
        Temp     ' #name (Text with #)
        Op
    End Enum

    Friend Class Tok
        Public ReadOnly Kind As TK
        Public ReadOnly Text As String

        Public Sub New(kind As TK, text As String)
            Me.Kind = kind
            Me.Text = text
        End Sub

        ''' <summary>True when this is a word or operator equal (ignoring case) to one of words.</summary>
        Public Function Kw(ParamArray words() As String) As Boolean
            If Kind <> TK.Word AndAlso Kind <> TK.Op Then Return False
            For Each w In words
                If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        Public ReadOnly Property IsName As Boolean
            Get
                Return Kind = TK.Word OrElse Kind = TK.Quoted OrElse Kind = TK.Temp
            End Get
        End Property
    End Class

    ''' <summary>A parsed statement: SQL (Toks), IF/WHILE (Toks = condition, Parts = then/else or body) or BLOCK.</summary>
    Friend Class Stmt
        Public Kind As String
        Public Toks As List(Of Tok)
        Public ReadOnly Parts As New List(Of Stmt)
    End Class

    Friend Class SqlError
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Friend Module TSql
        Private ReadOnly StmtWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "SELECT", "INSERT", "UPDATE", "DELETE", "DECLARE", "SET", "IF", "BEGIN", "EXEC", "EXECUTE", "CREATE",
            "ALTER", "DROP", "RETURN", "PRINT", "MERGE", "WHILE", "TRUNCATE", "COMMIT", "ROLLBACK", "SAVE",
            "RAISERROR", "THROW", "GRANT", "DENY", "REVOKE", "USE", "BREAK", "CONTINUE"}
        Friend ReadOnly Hints As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "NOLOCK", "READUNCOMMITTED", "UPDLOCK", "ROWLOCK", "HOLDLOCK", "TABLOCK", "TABLOCKX", "PAGLOCK",
            "READPAST", "XLOCK", "NOWAIT", "SERIALIZABLE", "READCOMMITTED", "REPEATABLEREAD", "READCOMMITTEDLOCK", ","}
        Friend ReadOnly TextTypes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "CHAR", "VARCHAR", "NCHAR", "NVARCHAR", "TEXT", "NTEXT", "SYSNAME", "UNIQUEIDENTIFIER", "XML"}
        Friend Const NowLocal As String = "strftime('%Y-%m-%d %H:%M:%f','now','localtime')"
        Friend Const NewId As String = "upper(hex(randomblob(4))||'-'||hex(randomblob(2))||'-4'||substr(hex(randomblob(2)),2)||'-'||substr('89AB',1+(abs(random())%4),1)||substr(hex(randomblob(2)),2)||'-'||hex(randomblob(6)))"

#Region "Tokenizer"
        Public Function Tokenize(sql As String) As List(Of Tok)
            Dim r As New List(Of Tok), i = 0, n = sql.Length
            While i < n
                Dim c = sql(i), nx = If(i + 1 < n, sql(i + 1), ChrW(0)), st = i
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = "-"c AndAlso nx = "-"c Then
                    While i < n AndAlso sql(i) <> vbLf : i += 1 : End While
                ElseIf c = "/"c AndAlso nx = "*"c Then
                    Dim depth = 0 ' T-SQL block comments nest
                    Do
                        If i + 1 < n AndAlso sql(i) = "/"c AndAlso sql(i + 1) = "*"c Then
                            depth += 1 : i += 2
                        ElseIf i + 1 < n AndAlso sql(i) = "*"c AndAlso sql(i + 1) = "/"c Then
                            depth -= 1 : i += 2
                        Else
                            i += 1
                        End If
                    Loop While depth > 0 AndAlso i < n
                ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso nx = "'"c) Then
                    If c <> "'"c Then i += 1
                    r.Add(New Tok(TK.Str, ReadQuoted(sql, i, "'"c)))
                ElseIf c = "["c Then
                    r.Add(New Tok(TK.Quoted, ReadQuoted(sql, i, "]"c)))
                ElseIf c = """"c Then
                    r.Add(New Tok(TK.Quoted, ReadQuoted(sql, i, """"c)))
                ElseIf c = "0"c AndAlso (nx = "x"c OrElse nx = "X"c) Then
                    i += 2
                    While i < n AndAlso Uri.IsHexDigit(sql(i)) : i += 1 : End While
                    r.Add(New Tok(TK.Hex, sql.Substring(st + 2, i - st - 2)))
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(nx)) Then
                    While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                    If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) Then
                        i += 1
                        If i < n AndAlso (sql(i) = "+"c OrElse sql(i) = "-"c) Then i += 1
                        While i < n AndAlso Char.IsDigit(sql(i)) : i += 1 : End While
                    End If
                    r.Add(New Tok(TK.Num, sql.Substring(st, i - st)))
                ElseIf c = "@"c OrElse c = "#"c OrElse IsNameChar(c) Then
                    i += 1
                    If c = "@"c AndAlso nx = "@"c Then i += 1
                    While i < n AndAlso (IsNameChar(sql(i)) OrElse Char.IsDigit(sql(i)) OrElse sql(i) = "#"c OrElse sql(i) = "@"c OrElse sql(i) = "$"c) : i += 1 : End While
                    Dim w = sql.Substring(st, i - st)
                    If w.StartsWith("@@") Then
                        r.Add(New Tok(TK.SysVar, w.Substring(2)))
                    ElseIf c = "@"c Then
                        r.Add(New Tok(TK.Var, w.Substring(1)))
                    ElseIf c = "#"c Then
                        r.Add(New Tok(TK.Temp, w))
                    Else
                        r.Add(New Tok(TK.Word, w))
                    End If
                Else
                    Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                    If Array.IndexOf({"<>", "!=", ">=", "<=", "!<", "!>", "+=", "-=", "*=", "/=", "||"}, two) >= 0 Then
                        r.Add(New Tok(TK.Op, two)) : i += 2
                    Else
                        r.Add(New Tok(TK.Op, c.ToString())) : i += 1
                    End If
                End If
            End While
            Return r
        End Function

        Private Function IsNameChar(c As Char) As Boolean
            Return Char.IsLetter(c) OrElse c = "_"c
        End Function

        ' Reads a delimited literal starting at the opening delimiter; a doubled closer is an escape.
        Private Function ReadQuoted(sql As String, ByRef i As Integer, closer As Char) As String
            Dim sb As New StringBuilder()
            i += 1
            While i < sql.Length
                If sql(i) = closer Then
                    If i + 1 < sql.Length AndAlso sql(i + 1) = closer Then
                        sb.Append(closer) : i += 2 : Continue While
                    End If
                    i += 1
                    Return sb.ToString()
                End If
                sb.Append(sql(i)) : i += 1
            End While
            Throw New SqlError("Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
        End Function

        ''' <summary>Renders tokens back to T-SQL text (stored procedure bodies are kept this way).</summary>
        Public Function ToText(t As List(Of Tok)) As String
            Dim sb As New StringBuilder()
            For Each x In t
                If sb.Length > 0 Then sb.Append(" "c)
                Select Case x.Kind
                    Case TK.Str : sb.Append("N'").Append(x.Text.Replace("'", "''")).Append("'"c)
                    Case TK.Quoted : sb.Append("["c).Append(x.Text.Replace("]", "]]")).Append("]"c)
                    Case TK.Hex : sb.Append("0x").Append(x.Text)
                    Case TK.Var : sb.Append("@"c).Append(x.Text)
                    Case TK.SysVar : sb.Append("@@").Append(x.Text)
                    Case Else : sb.Append(x.Text)
                End Select
            Next
            Return sb.ToString()
        End Function
#End Region

#Region "Statements"
        ''' <summary>Splits a batch into statements, with IF/ELSE, WHILE and BEGIN...END blocks.</summary>
        Public Function Parse(t As List(Of Tok)) As List(Of Stmt)
            Dim r As New List(Of Stmt), i = 0
            While i < t.Count
                If t(i).Kw(";") Then
                    i += 1
                Else
                    r.Add(ParseOne(t, i))
                End If
            End While
            Return r
        End Function

        Private Function ParseOne(t As List(Of Tok), ByRef i As Integer) As Stmt
            While i < t.Count AndAlso t(i).Kw(";") : i += 1 : End While
            If i >= t.Count Then Return New Stmt With {.Kind = "BLOCK"}
            Dim w = t(i)
            If w.Kw("BEGIN") AndAlso Not (i + 1 < t.Count AndAlso t(i + 1).Kw("TRAN", "TRANSACTION", "DISTRIBUTED")) Then
                Dim b As New Stmt With {.Kind = "BLOCK"}
                i += 1
                Do
                    While i < t.Count AndAlso t(i).Kw(";") : i += 1 : End While
                    If i >= t.Count Then Throw New SqlError("Incorrect syntax: BEGIN without END.")
                    If t(i).Kw("END") Then i += 1 : Exit Do
                    b.Parts.Add(ParseOne(t, i))
                Loop
                Return b
            End If
            If w.Kw("IF", "WHILE") Then
                Dim s As New Stmt With {.Kind = w.Text.ToUpperInvariant()}
                Dim e = StatementEnd(t, i)
                s.Toks = t.GetRange(i + 1, e - i - 1)
                i = e
                s.Parts.Add(ParseOne(t, i))
                If s.Kind = "IF" Then
                    Dim k = i
                    While k < t.Count AndAlso t(k).Kw(";") : k += 1 : End While
                    If k < t.Count AndAlso t(k).Kw("ELSE") Then
                        i = k + 1
                        s.Parts.Add(ParseOne(t, i))
                    End If
                End If
                Return s
            End If
            Dim e2 = StatementEnd(t, i)
            Dim st As New Stmt With {.Kind = "SQL", .Toks = t.GetRange(i, e2 - i)}
            i = e2
            Return st
        End Function

        ''' <summary>Index where the statement (or IF condition) starting at s ends: a ';', an END or
        ''' ELSE of the enclosing block, or the next statement keyword at depth 0.</summary>
        Private Function StatementEnd(t As List(Of Tok), s As Integer) As Integer
            Dim first = t(s).Text.ToUpperInvariant()
            If first = "CREATE" OrElse first = "ALTER" Then ' a procedure or view body runs to the end of the batch
                Dim k = s + 1
                If k + 1 < t.Count AndAlso t(k).Kw("OR") Then k += 2
                If k < t.Count AndAlso t(k).Kw("PROC", "PROCEDURE", "VIEW", "FUNCTION", "TRIGGER") Then Return t.Count
            End If
            Dim depth = 0, caseDepth = 0, seenSet = False, seenSel = False
            For j = s + 1 To t.Count - 1
                Dim x = t(j)
                If x.Kind = TK.Op Then
                    If x.Text = "(" Then
                        depth += 1
                    ElseIf x.Text = ")" Then
                        depth -= 1
                    ElseIf x.Text = ";" AndAlso depth = 0 Then
                        Return j
                    End If
                    Continue For
                End If
                If x.Kind <> TK.Word OrElse depth > 0 OrElse t(j - 1).Kw(".") Then Continue For
                Select Case x.Text.ToUpperInvariant()
                    Case "CASE"
                        caseDepth += 1 : Continue For
                    Case "END"
                        If caseDepth = 0 Then Return j
                        caseDepth -= 1 : Continue For
                    Case "ELSE"
                        If caseDepth = 0 Then Return j
                    Case "VALUES"
                        seenSel = True
                End Select
                If first = "MERGE" OrElse Not StmtWords.Contains(x.Text) Then Continue For
                Dim prev = t(j - 1), u = x.Text.ToUpperInvariant()
                If u = "SELECT" AndAlso (prev.Kw("UNION", "ALL", "EXCEPT", "INTERSECT") OrElse (first = "INSERT" AndAlso Not seenSel)) Then seenSel = True : Continue For
                If first = "WITH" AndAlso Not seenSel AndAlso (u = "SELECT" OrElse u = "INSERT" OrElse u = "UPDATE" OrElse u = "DELETE") Then seenSel = True : Continue For
                If (u = "EXEC" OrElse u = "EXECUTE") AndAlso first = "INSERT" AndAlso Not seenSel Then seenSel = True : Continue For
                If u = "SET" AndAlso first = "UPDATE" AndAlso Not seenSet Then seenSet = True : Continue For
                If u = "IF" AndAlso prev.Kw("TABLE", "PROC", "PROCEDURE", "VIEW", "INDEX") Then Continue For ' DROP TABLE IF EXISTS
                If (u = "UPDATE" OrElse u = "DELETE") AndAlso prev.Kw("ON") Then Continue For ' ON DELETE CASCADE
                Return j
            Next
            Return t.Count
        End Function

        ''' <summary>Index of the parenthesis matching the one at p (either direction).</summary>
        Public Function Match(t As List(Of Tok), p As Integer) As Integer
            Dim dirn = If(t(p).Text = "(", 1, -1), depth = 0, j = p
            While j >= 0 AndAlso j < t.Count
                If t(j).Kind = TK.Op Then
                    If t(j).Text = "(" Then depth += dirn
                    If t(j).Text = ")" Then depth -= dirn
                    If depth = 0 Then Return j
                End If
                j += dirn
            End While
            Throw New SqlError("Incorrect syntax: unbalanced parentheses.")
        End Function

        ''' <summary>Ranges [a, b) of the items separated by commas at depth 0 in [a, b).</summary>
        Public Function SplitCommas(t As List(Of Tok), a As Integer, b As Integer) As List(Of Integer())
            Dim r As New List(Of Integer()), depth = 0, st = a
            For j = a To b - 1
                If t(j).Kind <> TK.Op Then Continue For
                If t(j).Text = "(" Then depth += 1
                If t(j).Text = ")" Then depth -= 1
                If t(j).Text = "," AndAlso depth = 0 Then r.Add({st, j}) : st = j + 1
            Next
            If b > st OrElse r.Count > 0 Then r.Add({st, b})
            Return r
        End Function

        ''' <summary>First index in [a, b) of one of words at depth 0, or -1.</summary>
        Public Function FindTop(t As List(Of Tok), a As Integer, b As Integer, ParamArray words() As String) As Integer
            Dim depth = 0
            For j = a To b - 1
                If t(j).Kw("(") Then depth += 1
                If t(j).Kw(")") Then depth -= 1
                If depth = 0 AndAlso t(j).Kind = TK.Word AndAlso t(j).Kw(words) Then Return j
            Next
            Return -1
        End Function

        ''' <summary>End of the dotted name (a.b, a..b, [a].[b], x.*) starting at i.</summary>
        Public Function ChainEnd(t As List(Of Tok), i As Integer) As Integer
            Dim j = i + 1
            While j < t.Count AndAlso t(j).Kw(".")
                j += 1
                While j < t.Count AndAlso t(j).Kw(".") : j += 1 : End While
                If j < t.Count AndAlso (t(j).IsName OrElse t(j).Kw("*")) Then j += 1 Else Exit While
            End While
            Return j
        End Function

        ''' <summary>The object name in a literal such as N'[dbo].[X]' or 'tempdb..#t'.</summary>
        Public Function ObjName(s As String) As String
            Dim t = Tokenize(s)
            Return If(t.Count = 0, s, t(t.Count - 1).Text)
        End Function

        Public Function Lit(s As String) As String
            Return "'" & s.Replace("'", "''") & "'"
        End Function

        Public Function QuoteId(s As String) As String
            Return """" & s.Replace("""", """""") & """"
        End Function

        ''' <summary>True for the character types (and uniqueidentifier), which compare ignoring case on the host.</summary>
        Public Function IsTextType(typeName As String) As Boolean
            Dim p = typeName.IndexOf("("c)
            Return TextTypes.Contains(If(p >= 0, typeName.Substring(0, p), typeName).Trim())
        End Function
#End Region

    End Module

    ''' <summary>Translates one statement or expression of T-SQL into SQLite for a given scope.</summary>
    Friend Class Translator
        Private ReadOnly _scope As Scope
        Private t As List(Of Tok)
        Private _concat As HashSet(Of Integer), _marks As Integer
        ''' <summary>Variables the SQL refers to, bound as SQLite parameters of the same name.</summary>
        Public ReadOnly Params As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>Temp table created (CREATE TABLE #x / SELECT INTO #x) or dropped by the statement.</summary>
        Public CreatedTemp As String, DroppedTemp As String
        Public IsQuery As Boolean, IsDdl As Boolean

        Public Sub New(scope As Scope)
            _scope = scope
        End Sub

        Private Sub Use(toks As List(Of Tok))
            t = toks
            _concat = FindConcat()
        End Sub

        Public Function Expression(toks As List(Of Tok), a As Integer, b As Integer) As String
            Use(toks)
            Return Expr(a, b)
        End Function

        ''' <summary>Translates a simple statement (query, DML or DDL) into SQLite.</summary>
        Public Function Statement(toks As List(Of Tok)) As String
            Use(toks)
            Dim n = t.Count
            Select Case t(0).Text.ToUpperInvariant()
                Case "SELECT", "WITH"
                    Dim into = FindTop(t, 1, n, "INTO")
                    If into > 0 AndAlso t(0).Kw("SELECT") Then ' SELECT ... INTO x FROM ... -> CREATE TABLE x AS SELECT ...
                        Dim e = ChainEnd(t, into + 1), target = t(e - 1)
                        Dim rest = t.GetRange(0, into)
                        rest.AddRange(t.GetRange(e, n - e))
                        Dim name = Expr(into + 1, e)
                        Dim body = New Translator(_scope).Statement(rest)
                        IsDdl = True
                        If target.Text.StartsWith("#") Then CreatedTemp = target.Text
                        Return "CREATE " & If(target.Text.StartsWith("#"), "TEMP ", "") & "TABLE " & name & " AS " & body
                    End If
                    IsQuery = True
                    Return Expr(0, n)
                Case "INSERT"
                    If Not t(1).Kw("INTO") Then Return "INSERT INTO " & Expr(1, n)
                    Return Expr(0, n)
                Case "UPDATE" : Return UpdateStmt()
                Case "DELETE" : Return DeleteStmt()
                ' TRUNCATE becomes a plain DELETE. Unlike SQL Server, the identity counter is
                ' therefore not reset, and the next inserted row continues the old numbering.
                Case "TRUNCATE" : Return "DELETE FROM " & Expr(2, n)
                Case "CREATE" : IsDdl = True : Return CreateStmt()
                Case "ALTER" : IsDdl = True : Return AlterStmt()
                Case "DROP" : IsDdl = True : Return DropStmt()
                Case Else : Return Expr(0, n)
            End Select
        End Function

#Region "DML"
        Private Function TopCount(ByRef i As Integer) As String ' after TOP: "(expr)" or a number/variable
            Dim r As String
            If t(i).Kw("(") Then
                Dim c = Match(t, i)
                r = Expr(i + 1, c) : i = c + 1
            Else
                r = Expr(i, i + 1) : i += 1
            End If
            ' TOP n PERCENT is read as TOP n, so TOP 10 PERCENT of 200 rows gives 10 rows here,
            ' where SQL Server gives 20.
            If i < t.Count AndAlso t(i).Kw("PERCENT") Then i += 1
            Return r
        End Function

        Private Function SkipHints(i As Integer) As Integer
            If i < t.Count AndAlso t(i).Kw("WITH") AndAlso i + 1 < t.Count AndAlso IsHint(i + 1) Then Return Match(t, i + 1) + 1
            If i < t.Count AndAlso IsHint(i) Then Return Match(t, i) + 1
            Return i
        End Function

        Private Function UpdateStmt() As String
            Dim n = t.Count, i = 1, top As String = Nothing
            If t(i).Kw("TOP") Then i += 1 : top = TopCount(i)
            Dim ts = i, te = ChainEnd(t, i)
            i = SkipHints(te)
            If Not t(i).Kw("SET") Then Throw New SqlError("Incorrect syntax near '" & t(i).Text & "'.")
            Dim f = FindTop(t, i + 1, n, "FROM"), w = FindTop(t, i + 1, n, "WHERE"), o = FindTop(t, i + 1, n, "OPTION")
            Dim stop1 = If(o < 0, n, o)
            Dim setEnd = Math.Min(If(f < 0, stop1, f), If(w < 0, stop1, w))
            Dim sets As New List(Of String)
            For Each it In SplitCommas(t, i + 1, setEnd) ' SET a.col = x: SQLite takes no qualifier on the left
                Dim eq = it(0)
                While eq < it(1) AndAlso Not (t(eq).Kind = TK.Op AndAlso t(eq).Text.EndsWith("=")) : eq += 1 : End While
                Dim col = Expr(eq - 1, eq)
                If t(eq).Text = "=" Then
                    sets.Add(col & " = " & Expr(eq + 1, it(1)))
                Else
                    sets.Add(col & " = " & col & " " & t(eq).Text.Substring(0, 1) & " (" & Expr(eq + 1, it(1)) & ")")
                End If
            Next
            Dim where = If(w < 0, "", Expr(w + 1, stop1))
            Dim target = Expr(ts, te), fromSql = ""
            If f >= 0 Then
                Dim items = FromItems(f + 1, If(w < 0, stop1, w))
                Dim hit = items.FindIndex(Function(x) x.Matches(t(te - 1).Text))
                If hit < 0 Then
                    fromSql = Expr(f + 1, If(w < 0, stop1, w))
                Else ' UPDATE alias ... FROM table alias JOIN ...: the target leaves the FROM list
                    Dim tgt = items(hit)
                    target = Expr(tgt.NameStart, tgt.NameEnd) & If(tgt.Alias IsNot Nothing, " AS " & tgt.Alias, "")
                    If tgt.OnStart >= 0 Then where = AndCond(where, Expr(tgt.OnStart, tgt.OnEnd))
                    items.RemoveAt(hit)
                    fromSql = JoinItems(items, where)
                End If
            End If
            Dim sql = "UPDATE " & target & " SET " & String.Join(", ", sets)
            If top IsNot Nothing Then Return sql & " WHERE rowid IN (SELECT rowid FROM " & target & If(where <> "", " WHERE " & where, "") & " LIMIT " & top & ")"
            Return sql & If(fromSql <> "", " FROM " & fromSql, "") & If(where <> "", " WHERE " & where, "")
        End Function

        Private Function DeleteStmt() As String
            Dim n = t.Count, i = 1, top As String = Nothing
            If t(i).Kw("TOP") Then i += 1 : top = TopCount(i)
            If t(i).Kw("FROM") Then i += 1
            Dim ts = i, te = ChainEnd(t, i)
            i = SkipHints(te)
            Dim w = FindTop(t, i, n, "WHERE"), o = FindTop(t, i, n, "OPTION")
            Dim stop1 = If(o < 0, n, o)
            Dim where = If(w < 0, "", " WHERE " & Expr(w + 1, stop1))
            Dim limit = If(top Is Nothing, "", " LIMIT " & top)
            If i < n AndAlso t(i).Kw("FROM") Then ' DELETE alias FROM table alias JOIN ...
                Dim items = FromItems(i + 1, If(w < 0, stop1, w))
                Dim hit = items.FindIndex(Function(x) x.Matches(t(te - 1).Text))
                Dim table = If(hit < 0, Expr(ts, te), Expr(items(hit).NameStart, items(hit).NameEnd))
                Dim ref = If(hit >= 0 AndAlso items(hit).Alias IsNot Nothing, items(hit).Alias, table)
                Return "DELETE FROM " & table & " WHERE rowid IN (SELECT " & ref & ".rowid FROM " & Expr(i + 1, If(w < 0, stop1, w)) & where & limit & ")"
            End If
            Dim target = Expr(ts, te)
            If top IsNot Nothing Then Return "DELETE FROM " & target & " WHERE rowid IN (SELECT rowid FROM " & target & where & limit & ")"
            Return "DELETE FROM " & target & where
        End Function

        Private Class FromItem
            Public Join As String, NameStart, NameEnd As Integer, OnStart As Integer = -1, OnEnd As Integer
            Public [Alias] As String, Name As String
            Public Function Matches(n As String) As Boolean
                Return String.Equals(n, If([Alias], Name), StringComparison.OrdinalIgnoreCase)
            End Function
        End Class

        ''' <summary>The table sources of a FROM clause: first, then ", x", "JOIN x ON c", "LEFT JOIN x ON c"...</summary>
        Private Function FromItems(a As Integer, b As Integer) As List(Of FromItem)
            Dim r As New List(Of FromItem), j = a, join = ""
            While j < b
                Dim it As New FromItem With {.Join = join, .NameStart = j}
                it.NameEnd = If(t(j).Kw("("), Match(t, j) + 1, ChainEnd(t, j))
                it.Name = t(it.NameEnd - 1).Text
                Dim k = SkipHints(it.NameEnd)
                If k < b AndAlso t(k).Kw("AS") Then k += 1
                If k < b AndAlso (t(k).Kind = TK.Quoted OrElse (t(k).Kind = TK.Word AndAlso Not t(k).Kw("ON", "WHERE", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "JOIN", "OUTER", "WITH", "GROUP", "ORDER"))) Then
                    it.Alias = Expr(k, k + 1) : k += 1
                End If
                k = SkipHints(k)
                Dim depth = 0, e = k
                join = Nothing
                While e < b
                    If t(e).Kw("(") Then depth += 1
                    If t(e).Kw(")") Then depth -= 1
                    If depth = 0 Then
                        If t(e).Kw(",") Then join = "," : Exit While
                        If t(e).Kw("JOIN", "INNER", "LEFT", "RIGHT", "FULL", "CROSS") Then
                            join = t(e).Text.ToUpperInvariant()
                            If join = "JOIN" Then join = "INNER"
                            Exit While
                        End If
                        If t(e).Kw("ON") AndAlso it.OnStart < 0 Then it.OnStart = e + 1
                    End If
                    e += 1
                End While
                it.OnEnd = e
                r.Add(it)
                j = e
                If join = "," Then
                    j += 1
                ElseIf join IsNot Nothing Then
                    While j < b AndAlso Not t(j).Kw("JOIN") : j += 1 : End While
                    j += 1
                End If
            End While
            Return r
        End Function

        ' Inner joins become plain sources with their ON conditions in the WHERE clause (SQLite's
        ' UPDATE ... FROM lets no ON refer to the target); outer joins stay as they are.
        Private Function JoinItems(items As List(Of FromItem), ByRef where As String) As String
            Dim sb As New StringBuilder()
            For Each it In items
                Dim src = Expr(it.NameStart, it.NameEnd) & If(it.Alias IsNot Nothing, " AS " & it.Alias, "")
                Dim outer = sb.Length > 0 AndAlso (it.Join = "LEFT" OrElse it.Join = "RIGHT" OrElse it.Join = "FULL")
                If outer Then
                    sb.Append(" " & it.Join & " JOIN " & src & " ON " & Expr(it.OnStart, it.OnEnd))
                Else
                    If sb.Length > 0 Then sb.Append(", ")
                    sb.Append(src)
                    If it.OnStart >= 0 Then where = AndCond(where, Expr(it.OnStart, it.OnEnd))
                End If
            Next
            Return sb.ToString()
        End Function

        Private Shared Function AndCond(a As String, b As String) As String
            Return If(a = "", b, "(" & a & ") AND (" & b & ")")
        End Function
#End Region

#Region "DDL"
        Private Function CreateStmt() As String
            Dim n = t.Count, i = 1
            If t(i).Kw("TABLE") Then
                Dim e = ChainEnd(t, 2), name = t(e - 1).Text, isTemp = name.StartsWith("#") OrElse name.StartsWith("@")
                If name.StartsWith("#") Then CreatedTemp = name
                Dim p = e
                Dim items As New List(Of String), identity As String = Nothing, pk As New List(Of String)
                For Each it In SplitCommas(t, p + 1, Match(t, p))
                    Dim k = it(0)
                    If t(k).Kw("CONSTRAINT") Then k += 2
                    If t(k).Kw("PRIMARY", "UNIQUE") Then
                        Dim g = k
                        While Not t(g).Kw("(") : g += 1 : End While
                        Dim cols = ColumnList(g)
                        If t(k).Kw("PRIMARY") Then pk.AddRange(cols) Else items.Add("UNIQUE (" & String.Join(", ", cols) & ")")
                    ElseIf t(k).Kw("CHECK") Then
                        items.Add("CHECK " & Expr(k + 1, it(1)))
                    ElseIf Not t(k).Kw("FOREIGN", "INDEX") Then
                        Dim isIdentity = False
                        items.Add(ColumnDef(k, it(1), False, isIdentity))
                        If isIdentity Then identity = t(k).Text
                    End If
                Next
                If pk.Count > 0 Then
                    If identity Is Nothing Then
                        items.Add("PRIMARY KEY (" & String.Join(", ", pk) & ")")
                    ElseIf Not (pk.Count = 1 AndAlso String.Equals(ObjName(pk(0)), identity, StringComparison.OrdinalIgnoreCase)) Then
                        items.Add("UNIQUE (" & String.Join(", ", pk) & ")")
                    End If
                End If
                Return "CREATE " & If(isTemp, "TEMP ", "") & "TABLE " & Expr(2, e) & " (" & String.Join(", ", items) & ")"
            End If
            Dim unique = False
            While i < n AndAlso t(i).Kw("UNIQUE", "CLUSTERED", "NONCLUSTERED")
                If t(i).Kw("UNIQUE") Then unique = True
                i += 1
            End While
            If t(i).Kw("INDEX") Then ' CREATE INDEX name ON table (cols) [INCLUDE/WITH/ON ...]
                Dim g = i + 3
                While Not t(g).Kw("(") : g += 1 : End While
                ' Any INCLUDE list, WHERE filter or WITH options after the column list are
                ' dropped. A filtered unique index therefore applies to every row here, while SQL
                ' Server checks only the rows that pass its filter.
                Return "CREATE " & If(unique, "UNIQUE ", "") & "INDEX " & Expr(i + 1, i + 2) & " ON " & Expr(i + 3, g) & " (" & Expr(g + 1, Match(t, g)) & ")"
            End If
            If t(i).Kw("VIEW") Then
                Dim asIdx = FindTop(t, i + 1, n, "AS")
                Return "CREATE VIEW " & Expr(i + 1, asIdx) & " AS " & New Translator(_scope).Statement(t.GetRange(asIdx + 1, n - asIdx - 1))
            End If
            Throw New SqlError("CREATE " & t(i).Text & " is not supported by the host database stand-in.")
        End Function

        Private Function ColumnList(p As Integer) As List(Of String)
            Dim r As New List(Of String)
            For Each it In SplitCommas(t, p + 1, Match(t, p))
                r.Add(Expr(it(0), it(0) + 1))
            Next
            Return r
        End Function

        ''' <summary>One column definition: the declared T-SQL type stays (it types the results),
        ''' IDENTITY becomes INTEGER PRIMARY KEY AUTOINCREMENT, text compares ignoring case.</summary>
        Private Function ColumnDef(a As Integer, b As Integer, alter As Boolean, ByRef isIdentity As Boolean) As String
            Dim name = Expr(a, a + 1), k = a + 1
            If k >= b Then Return name
            Dim typeName = t(k).Text, args = ""
            k += 1
            If k < b AndAlso t(k).Kw("(") Then
                Dim c = Match(t, k)
                args = "(" & String.Concat(t.GetRange(k + 1, c - k - 1).Select(Function(x) If(x.Kw("MAX"), "-1", x.Text))) & ")"
                k = c + 1
            End If
            ' Text columns compare with SQLite's NOCASE, which folds only ASCII letters. 'É' and
            ' 'é' therefore differ here, while SQL Server's default case-insensitive collations
            ' treat them as equal.
            Dim notNull = False, pk = False, unique = False, coll = If(IsTextType(typeName), "NOCASE", Nothing)
            Dim extra As New StringBuilder()
            While k < b
                Dim x = t(k)
                If x.Kw("IDENTITY") Then
                    isIdentity = True
                    k += 1
                    If k < b AndAlso t(k).Kw("(") Then k = Match(t, k) + 1
                ElseIf x.Kw("NOT") AndAlso k + 1 < b AndAlso t(k + 1).Kw("NULL") Then
                    notNull = True : k += 2
                ElseIf x.Kw("CONSTRAINT") Then
                    k += 2
                ElseIf x.Kw("PRIMARY") Then
                    pk = True : k += 2
                ElseIf x.Kw("UNIQUE") Then
                    unique = True : k += 1
                ElseIf x.Kw("DEFAULT") Then
                    Dim e = k + 2
                    If t(k + 1).Kw("(") Then
                        e = Match(t, k + 1) + 1
                    ElseIf t(k + 1).Kw("-", "+") Then
                        e = k + 3
                    ElseIf k + 2 < b AndAlso t(k + 2).Kw("(") Then
                        e = Match(t, k + 2) + 1
                    End If
                    extra.Append(" DEFAULT (" & Expr(k + 1, e) & ")")
                    k = e
                ElseIf x.Kw("COLLATE") Then
                    ' Only _CS_ in the collation name is looked at. Accent, kana and width
                    ' sensitivity and the collation's code page are ignored, unlike in SQL Server.
                    coll = If(t(k + 1).Text.ToUpperInvariant().Contains("_CS_"), "BINARY", "NOCASE") : k += 2
                ElseIf x.Kw("CHECK") Then
                    Dim e = Match(t, k + 1) + 1
                    extra.Append(" CHECK " & Expr(k + 1, e))
                    k = e
                ElseIf x.Kw("REFERENCES") Then
                    k = ChainEnd(t, k + 1)
                    If k < b AndAlso t(k).Kw("(") Then k = Match(t, k) + 1
                    While k + 1 < b AndAlso t(k).Kw("ON") ' ON DELETE CASCADE / NO ACTION / SET NULL
                        k += 3
                        If t(k - 1).Kw("NO", "SET") Then k += 1
                    End While
                Else
                    k += 1 ' NULL, CLUSTERED, ROWGUIDCOL, SPARSE and the like
                End If
            End While
            ' IDENTITY seed and increment are ignored and the declared type is replaced.
            ' IDENTITY(100,5) thus numbers rows 1, 2, 3 here rather than 100, 105, 110 as in SQL
            ' Server.
            If isIdentity AndAlso Not alter Then Return name & " INTEGER PRIMARY KEY AUTOINCREMENT"
            ' An added NOT NULL column without a default becomes nullable here. SQL Server accepts
            ' such a column only on an empty table, and it then keeps the NOT NULL rule.
            If alter AndAlso notNull AndAlso extra.ToString().IndexOf(" DEFAULT ", StringComparison.Ordinal) < 0 Then notNull = False ' SQLite needs a default for that
            Return name & " " & typeName & args & If(coll IsNot Nothing, " COLLATE " & coll, "") & If(notNull, " NOT NULL", "") &
                If(pk AndAlso Not alter, " PRIMARY KEY", "") & If(unique AndAlso Not alter, " UNIQUE", "") & extra.ToString()
        End Function

        Private Function AlterStmt() As String
            Dim n = t.Count
            If Not t(1).Kw("TABLE") Then Throw New SqlError("ALTER " & t(1).Text & " is not supported by the host database stand-in.")
            Dim e = ChainEnd(t, 2), table = Expr(2, e)
            If t(e).Kw("ADD") Then ' ALTER TABLE t ADD c1 type ..., c2 type ...: one ALTER per column
                Dim r As New List(Of String)
                For Each it In SplitCommas(t, e + 1, n)
                    ' Constraints and defaults added through ALTER TABLE ADD are skipped, so they
                    ' are not enforced here as they would be in SQL Server.
                    If t(it(0)).Kw("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "DEFAULT") Then Continue For
                    r.Add("ALTER TABLE " & table & " ADD COLUMN " & ColumnDef(it(0), it(1), True, False))
                Next
                Return String.Join("; ", r)
            End If
            If t(e).Kw("DROP") AndAlso t(e + 1).Kw("COLUMN") Then Return "ALTER TABLE " & table & " DROP COLUMN " & Expr(e + 2, e + 3)
            Return "" ' constraints and column type changes have no SQLite counterpart; the data stays as it is
        End Function

        Private Function DropStmt() As String
            Dim n = t.Count, kind = t(1).Text.ToUpperInvariant(), i = 2, ifExists = ""
            If t(i).Kw("IF") Then ifExists = " IF EXISTS" : i += 2
            Dim r As New List(Of String)
            For Each it In SplitCommas(t, i, n)
                Dim nm = it(0), ne = ChainEnd(t, nm)
                If kind = "INDEX" Then ' DROP INDEX ix ON t / DROP INDEX t.ix
                    r.Add("DROP INDEX" & ifExists & " " & QuoteId(t(ne - 1).Text))
                Else
                    If t(ne - 1).Text.StartsWith("#") Then DroppedTemp = t(ne - 1).Text
                    r.Add("DROP " & kind & ifExists & " " & Expr(nm, ne))
                End If
            Next
            Return String.Join("; ", r)
        End Function
#End Region

#Region "Expressions"
        ''' <summary>Renders tokens [a, b) as SQLite, rewriting names, hints, TOP, functions and +.</summary>
        Private Function Expr(a As Integer, b As Integer) As String
            Dim sb As New StringBuilder(), i = a
            While i < b
                Dim x = t(i)
                Select Case x.Kind
                    Case TK.Str
                        Add(sb, Lit(x.Text)) : i += 1
                    Case TK.Num
                        Add(sb, x.Text) : i += 1
                    Case TK.Hex
                        Add(sb, "X'" & If(x.Text.Length Mod 2 = 1, "0", "") & x.Text & "'") : i += 1
                    Case TK.SysVar
                        Add(sb, SysVar(x.Text)) : i += 1
                    Case TK.Var
                        Add(sb, VarRef(x.Text)) : i += 1
                    Case TK.Op
                        If x.Text = "(" AndAlso IsHint(i) Then
                            i = Match(t, i) + 1
                            Continue While
                        End If
                        Select Case x.Text
                            Case "+" : Add(sb, If(_concat.Contains(i), "||", "+"))
                            Case "!<" : Add(sb, ">=")
                            Case "!>" : Add(sb, "<=")
                            Case "?" ' a positional parameter (ODBC style) is @p0, @p1 ... in order
                                Add(sb, VarRef("p" & _marks))
                                _marks += 1
                            Case Else : Add(sb, x.Text)
                        End Select
                        i += 1
                    Case Else
                        i = WordOrName(sb, i, b)
                End Select
            End While
            Return sb.ToString()
        End Function

        Private Shared Sub Add(sb As StringBuilder, s As String)
            If sb.Length > 0 AndAlso s.Length > 0 AndAlso sb(sb.Length - 1) <> "("c AndAlso s(0) <> ")"c AndAlso s(0) <> ","c Then sb.Append(" "c)
            sb.Append(s)
        End Sub

        Private Function IsHint(p As Integer) As Boolean
            If Not t(p).Kw("(") Then Return False
            Dim c = Match(t, p)
            If c = p + 1 Then Return False
            For j = p + 1 To c - 1
                If Not (t(j).Kind = TK.Word OrElse t(j).Kw(",")) OrElse Not Hints.Contains(t(j).Text) Then Return False
            Next
            Return True
        End Function

        Private Function WordOrName(sb As StringBuilder, i As Integer, b As Integer) As Integer
            Dim x = t(i)
            Dim nextIsParen = i + 1 < b AndAlso t(i + 1).Kw("(")
            If x.Kind = TK.Word Then
                Dim u = x.Text.ToUpperInvariant()
                If u = "WITH" AndAlso nextIsParen AndAlso IsHint(i + 1) Then Return Match(t, i + 1) + 1
                ' Query hints in OPTION (...) are dropped, so a limit such as MAXRECURSION is not
                ' applied as it would be in SQL Server.
                If u = "OPTION" AndAlso nextIsParen Then Return Match(t, i + 1) + 1
                If u = "SELECT" Then Return SelectPart(sb, i, b)
                If u = "CURRENT_TIMESTAMP" Then Add(sb, NowLocal) : Return i + 1
                If nextIsParen Then
                    Dim f = Func(u, i + 1)
                    If f IsNot Nothing Then Add(sb, f) : Return Match(t, i + 1) + 1
                End If
            End If
            Dim e = ChainEnd(t, i)
            If e = i + 1 AndAlso x.Kind = TK.Word Then Add(sb, x.Text) : Return e
            Add(sb, MapName(i, e))
            Return e
        End Function

        ''' <summary>dbo./db.dbo./db.. prefixes go; sys.x and INFORMATION_SCHEMA.x name the stand-in's
        ''' views; [x] and #x become quoted SQLite names.</summary>
        Private Function MapName(a As Integer, b As Integer) As String
            Dim parts As New List(Of Tok)
            For j = a To b - 1
                If t(j).Kw(".") Then
                    If j > a AndAlso t(j - 1).Kw(".") Then parts.Add(New Tok(TK.Word, "dbo"))
                Else
                    parts.Add(t(j))
                End If
            Next
            For k = parts.Count - 2 To 0 Step -1
                Dim p = parts(k).Text.ToUpperInvariant()
                If p = "DBO" Then parts.RemoveRange(0, k + 1) : Exit For
                If p = "SYS" OrElse p = "INFORMATION_SCHEMA" Then
                    Dim v = New Tok(TK.Word, p.ToLowerInvariant() & "_" & parts(k + 1).Text.ToLowerInvariant())
                    parts.RemoveRange(0, k + 2)
                    parts.Insert(0, v)
                    Exit For
                End If
            Next
            Return String.Join(".", parts.Select(Function(p) If(p.Kind = TK.Word OrElse p.Kw("*"), p.Text, If(p.Kind = TK.Var, VarRef(p.Text), QuoteId(p.Text)))))
        End Function

        Private Function VarRef(name As String) As String
            If _scope.Tables.Contains(name) Then Return QuoteId("@" & name)
            If Not _scope.Vars.ContainsKey(name) Then Throw New SqlError("Must declare the scalar variable ""@" & name & """.")
            Params.Add(name)
            Return "@" & name
        End Function

        Private Function SysVar(name As String) As String
            Select Case name.ToUpperInvariant()
                Case "ROWCOUNT" : Return _scope.RowCount.ToString(CultureInfo.InvariantCulture)
                Case "TRANCOUNT" : Return _scope.Db.TranCount.ToString(CultureInfo.InvariantCulture)
                ' @@IDENTITY and SCOPE_IDENTITY() both read SQLite's last inserted rowid, which
                ' also changes after an insert into a table with no identity column. In SQL Server
                ' both change only on identity inserts, and the two differ for inserts made by
                ' triggers.
                Case "IDENTITY" : Return "last_insert_rowid()"
                ' @@ERROR and @@FETCH_STATUS are always 0 here, while SQL Server gives the last
                ' error number and the last cursor fetch status.
                Case "ERROR", "FETCH_STATUS" : Return "0"
                Case "SPID" : Return _scope.Session.Id.ToString(CultureInfo.InvariantCulture)
                Case "VERSION" : Return Lit("Host database stand-in over SQLite " & _scope.Db.SqliteVersion)
                Case "SERVERNAME", "SERVICENAME" : Return "'localhost'"
                Case "LANGUAGE" : Return "'us_english'"
                ' @@DATEFIRST stays 7 here even after SET DATEFIRST, which changes it in SQL
                ' Server.
                Case "DATEFIRST" : Return "7"
                Case "MAX_PRECISION" : Return "38"
            End Select
            Throw New SqlError("@@" & name & " is not supported by the host database stand-in.")
        End Function

        ' SELECT [DISTINCT] TOP n ...: the LIMIT goes at the end of that SELECT; one side of a UNION
        ' gets wrapped so that its LIMIT stays its own.
        Private Function SelectPart(sb As StringBuilder, i As Integer, b As Integer) As Integer
            Dim j = i + 1, mods = ""
            If j < b AndAlso t(j).Kw("DISTINCT", "ALL") Then mods = t(j).Text & " " : j += 1
            If Not (j < b AndAlso t(j).Kw("TOP")) Then Add(sb, "SELECT") : Return i + 1
            j += 1
            Dim n = TopCount(j)
            ' WITH TIES is skipped, so rows tied with the last one are not added as SQL Server
            ' would add them.
            If j + 1 < b AndAlso t(j).Kw("WITH") AndAlso t(j + 1).Kw("TIES") Then j += 2
            Dim e = j, depth = 0
            While e < b
                If t(e).Kw("(") Then depth += 1
                If t(e).Kw(")") Then
                    If depth = 0 Then Exit While
                    depth -= 1
                End If
                If depth = 0 AndAlso (t(e).Kw("UNION", "EXCEPT", "INTERSECT", ";")) Then Exit While
                e += 1
            End While
            Dim sel = "SELECT " & mods & Expr(j, e) & " LIMIT " & n
            Dim p = i - 1
            If p >= 0 AndAlso t(p).Kw("ALL") Then p -= 1
            If (p >= 0 AndAlso t(p).Kw("UNION", "EXCEPT", "INTERSECT")) OrElse (e < b AndAlso t(e).Kw("UNION", "EXCEPT", "INTERSECT")) Then
                sel = "SELECT * FROM (" & sel & ")"
            End If
            Add(sb, sel)
            Return e
        End Function

        ''' <summary>The SQLite form of a T-SQL function call whose "(" is at p, or Nothing to keep it.</summary>
        Private Function Func(u As String, p As Integer) As String
            Dim c = Match(t, p), args = SplitCommas(t, p + 1, c)
            Dim A = Function(k As Integer) Expr(args(k)(0), args(k)(1))
            Dim word = Function(k As Integer) t(args(k)(0)).Text.ToUpperInvariant()
            Select Case u
                Case "GETDATE", "SYSDATETIME" : Return NowLocal
                Case "GETUTCDATE", "SYSUTCDATETIME" : Return "strftime('%Y-%m-%d %H:%M:%f','now')"
                Case "ISNULL" : Return "ifnull(" & A(0) & ", " & A(1) & ")"
                Case "LEN" : Return "length(rtrim(" & A(0) & "))"
                ' SQLite's length() counts the characters of text, while SQL Server's DATALENGTH
                ' counts bytes, so DATALENGTH(N'abc') is 3 here and 6 there.
                Case "DATALENGTH" : Return "length(" & A(0) & ")"
                Case "SUBSTRING" : Return "substr(" & A(0) & ", " & A(1) & ", " & A(2) & ")"
                Case "LEFT" : Return "substr(" & A(0) & ", 1, " & A(1) & ")"
                Case "RIGHT" : Return "substr(" & A(0) & ", max(length(" & A(0) & ") - (" & A(1) & ") + 1, 1))"
                ' instr is case-sensitive, so CHARINDEX('A', 'abc') gives 0 here but 1 under SQL
                ' Server's default case-insensitive collation.
                Case "CHARINDEX"
                    If args.Count = 2 Then Return "instr(" & A(1) & ", " & A(0) & ")"
                    Dim s = "instr(substr(" & A(1) & ", " & A(2) & "), " & A(0) & ")"
                    Return "(CASE WHEN " & s & " > 0 THEN " & s & " + (" & A(2) & ") - 1 ELSE 0 END)"
                Case "NEWID" : Return NewId
                Case "SCOPE_IDENTITY" : Return "last_insert_rowid()"
                ' A table that has never received an AUTOINCREMENT row has no sqlite_sequence row,
                ' so this gives NULL here where SQL Server gives the seed.
                Case "IDENT_CURRENT" : Return "(SELECT seq FROM sqlite_sequence WHERE name = " & Lit(ObjName(t(args(0)(0)).Text)) & " COLLATE NOCASE)"
                Case "YEAR" : Return "CAST(strftime('%Y', " & A(0) & ") AS INTEGER)"
                Case "MONTH" : Return "CAST(strftime('%m', " & A(0) & ") AS INTEGER)"
                Case "DAY" : Return "CAST(strftime('%d', " & A(0) & ") AS INTEGER)"
                Case "DATEPART"
                    Dim f = DatePartFormat(word(0))
                    If f = "%w" Then Return "(CAST(strftime('%w', " & DateArg(args(1)) & ") AS INTEGER) + 1)"
                    Return "CAST(strftime('" & f & "', " & DateArg(args(1)) & ") AS INTEGER)"
                Case "DATEADD" : Return DateAdd(word(0), A(1), DateArg(args(2)))
                Case "DATEDIFF" : Return DateDiff(word(0), DateArg(args(1)), DateArg(args(2)))
                Case "CAST", "TRY_CAST"
                    Dim asIdx = LastAs(p, c)
                    Return CastTo(Expr(p + 1, asIdx), asIdx + 1, c, Nothing)
                Case "CONVERT", "TRY_CONVERT"
                    Return CastTo(A(1), args(0)(0), args(0)(1), If(args.Count > 2, A(2), Nothing))
                ' The optional object-type argument is ignored here, unlike SQL Server, which
                ' returns NULL when the object is of another type.
                Case "OBJECT_ID" : Return "(SELECT object_id FROM sys_objects WHERE name = " & Lit(ObjName(t(args(0)(0)).Text)) & ")"
                Case "OBJECTPROPERTY"
                    Dim prop = t(args(1)(0)).Text.ToUpperInvariant()
                    Dim type = If(prop = "ISPROCEDURE", "P", If(prop = "ISVIEW", "V", "U"))
                    ' Only IsProcedure and IsView are told apart; every other property is answered
                    ' as whether the object is a user table, unlike SQL Server.
                    Return "(SELECT count(*) FROM sys_objects WHERE object_id = (" & A(0) & ") AND type = '" & type & "')"
                Case "COL_LENGTH"
                    ' This gives 1 for an existing column instead of the defined length in bytes
                    ' that SQL Server returns.
                    Return "(SELECT 1 FROM pragma_table_info(" & Lit(ObjName(t(args(0)(0)).Text)) & ") WHERE name = " & A(1) & " COLLATE NOCASE)"
                Case "DB_NAME" : Return "'RE7'"
                Case "SCHEMA_NAME", "USER_NAME" : Return "'dbo'"
                Case "SUSER_SNAME", "SUSER_NAME" : Return "'sa'"
                Case "SCHEMA_ID" : Return "1"
                Case "COUNT_BIG" : Return "count(" & Expr(p + 1, c) & ")"
                Case "CONCAT" : Return "(" & String.Join(" || ", Enumerable.Range(0, args.Count).Select(Function(k) "ifnull(" & A(k) & ", '')")) & ")"
                Case "CEILING" : Return "ceil(" & A(0) & ")"
                Case "POWER" : Return "pow(" & A(0) & ", " & A(1) & ")"
                ' ROUND's third argument, which asks SQL Server to truncate rather than round, is
                ' dropped.
                Case "ROUND" : Return "round(" & A(0) & ", " & A(1) & ")"
                ' STR's length and decimals arguments are dropped, and no rounding or
                ' right-padding is done. SQL Server's STR(3.7) gives a ten-character,
                ' right-aligned '4'.
                Case "STR" : Return "CAST(" & A(0) & " AS TEXT)"
                Case "NCHAR", "CHAR" : Return "char(" & A(0) & ")"
                Case "ASCII", "UNICODE" : Return "unicode(" & A(0) & ")"
            End Select
            Return Nothing
        End Function

        ' CAST(x AS type): the last AS at depth 0 inside the parentheses p..c.
        Private Function LastAs(p As Integer, c As Integer) As Integer
            Dim depth = 0
            For j = c - 1 To p + 1 Step -1
                If t(j).Kw(")") Then depth += 1
                If t(j).Kw("(") Then depth -= 1
                If depth = 0 AndAlso t(j).Kw("AS") Then Return j
            Next
            Throw New SqlError("Incorrect syntax near 'CAST'.")
        End Function

        ' The number 0 as a date means 1900-01-01 (as in DATEADD(dd, DATEDIFF(dd, 0, x), 0)).
        Private Function DateArg(r As Integer()) As String
            If r(1) = r(0) + 1 AndAlso t(r(0)).Kind = TK.Num Then Return "strftime('%Y-%m-%d %H:%M:%f', '1900-01-01', '" & t(r(0)).Text & " days')"
            Return Expr(r(0), r(1))
        End Function

        Private Shared Function DatePartFormat(part As String) As String
            Select Case part
                Case "YEAR", "YY", "YYYY" : Return "%Y"
                Case "MONTH", "MM", "M" : Return "%m"
                Case "DAY", "DD", "D" : Return "%d"
                Case "DAYOFYEAR", "DY", "Y" : Return "%j"
                Case "WEEKDAY", "DW" : Return "%w"
                ' %W counts weeks from the first Monday, starting at 0. SQL Server's week part
                ' starts at 1 on the week holding January 1 and, by default, turns over on Sunday.
                Case "WEEK", "WK", "WW" : Return "%W"
                Case "HOUR", "HH" : Return "%H"
                Case "MINUTE", "MI", "N" : Return "%M"
                Case "SECOND", "SS", "S" : Return "%S"
            End Select
            ' QUARTER, ISO_WEEK, MILLISECOND and finer parts throw here, though SQL Server's
            ' DATEPART accepts them.
            Throw New SqlError("Date part " & part & " is not supported by the host database stand-in.")
        End Function

        Private Shared Function DateAdd(part As String, n As String, d As String) As String
            Dim unit As String, mult = ""
            Select Case part
                Case "YEAR", "YY", "YYYY" : unit = "years"
                Case "QUARTER", "QQ", "Q" : unit = "months" : mult = " * 3"
                Case "MONTH", "MM", "M" : unit = "months"
                Case "WEEK", "WK", "WW" : unit = "days" : mult = " * 7"
                Case "HOUR", "HH" : unit = "hours"
                Case "MINUTE", "MI", "N" : unit = "minutes"
                Case "SECOND", "SS", "S" : unit = "seconds"
                Case "MILLISECOND", "MS" : unit = "seconds" : mult = " / 1000.0"
                ' Parts not listed, such as MICROSECOND and NANOSECOND, add whole days here, while
                ' SQL Server adds the unit named.
                Case Else : unit = "days"
            End Select
            Return "strftime('%Y-%m-%d %H:%M:%f', " & d & ", ((" & n & ")" & mult & ") || ' " & unit & "')"
        End Function

        ' DATEDIFF counts boundaries crossed, so both dates are cut to the part before they are compared.
        Private Shared Function DateDiff(part As String, a As String, b As String) As String
            Dim Y = Function(d As String, f As String) "CAST(strftime('" & f & "', " & d & ") AS INTEGER)"
            Dim J = Function(f As String, mult As String) "CAST(round((julianday(strftime('" & f & "', " & b & ")) - julianday(strftime('" & f & "', " & a & ")))" & mult & ") AS INTEGER)"
            Select Case part
                Case "YEAR", "YY", "YYYY" : Return "(" & Y(b, "%Y") & " - " & Y(a, "%Y") & ")"
                Case "MONTH", "MM", "M" : Return "((" & Y(b, "%Y") & " * 12 + " & Y(b, "%m") & ") - (" & Y(a, "%Y") & " * 12 + " & Y(a, "%m") & "))"
                Case "QUARTER", "QQ", "Q" : Return "((" & Y(b, "%Y") & " * 4 + (" & Y(b, "%m") & " - 1) / 3) - (" & Y(a, "%Y") & " * 4 + (" & Y(a, "%m") & " - 1) / 3))"
                Case "WEEK", "WK", "WW" : Return "CAST((julianday(date(" & b & ", 'weekday 0')) - julianday(date(" & a & ", 'weekday 0'))) / 7 AS INTEGER)"
                Case "HOUR", "HH" : Return J("%Y-%m-%d %H:00:00", " * 24")
                Case "MINUTE", "MI", "N" : Return J("%Y-%m-%d %H:%M:00", " * 1440")
                Case "SECOND", "SS", "S" : Return J("%Y-%m-%d %H:%M:%S", " * 86400")
                Case "MILLISECOND", "MS" : Return J("%Y-%m-%d %H:%M:%f", " * 86400000")
                Case Else : Return J("%Y-%m-%d", "")
            End Select
        End Function

        Private Function CastTo(v As String, ta As Integer, tb As Integer, style As String) As String
            Dim type = t(ta).Text.ToUpperInvariant(), len = -1
            If ta + 2 < tb AndAlso t(ta + 1).Kw("(") AndAlso t(ta + 2).Kind = TK.Num Then len = CInt(t(ta + 2).Text)
            Select Case type
                Case "CHAR", "VARCHAR", "NCHAR", "NVARCHAR", "TEXT", "NTEXT", "SYSNAME", "XML", "UNIQUEIDENTIFIER"
                    Dim s = "CAST(" & v & " AS TEXT)", st = If(style Is Nothing, -1, CInt(Val(style)))
                    ' Only styles 20 to 23 and from 100 up change the output. Styles 1 to 14, the
                    ' two-digit years, are ignored here. Style 100, style 109 and others not
                    ' listed give yyyy-mm-dd hh:mi:ss.fff instead of SQL Server's own layouts.
                    If st >= 100 OrElse (st >= 20 AndAlso st <= 23) Then
                        Dim f As String
                        Select Case st Mod 100
                            Case 1 : f = "%m/%d/%Y"
                            Case 3 : f = "%d/%m/%Y"
                            Case 4 : f = "%d.%m.%Y"
                            Case 8 : f = "%H:%M:%S"
                            Case 10 : f = "%m-%d-%Y"
                            Case 11 : f = "%Y/%m/%d"
                            Case 12 : f = "%Y%m%d"
                            Case 20 : f = "%Y-%m-%d %H:%M:%S"
                            Case 23 : f = "%Y-%m-%d"
                            Case Else : f = "%Y-%m-%d %H:%M:%f"
                        End Select
                        s = "strftime('" & f & "', " & v & ")"
                    End If
                    ' Without a length, SQL Server cuts CAST(x AS varchar) to 30 characters; here
                    ' no length means no cut.
                    Return If(len > 0, "substr(" & s & ", 1, " & len & ")", s)
                Case "INT", "INTEGER", "BIGINT", "SMALLINT", "TINYINT", "BIT"
                    ' SQLite's CAST never fails. CAST('abc' AS INTEGER) is 0 here where SQL Server
                    ' raises an error, and the TRY_ forms give 0, not NULL. A cast to bit keeps 5
                    ' as 5 rather than 1.
                    Return "CAST(" & v & " AS INTEGER)"
                Case "DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY", "FLOAT", "REAL"
                    ' Exact types become REAL with no rounding to scale, so CAST(2.345 AS
                    ' DECIMAL(10,2)) is 2.345 here and 2.35 in SQL Server.
                    Return "CAST(" & v & " AS REAL)"
                Case "DATETIME", "DATETIME2", "SMALLDATETIME", "DATETIMEOFFSET"
                    Return "strftime('%Y-%m-%d %H:%M:%f', " & v & ")"
                Case "DATE" : Return "date(" & v & ")"
                Case "TIME" : Return "time(" & v & ")"
                Case "VARBINARY", "BINARY", "IMAGE" : Return "CAST(" & v & " AS BLOB)"
            End Select
            Return v
        End Function
#End Region

#Region "String concatenation"
        ' T-SQL's + joins strings; SQLite's || does. A + becomes || when an operand next to it is
        ' text (a literal, a text variable or column, a string function, a cast to a character type),
        ' and then so does every + of the same chain.
        Private Function FindConcat() As HashSet(Of Integer)
            Dim r As New HashSet(Of Integer)
            For k = 1 To t.Count - 2
                If t(k).Kind = TK.Op AndAlso t(k).Text = "+" AndAlso Not IsUnary(k) AndAlso (LeftText(k - 1) OrElse RightText(k + 1)) Then r.Add(k)
            Next
            Dim changed = r.Count > 0
            While changed
                changed = False
                For Each k In r.ToList()
                    Dim rt = SkipRight(k + 1), lf = SkipLeft(k - 1)
                    If rt < t.Count AndAlso t(rt).Kw("+") AndAlso r.Add(rt) Then changed = True
                    If lf >= 0 AndAlso t(lf).Kw("+") AndAlso r.Add(lf) Then changed = True
                Next
            End While
            Return r
        End Function

        Private Function IsUnary(k As Integer) As Boolean
            Dim p = t(k - 1)
            Return (p.Kind = TK.Op AndAlso p.Text <> ")") OrElse p.Kw("SELECT", "WHERE", "AND", "OR", "NOT", "THEN", "ELSE", "WHEN", "RETURN", "ON", "BY")
        End Function

        Private Function RightText(k As Integer) As Boolean
            Dim x = t(k)
            Select Case x.Kind
                Case TK.Str : Return True
                Case TK.Var : Return _scope.VarIsText(x.Text)
                Case TK.Word, TK.Quoted
                    If k + 1 < t.Count AndAlso t(k + 1).Kw("(") AndAlso x.Kind = TK.Word Then Return FuncIsText(k)
                    If x.Kw("CASE") Then Return CaseIsText(k, FindCaseEnd(k))
                    Return _scope.IsTextColumn(t(ChainEnd(t, k) - 1).Text)
                Case TK.Op
                    If x.Text = "(" Then Return GroupIsText(k, Match(t, k))
            End Select
            Return False
        End Function

        Private Function LeftText(k As Integer) As Boolean
            Dim x = t(k)
            Select Case x.Kind
                Case TK.Str : Return True
                Case TK.Var : Return _scope.VarIsText(x.Text)
                Case TK.Word, TK.Quoted
                    If x.Kw("END") Then
                        Dim cs = FindCaseStart(k)
                        Return cs >= 0 AndAlso CaseIsText(cs, k)
                    End If
                    Return _scope.IsTextColumn(x.Text)
                Case TK.Op
                    If x.Text = ")" Then
                        Dim p = Match(t, k)
                        If p > 0 AndAlso t(p - 1).Kind = TK.Word Then Return FuncIsText(p - 1)
                        Return GroupIsText(p, k)
                    End If
            End Select
            Return False
        End Function

        Private Function FuncIsText(f As Integer) As Boolean
            Dim c = Match(t, f + 1)
            Select Case t(f).Text.ToUpperInvariant()
                Case "LTRIM", "RTRIM", "SUBSTRING", "LEFT", "RIGHT", "UPPER", "LOWER", "REPLACE", "STR", "CHAR", "NCHAR", "CONCAT", "NEWID", "DB_NAME", "QUOTENAME"
                    Return True
                Case "CAST", "TRY_CAST"
                    Return TextTypes.Contains(t(LastAs(f + 1, c) + 1).Text)
                Case "CONVERT", "TRY_CONVERT"
                    Return TextTypes.Contains(t(f + 2).Text)
                Case "ISNULL", "COALESCE", "NULLIF", "IIF", "MAX", "MIN"
                    Return SplitCommas(t, f + 2, c).Any(Function(r) RightText(r(0)) AndAlso SkipRight(r(0)) = r(1))
            End Select
            Return False
        End Function

        Private Function GroupIsText(p As Integer, c As Integer) As Boolean
            Dim depth = 0
            For j = p + 1 To c - 1
                If t(j).Kw("(") Then depth += 1
                If t(j).Kw(")") Then depth -= 1
                If depth = 0 AndAlso (t(j).Kind = TK.Str OrElse _concat IsNot Nothing AndAlso _concat.Contains(j)) Then Return True
            Next
            Return False
        End Function

        Private Function CaseIsText(cs As Integer, ce As Integer) As Boolean
            For j = cs + 1 To ce - 2
                If t(j).Kw("THEN", "ELSE") AndAlso t(j + 1).Kind = TK.Str Then Return True
            Next
            Return False
        End Function

        Private Function FindCaseEnd(k As Integer) As Integer
            Dim depth = 0
            For j = k To t.Count - 1
                If t(j).Kw("CASE") Then depth += 1
                If t(j).Kw("END") Then depth -= 1 : If depth = 0 Then Return j
            Next
            Return t.Count - 1
        End Function

        Private Function FindCaseStart(k As Integer) As Integer
            Dim depth = 0
            For j = k To 0 Step -1
                If t(j).Kw("END") Then depth += 1
                If t(j).Kw("CASE") Then depth -= 1 : If depth = 0 Then Return j
            Next
            Return -1
        End Function

        ' Index after the operand starting at k / before the operand ending at k.
        Private Function SkipRight(k As Integer) As Integer
            If k >= t.Count Then Return k
            Dim x = t(k)
            If x.Kw("-") Then Return SkipRight(k + 1)
            If x.Kw("(") Then Return Match(t, k) + 1
            If x.Kw("CASE") Then Return FindCaseEnd(k) + 1
            If x.IsName Then
                Dim e = ChainEnd(t, k)
                If e < t.Count AndAlso t(e).Kw("(") Then Return Match(t, e) + 1
                Return e
            End If
            Return k + 1
        End Function

        Private Function SkipLeft(k As Integer) As Integer
            If k < 0 Then Return k
            Dim x = t(k)
            If x.Kw(")") Then
                Dim p = Match(t, k)
                Return If(p > 0 AndAlso t(p - 1).Kind = TK.Word AndAlso Not t(p - 1).Kw("IN", "EXISTS"), p - 2, p - 1)
            End If
            If x.Kw("END") Then Return FindCaseStart(k) - 1
            Dim j = k - 1
            While j >= 1 AndAlso t(j).Kw(".") AndAlso t(j - 1).IsName : j -= 2 : End While
            Return j
        End Function
#End Region
    End Class
End Namespace
