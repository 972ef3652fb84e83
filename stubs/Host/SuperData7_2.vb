' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.SuperData7_2: the session's
' "super data" object that runs SQL over the host database and reads its results as record sets.
Imports HostStandIn

Namespace Eltelix.PIA.RE7.SuperData7_2

    Public Class CSuperData
        Public ReadOnly Property DataSets As New CDataSets

        Public Sub ExecuteSQLStatement(sql As String)
            Host.Db.Execute(sql)
        End Sub
    End Class

    Public Class CDataSets
        ''' <summary>A record set over the query, its ? marks bound in order to the values given; with the
        ''' open-now flag (&amp;H1000) it is open at once.</summary>
        Public Function Add(sql As String, Optional flags As sudRecordsetFlags = 0, Optional unused As String = "", Optional unused2 As Integer = 0, Optional values() As Object = Nothing) As CDataSet
            Dim d As New CDataSet(sql, If(values, {}))
            If (flags And sudRecordsetFlags.sudFlagOpenNow) <> 0 Then d.OpenDataSet()
            Return d
        End Function
    End Class

    ''' <summary>The rows of a query, read forward from the first.</summary>
    Public Class CDataSet
        Private ReadOnly _sql As String
        Private ReadOnly _values() As Object
        Private _rows As DataTable
        Private _row As Integer

        Friend Sub New(sql As String, values() As Object)
            _sql = sql
            _values = values
        End Sub

        Public Sub OpenDataSet()
            _rows = Host.Db.Query(_sql, _values)
            _row = 0
        End Sub

        Public ReadOnly Property Eof As Boolean
            Get
                Return _rows Is Nothing OrElse _row >= _rows.Rows.Count
            End Get
        End Property

        ''' <summary>The value of a column of the current row (Nothing for NULL, or past the last row).</summary>
        Public ReadOnly Property FastFields(column As Integer) As Object
            Get
                If Eof Then Return Nothing
                Dim v = _rows.Rows(_row)(column)
                Return If(IsDBNull(v), Nothing, v)
            End Get
        End Property

        ''' <summary>Moves to the next row; False when there is none.</summary>
        Public Function MoveNext2() As Boolean
            _row += 1
            Return Not Eof
        End Function

        Public Sub MoveLast()
            If _rows IsNot Nothing AndAlso _rows.Rows.Count > 0 Then _row = _rows.Rows.Count - 1
        End Sub

        Public Sub CloseDS()
            _rows = Nothing
        End Sub
    End Class

    Public Enum sudRecordsetFlags
        sudFlagOpenNow = &H1000
    End Enum
End Namespace
