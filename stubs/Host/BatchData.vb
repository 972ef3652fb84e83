' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.BatchData: gift batches.
' A batch is a header (BATCHHEADER), its columns (BATCHFIELD: meta object, field number,
' object ID, in SEQUENCE order) and its cells (BATCHDATA: ROWNUM, COL = the column's SEQUENCE,
' OBJECTID, DATA). Rows are edited as temp records and written when the header is saved; a row's
' gift splits and tributes are GIFTSPLIT/GIFTTRIBUTE rows with its BATCHHEADERID and ROWNUM.
Imports Eltelix.PIA.RE7.BBInterfaces
Imports HostStandIn

Namespace Eltelix.PIA.RE7.BatchData

    Public Class CBatchHeader
        Inherits DataObject

        Private _fields As CBatchFields
        Private _temp As CBatchTemp

        Public Sub New()
            MyBase.New("BATCHHEADER", GetType(EBATCHHEADERFields), "BATCHID")
        End Sub

        Public Overrides Sub Init(sc As IBBSessionContext)
            MyBase.Init(sc)
            Values("STATUS") = 0
            Values("DELETED") = 0
            Values("DATE_ADDED") = Now
            Values("ADDED_BY") = sc.CurrentUserID
        End Sub

        ''' <summary>Loads the (latest) batch whose field holds the value.</summary>
        Public Sub LoadByField(field As bbBATCHUniqueFields, value As Object)
            Dim id = Host.Db.Scalar("SELECT BATCHID FROM BATCHHEADER WHERE " & ColumnOf(field) & " = @p0 ORDER BY BATCHID DESC", value)
            If id Is Nothing OrElse IsDBNull(id) Then Throw New ArgumentException("There is no batch " & CStr(value))
            Load(CInt(id))
            _fields = Nothing
        End Sub

        ''' <summary>Takes the columns (with their defaults) of an existing batch for this new one
        ''' (which gets its own number when saved).</summary>
        Public Sub LoadFromExistingBatch(batchId As Integer)
            Dim other As New CBatchHeader
            other.Init(Context)
            other.Load(batchId)
            For Each f As CBatchField In other.BatchFields
                Dim n = BatchFields.Add()
                For Each c In {"METAOBJECTID", "FIELDNUMBER", "OBJECTID", "OBJECTSEQUENCE", "DEFAULTVALUE", "HIDDEN"}
                    n.ValuesOf(c) = f.ValuesOf(c)
                Next
            Next
        End Sub

        Public ReadOnly Property BatchFields As CBatchFields
            Get
                If _fields Is Nothing Then
                    _fields = New CBatchFields
                    _fields.LoadFor(Context, RowID, "SEQUENCE")
                End If
                Return _fields
            End Get
        End Property

        ''' <summary>The rows of the batch as the temp batch holds them.</summary>
        Public Function TempRecords(batchTemp As CBatchTemp) As CTempRecords
            _temp = batchTemp
            Return batchTemp.Records
        End Function

        ''' <summary>Saves the header (a new batch gets the next free number), its columns and,
        ''' when a temp batch is attached, its rows.</summary>
        Public Overrides Sub Save()
            If String.IsNullOrEmpty(CStr(GetValue("BATCH_NUMBER"))) Then
                Values("BATCH_NUMBER") = CStr(CInt(Host.Db.Scalar("SELECT COUNT(*) FROM BATCHHEADER")) + 1)
                While CInt(Host.Db.Scalar("SELECT COUNT(*) FROM BATCHHEADER WHERE BATCH_NUMBER = @p0", GetValue("BATCH_NUMBER"))) > 0
                    Values("BATCH_NUMBER") = CStr(CInt(GetValue("BATCH_NUMBER")) + 1)
                End While
            End If
            MyBase.Save()
            If _fields IsNot Nothing Then _fields.SaveFor(RowID)
            If _temp IsNot Nothing Then _temp.SaveRows(RowID, BatchFields)
        End Sub

        ''' <summary>Marks the batch deleted (its number can then be used again).</summary>
        Public Overrides Sub Delete()
            If RowID > 0 Then Host.Db.Execute("UPDATE BATCHHEADER SET DELETED = -1 WHERE BATCHID = @p0", RowID)
        End Sub
    End Class

    Public Class CBatchField
        Inherits DataObject

        Public Sub New()
            MyBase.New("BATCHFIELD", GetType(EBatchFieldFields))
        End Sub
    End Class

    Public Class CBatchFields
        Inherits DataObjectList(Of CBatchField)

        Public Sub New()
            MyBase.New("BATCHHEADERID")
        End Sub

        ''' <summary>A new column after the others.</summary>
        Public Overrides Function Add() As CBatchField
            Dim f = MyBase.Add()
            f.Fields(EBatchFieldFields.SEQUENCE) = Count
            Return f
        End Function
    End Class

    ''' <summary>The rows of a batch being edited ("temp DB").</summary>
    Public Class CBatchTemp
        Private _header As CBatchHeader
        Friend ReadOnly Records As New CTempRecords

        Public Sub Init(sc As IBBSessionContext, header As CBatchHeader, Optional unused As String = "")
            _header = header
        End Sub

        Public Sub CloseDown()
            _header = Nothing
        End Sub

        ''' <summary>Reads the batch's cells into rows, and adds the empty row for a new entry.</summary>
        Public Sub LoadBatchIntoTempDB()
            Records.Items.Clear()
            Dim row As CTempRecord = Nothing, lastRow = -1
            For Each r As DataRow In Host.Db.Query("SELECT ROWNUM, COL, DATA FROM BATCHDATA WHERE BATCHHEADERID = @p0 ORDER BY ROWNUM, COL", _header.RowID).Rows
                If CInt(r(0)) <> lastRow Then
                    row = New CTempRecord
                    Records.Items.Add(row)
                    lastRow = CInt(r(0))
                End If
                row.Cells(CInt(r(1))) = If(IsDBNull(r(2)), Nothing, CStr(r(2)))
            Next
            For Each r As DataRow In Host.Db.Query("SELECT * FROM GIFTSPLIT WHERE BATCHHEADERID = @p0", _header.RowID).Rows
                Records.Items(CInt(r("ROWNUM")) - 1).GiftSplits.Add().LoadRow(r)
            Next
            For Each r As DataRow In Host.Db.Query("SELECT * FROM GIFTTRIBUTE WHERE BATCHHEADERID = @p0", _header.RowID).Rows
                Records.Items(CInt(r("ROWNUM")) - 1).Tributes.Add().LoadRow(r)
            Next
            Records.Items.Add(New CTempRecord)
        End Sub

        ''' <summary>Writes every row with data as the batch's cells, with its splits and tributes.</summary>
        Friend Sub SaveRows(batchId As Integer, fields As CBatchFields)
            For Each t In {"BATCHDATA", "GIFTSPLIT", "GIFTTRIBUTE"}
                Host.Db.Execute("DELETE FROM " & t & " WHERE BATCHHEADERID = @p0", batchId)
            Next
            Dim rowNum = 0, id = CInt(Host.Db.Scalar("SELECT COALESCE(MAX(BATCHDATAID), 0) FROM BATCHDATA"))
            For Each rec In Records.Items.Where(Function(x) x.Cells.Count > 0)
                rowNum += 1
                For Each cell In rec.Cells
                    Dim objectId = If(cell.Key <= fields.Count, fields(cell.Key).ValuesOf("OBJECTID"), Nothing)
                    id += 1
                    Host.Db.Execute("INSERT INTO BATCHDATA (BATCHDATAID, BATCHHEADERID, ROWNUM, COL, OBJECTID, DATA) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                                    id, batchId, rowNum, cell.Key, If(objectId, 0), cell.Value)
                Next
                For Each child As DataObject In rec.GiftSplits.Cast(Of DataObject).Concat(rec.Tributes.Cast(Of DataObject))
                    child.ValuesOf("BATCHHEADERID") = batchId
                    child.ValuesOf("ROWNUM") = rowNum
                    child.Save()
                Next
            Next
        End Sub
    End Class

    ''' <summary>The rows of a batch; the last one is always the empty row for a new entry, so a
    ''' batch with n gifts has n + 1 rows. Add fills that row and appends a new empty one.</summary>
    Public Class CTempRecords
        Implements IEnumerable

        Friend ReadOnly Items As New List(Of CTempRecord)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As CTempRecord
            Get
                Return Items(index - 1)
            End Get
        End Property

        Public Function Add() As CTempRecord
            If Items.Count = 0 OrElse Items(Items.Count - 1).Cells.Count > 0 Then Items.Add(New CTempRecord)
            Items.Add(New CTempRecord)
            Return Items(Items.Count - 2)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    ''' <summary>One row of a batch: Fields(n) is the cell of column n (1-based, the order of the
    ''' header's BatchFields).</summary>
    Public Class CTempRecord
        Friend ReadOnly Cells As New SortedDictionary(Of Integer, String)
        Public ReadOnly Property GiftSplits As New GiftData.CGiftSplits
        Public ReadOnly Property Tributes As New GiftData.CGiftTributes

        Default Public Property Fields(column As Integer) As Object
            Get
                Dim v As String = Nothing
                Cells.TryGetValue(column, v)
                Return v
            End Get
            Set(value As Object)
                If value Is Nothing OrElse IsDBNull(value) Then Cells.Remove(column) Else Cells(column) = CStr(value)
            End Set
        End Property

        Public Sub CloseDown()
        End Sub
    End Class

    Public Enum EBATCHHEADERFields
        BATCHID = 1
        Batch_ID = 1
        BATCH_NUMBER = 2
        BATCH_TYPE = 3
        STATUS = 4
        Batch_Status = 4
        DELETED = 5
        Total_Count = 5
        PROJECTED_ITEM_QTY = 6
        PROJECTED_TOTAL_AMOUNT = 7
        DATE_ADDED = 8
        ADDED_BY = 9
    End Enum

    Public Enum bbBATCHUniqueFields
        BATCH_fld_BATCH_NUMBER = 2
    End Enum

    Public Enum EBatchFieldFields
        ID = 1
        BATCHHEADERID = 2
        SEQUENCE = 3
        METAOBJECTID = 4
        FIELDNUMBER = 5
        BatchFieldNumber = 5
        OBJECTID = 6
        OBJECTSEQUENCE = 7
        DEFAULTVALUE = 8
        HIDDEN = 9
    End Enum
End Namespace
