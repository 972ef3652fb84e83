' Stand-in for ADODB (the ADO COM library): a forward-only Recordset over a DataTable, with
' the members 004's export calls (Fields, EOF, MoveNext).
Namespace ADODB
    Public Class Recordset
        Private ReadOnly _table As DataTable
        Private _position As Integer

        Public Sub New(table As DataTable)
            _table = table
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return _position >= _table.Rows.Count
            End Get
        End Property

        Public Sub MoveNext()
            ' Here this only increments, even past the end. ADO raises an error when MoveNext is
            ' called while EOF is already True.
            _position += 1
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        Friend Function Value(index As Integer) As Object
            Return _table.Rows(_position)(index)
        End Function

        Friend ReadOnly Property Table As DataTable
            Get
                Return _table
            End Get
        End Property
    End Class

    Public Class Fields
        Private ReadOnly _recordset As Recordset

        Friend Sub New(recordset As Recordset)
            _recordset = recordset
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _recordset.Table.Columns.Count
            End Get
        End Property

        ''' <summary>
        ''' Takes only an ordinal here. ADO's Fields.Item also accepts a field name.
        ''' </summary>
        Default Public ReadOnly Property Item(index As Integer) As Field
            Get
                Return New Field(_recordset, index)
            End Get
        End Property
    End Class

    Public Class Field
        Private ReadOnly _recordset As Recordset
        Private ReadOnly _index As Integer

        Friend Sub New(recordset As Recordset, index As Integer)
            _recordset = recordset
            _index = index
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _recordset.Table.Columns(_index).ColumnName
            End Get
        End Property

        Public ReadOnly Property Value As Object
            Get
                Return _recordset.Value(_index)
            End Get
        End Property
    End Class
End Namespace
