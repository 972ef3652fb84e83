' Part of the stand-in for the host's SQL Server database (see Database.vb): what a statement
' returns, with SQL Server column types - the declared T-SQL type where SQLite gives one, else
' inferred from the values - so that readers (GetInt32, GetString, GetBoolean, GetDateTime,
' GetDecimal, GetGuid) and DataTables see what they would on the host.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace HostDatabase

    Friend Enum ColType
        Int
        BigInt
        SmallInt
        TinyInt
        Bit
        Dec
        Float
        Text
        DateTime
        DateOnly
        Guid
        Binary
    End Enum

    Friend Class Column
        Public Name As String, Type As ColType
        Public Size As Integer = -1     ' characters of Text (bytes of Binary); -1 = MAX
        ''' <summary>
        ''' Precision is never taken from a declaration here, so a decimal(10,2) column reports
        ''' precision 38 with scale 2, while SQL Server reports the declared precision 10.
        ''' </summary>
        Public Precision As Byte = 38, Scale As Byte

        Public ReadOnly Property ClrType As Type
            Get
                Select Case Type
                    Case ColType.Int : Return GetType(Integer)
                    Case ColType.BigInt : Return GetType(Long)
                    Case ColType.SmallInt : Return GetType(Short)
                    Case ColType.TinyInt : Return GetType(Byte)
                    Case ColType.Bit : Return GetType(Boolean)
                    Case ColType.Dec : Return GetType(Decimal)
                    Case ColType.Float : Return GetType(Double)
                    Case ColType.DateTime, ColType.DateOnly : Return GetType(Date)
                    Case ColType.Guid : Return GetType(Guid)
                    Case ColType.Binary : Return GetType(Byte())
                    Case Else : Return GetType(String)
                End Select
            End Get
        End Property
    End Class

    Friend Class Result
        Public Columns As List(Of Column)   ' Nothing for a statement that returns no rows
        Public ReadOnly Rows As New List(Of Object())
        Public Count As Integer = -1         ' rows affected by INSERT/UPDATE/DELETE
        Public Cmd As Integer = 193          ' TDS command of the DONE token (SELECT, INSERT...)

        Private Shared ReadOnly DatePattern As New Regex("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d(\.\d+)?$")
        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Public Shared Function FromReader(r As SqliteDataReader) As Result
            Dim res As New Result With {.Columns = New List(Of Column)}
            Dim n = r.FieldCount, decl(n - 1) As String
            For i = 0 To n - 1
                ' SQLite names an expression by its text and a repeated name x:1; SQL Server leaves the first unnamed
                Dim name = Regex.Replace(r.GetName(i), ":\d+$", "")
                res.Columns.Add(New Column With {.Name = If(name.Contains("("), "", name)})
                decl(i) = r.GetDataTypeName(i)
            Next
            While r.Read()
                Dim row(n - 1) As Object
                For i = 0 To n - 1
                    row(i) = Raw(r, i)
                Next
                res.Rows.Add(row)
            End While
            For col = 0 To n - 1
                Dim i = col, c = res.Columns(i)
                If Not FromDecl(decl(i), c) Then Infer(res.Rows, i, c)
                If c.Type = ColType.Int OrElse c.Type = ColType.SmallInt OrElse c.Type = ColType.TinyInt Then
                    If res.Rows.Any(Function(x) TypeOf x(i) Is Long AndAlso (CLng(x(i)) > Integer.MaxValue OrElse CLng(x(i)) < Integer.MinValue)) Then c.Type = ColType.BigInt
                End If
                Try
                    For Each row In res.Rows
                        row(i) = Normalize(row(i), c)
                    Next
                Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                    ' SQL Server refuses such a value when it is stored, so a typed column there
                    ' never holds one; here the whole column is reported as nvarchar(max) instead.
                    c.Type = ColType.Text ' a value the declared type cannot hold: the column goes as text
                    c.Size = -1
                    For Each row In res.Rows
                        row(i) = Normalize(row(i), c)
                    Next
                End Try
                If c.Type = ColType.Text AndAlso c.Size > 0 Then
                    Dim longest = res.Rows.Select(Function(x) If(TypeOf x(i) Is String, CStr(x(i)).Length, 0)).DefaultIfEmpty(0).Max()
                    ' A stored string longer than its declared length widens the column to 4000 or
                    ' MAX here, while SQL Server refuses to store it with a truncation error.
                    If longest > c.Size Then c.Size = If(longest <= 4000, 4000, -1)
                End If
            Next
            Return res
        End Function

        ' Mono.Data.Sqlite converts by the declared type; a value that does not fit falls back.
        Private Shared Function Raw(r As SqliteDataReader, i As Integer) As Object
            Try
                Return r.GetValue(i)
            Catch ex As Exception When TypeOf ex Is OverflowException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException
                Try
                    Return r.GetInt64(i)
                Catch
                    Try
                        Return r.GetString(i)
                    Catch
                        Return DBNull.Value
                    End Try
                End Try
            End Try
        End Function

        Private Shared Function FromDecl(decl As String, c As Column) As Boolean
            If String.IsNullOrEmpty(decl) Then Return False
            Dim u = decl.ToUpperInvariant(), args As String() = {}, p = u.IndexOf("("c)
            If p >= 0 Then
                args = u.Substring(p + 1).TrimEnd(")"c).Split(","c)
                u = u.Substring(0, p)
            End If
            Dim arg0 = If(args.Length > 0, CInt(Val(args(0))), -1)
            Select Case u.Trim()
                Case "INT", "INTEGER", "MEDIUMINT" : c.Type = ColType.Int
                Case "BIGINT" : c.Type = ColType.BigInt
                Case "SMALLINT" : c.Type = ColType.SmallInt
                Case "TINYINT" : c.Type = ColType.TinyInt
                Case "BIT", "BOOLEAN" : c.Type = ColType.Bit
                Case "DECIMAL", "NUMERIC"
                    c.Type = ColType.Dec
                    c.Scale = CByte(If(args.Length > 1, Val(args(1)), 0))
                Case "MONEY", "SMALLMONEY"
                    c.Type = ColType.Dec
                    c.Scale = 4
                Case "FLOAT", "REAL", "DOUBLE" : c.Type = ColType.Float
                ' A datetimeoffset is read as a plain Date here and loses its offset, whereas SQL
                ' Server returns a DateTimeOffset.
                Case "DATETIME", "DATETIME2", "SMALLDATETIME", "DATETIMEOFFSET" : c.Type = ColType.DateTime
                Case "DATE" : c.Type = ColType.DateOnly
                Case "UNIQUEIDENTIFIER" : c.Type = ColType.Guid
                Case "VARBINARY", "BINARY", "IMAGE", "BLOB", "TIMESTAMP", "ROWVERSION"
                    c.Type = ColType.Binary
                    c.Size = If(arg0 > 0 AndAlso arg0 <= 8000, arg0, -1)
                Case Else
                    If Not IsTextType(u) Then Return False
                    c.Type = ColType.Text
                    c.Size = If(arg0 > 0 AndAlso arg0 <= 4000, arg0, -1)
            End Select
            Return True
        End Function

        ' No declared type (an expression): all integers -> int (bigint beyond int32), any real ->
        ' float, decimals -> decimal, strings -> nvarchar (datetime when all read 'yyyy-MM-dd HH:mm:ss').
        Private Shared Sub Infer(rows As List(Of Object()), i As Integer, c As Column)
            Dim total = 0, ints = 0, reals = 0, decs = 0, strs = 0, dateStrs = 0, bins = 0, bools = 0, dates = 0, guids = 0
            For Each row In rows
                Dim v = row(i)
                If v Is Nothing OrElse v Is DBNull.Value Then Continue For
                total += 1
                If TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then
                    ints += 1
                ElseIf TypeOf v Is Double OrElse TypeOf v Is Single Then
                    reals += 1
                ElseIf TypeOf v Is Decimal Then
                    decs += 1
                    c.Scale = Math.Max(c.Scale, CByte((Decimal.GetBits(CDec(v))(3) >> 16) And &HFF))
                ElseIf TypeOf v Is String Then
                    strs += 1
                    If DatePattern.IsMatch(CStr(v)) Then dateStrs += 1
                ElseIf TypeOf v Is Byte() Then
                    bins += 1
                ElseIf TypeOf v Is Boolean Then
                    bools += 1
                ElseIf TypeOf v Is Date Then
                    dates += 1
                ElseIf TypeOf v Is Guid Then
                    guids += 1
                End If
            Next
            c.Type = ColType.Int
            If strs > 0 Then
                ' A text expression whose every non-null value looks like yyyy-MM-dd HH:mm:ss is
                ' typed datetime here, while in SQL Server a string expression stays a string
                ' whatever it contains.
                c.Type = If(dateStrs = total, ColType.DateTime, ColType.Text)
            ElseIf bins > 0 Then
                c.Type = ColType.Binary
            ElseIf total > 0 AndAlso dates = total Then
                c.Type = ColType.DateTime
            ElseIf total > 0 AndAlso bools = total Then
                c.Type = ColType.Bit
            ElseIf total > 0 AndAlso guids = total Then
                c.Type = ColType.Guid
            ElseIf reals > 0 Then
                c.Type = ColType.Float
            ElseIf decs > 0 Then
                c.Type = ColType.Dec
            End If
            If c.Type = ColType.Text Then c.Size = If(rows.All(Function(x) Not TypeOf x(i) Is String OrElse CStr(x(i)).Length <= 4000), 4000, -1)
        End Sub

        ''' <summary>A value as the column's .NET type (throws when it cannot be).</summary>
        Public Shared Function Normalize(v As Object, c As Column) As Object
            If v Is Nothing OrElse v Is DBNull.Value Then Return DBNull.Value
            Select Case c.Type
                Case ColType.Int : Return Convert.ToInt32(v, Inv)
                Case ColType.BigInt : Return Convert.ToInt64(v, Inv)
                Case ColType.SmallInt : Return Convert.ToInt16(v, Inv)
                Case ColType.TinyInt : Return Convert.ToByte(v, Inv)
                Case ColType.Bit
                    If TypeOf v Is String AndAlso Not IsNumeric(v) Then Return Boolean.Parse(CStr(v))
                    Return Convert.ToDouble(v, Inv) <> 0
                Case ColType.Dec : Return Convert.ToDecimal(v, Inv)
                Case ColType.Float : Return Convert.ToDouble(v, Inv)
                Case ColType.DateTime, ColType.DateOnly
                    Dim d = If(TypeOf v Is Date, CDate(v), Date.Parse(CStr(v), Inv))
                    Return If(c.Type = ColType.DateOnly, d.Date, d)
                Case ColType.Guid : Return If(TypeOf v Is Guid, v, New Guid(CStr(v)))
                Case ColType.Binary : Return If(TypeOf v Is Byte(), v, System.Text.Encoding.UTF8.GetBytes(Text(v)))
                Case Else : Return Text(v)
            End Select
        End Function

        ''' <summary>A value as text, the way the host's database converts it.</summary>
        Public Shared Function Text(v As Object) As String
            ' Dates come out as yyyy-MM-dd HH:mm:ss.fff. That matches SQL Server's CONVERT style
            ' 121, but not the default style 0 (mon dd yyyy hh:miAM) that a plain CAST of a
            ' datetime to text uses there.
            If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", Inv)
            If TypeOf v Is Double Then Return CDbl(v).ToString("R", Inv)
            If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
            If TypeOf v Is Guid Then Return v.ToString().ToUpperInvariant()
            If TypeOf v Is Byte() Then Return "0x" & BitConverter.ToString(CType(v, Byte())).Replace("-", "")
            Return Convert.ToString(v, Inv)
        End Function

        Public Function ToDataTable() As DataTable
            Dim dt As New DataTable()
            For k = 0 To Columns.Count - 1
                Dim nm = If(String.IsNullOrEmpty(Columns(k).Name), "Column" & (k + 1), Columns(k).Name), n = nm, j = 1
                While dt.Columns.Contains(n)
                    n = nm & j
                    j += 1
                End While
                dt.Columns.Add(n, Columns(k).ClrType)
            Next
            For Each row In Rows
                dt.Rows.Add(row)
            Next
            Return dt
        End Function
    End Class
End Namespace
