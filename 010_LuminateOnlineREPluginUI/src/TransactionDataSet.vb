' Holds one grid of transaction data: column headers, rows, the position of the primary key within
' a row and a transaction count. All of it is fixed at construction and exposed through read-only
' properties.
Imports Eltelix.PIA.RE7.LO_SCWrap

''' <summary>
''' A simple container to hold transaction datasets
''' </summary>
<CLSCompliant(False)> _
Public Class TransactionDataSet
    Private moTransactionType As BuiltinTransactionType

    Private moColumns() As GridColumnHeader
    Private moRows() As GridRow
    Private mGridRowLocation_PrimaryKey As Integer
    Private miTxnCount As Integer

    Public ReadOnly Property ColumnHeaders As GridColumnHeader()
        Get
            Return moColumns
        End Get
    End Property
    Public ReadOnly Property Rows As GridRow()
        Get
            Return moRows
        End Get
    End Property

    Public ReadOnly Property GridRowLocation_PrimaryKey As Integer
        Get
            Return mGridRowLocation_PrimaryKey
        End Get
    End Property

    Public ReadOnly Property TransactionCount As Integer
        Get
            Return miTxnCount
        End Get
    End Property

    ''' <summary>
    ''' Copies the lists into new arrays, so later changes to the lists do not alter this object. A
    ''' null or empty list leaves its array Nothing, so ColumnHeaders or Rows then return Nothing.
    ''' The key position and count are stored without checks.
    ''' </summary>
    Public Sub New(ByVal oColumnHeaders As List(Of GridColumnHeader), ByVal oRows As List(Of GridRow), ByVal iGridRow_PrimaryKey As Integer, ByVal iTxnCount As Integer)
        If oColumnHeaders IsNot Nothing AndAlso oColumnHeaders.Count > 0 Then
            ReDim Me.moColumns(oColumnHeaders.Count - 1)
            oColumnHeaders.CopyTo(Me.moColumns)
        End If
        If oRows IsNot Nothing AndAlso oRows.Count > 0 Then
            ReDim moRows(oRows.Count - 1)
            oRows.CopyTo(moRows)
        End If
        Me.mGridRowLocation_PrimaryKey = iGridRow_PrimaryKey
        Me.miTxnCount = iTxnCount
    End Sub
End Class
