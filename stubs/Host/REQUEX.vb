' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.REQUEX: the query engine.
' A statement's select, filter and sort fields name query fields by number; QUERYFIELDS (in the
' host database) gives each its SQL expression and the joins it needs. BuildUserQuerySQL writes
' the SELECT over DBO.RECORDS AS RECORDS. Also saved queries, record lists and the organization
' matcher (COPXDonation).
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData
Imports HostStandIn

Namespace Eltelix.PIA.RE7.REQUEX

    Public Class CQueryHeader
        Public Property QueryType As bbQueryTypes
        Public Property QueryFormat As EQFormats
        ''' <summary>Deceased constituents are found like any others; filters on the deceased
        ''' field (1527) pick them out.</summary>
        Public Property DeceasedConstituents As Boolean
    End Class

    Public Class _CQueryServer
        Implements IBBQueryServer

        Private ReadOnly _header As New CQueryHeader

        Public Sub Init(sc As IBBSessionContext)
        End Sub

        Public Sub CloseDown()
        End Sub

        Public ReadOnly Property QueryHeader As CQueryHeader Implements IBBQueryServer.QueryHeader
            Get
                Return _header
            End Get
        End Property

        ''' <summary>Writes the statement's SQL into sql.</summary>
        Public Sub BuildUserQuerySQL(statement As CSqlStmt, header As CQueryHeader, ByRef sql As String, Optional unused As Boolean = False, Optional unused2 As String = "")
            sql = statement.BuildSql()
        End Sub
    End Class

    <Runtime.InteropServices.ProgId("requex7.cqueryserver")>
    Public Class CQueryServer
        Inherits _CQueryServer
    End Class

    ''' <summary>A query statement: select, filter and sort fields over constituent records.</summary>
    Public Class _CSqlStmt
        Public ReadOnly Property SelectFields As New CSelectFields
        Public ReadOnly Property FilterFields As New CFilterFields
        Public ReadOnly Property SortFields As New CSortFields

        Public Sub Init(sc As IBBSessionContext, Optional unused As Boolean = False)
        End Sub

        Public Sub CloseDown()
        End Sub

        ''' <summary>The SELECT of the select fields (the record ID when there are none) with the
        ''' joins they and the filter fields need, over constituent records only (a relationship's
        ''' non-constituent record is no query's result, as in the host's search screen), the
        ''' filters as WHERE, in record order. The upper-case WHERE appears once only: callers find
        ''' the filter by it.</summary>
        Friend Function BuildSql() As String
            Dim joins As New List(Of String)
            Dim aliases As New Dictionary(Of String, String)
            Dim expr = Function(fieldId As Integer) As String
                           Dim t = Host.Db.Query("SELECT EXPRESSION, JOINS FROM QUERYFIELDS WHERE ID = @p0", fieldId)
                           If t.Rows.Count = 0 Then Throw New ArgumentException("No query field " & fieldId)
                           Dim e = CStr(t.Rows(0)(0))
                           For Each j In CStr(If(IsDBNull(t.Rows(0)(1)), "", t.Rows(0)(1))).Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                               e = AddJoin(j.Trim(), e, joins, aliases)
                           Next
                           Return e
                       End Function
            Dim cols = If(SelectFields.Count = 0, "RECORDS.ID", String.Join(", ", SelectFields.Items.Select(Function(f) SelectExpression(f, expr))))
            Dim where As New Text.StringBuilder
            For i = 1 To FilterFields.Count
                Dim f = FilterFields(i)
                If i > 1 Then where.Append(If(f.Connector = ESQLCompare.ESQAndOr, " OR ", " AND "))
                where.Append(If(f.AddExtraParenL2, "(", "")).Append(If(f.LeftParen, "(", ""))
                where.Append(expr(f.FieldID)).Append(If(f.Operator = bbSQLOperators.EQEQStartsWithString, " LIKE " & Literal(CStr(f.Value) & "%"), " = " & Literal(f.Value)))
                where.Append(If(f.RightParen, ")", "")).Append(If(f.AddExtraParenR2, ")", ""))
            Next
            Return "SELECT " & cols & " FROM DBO.RECORDS AS RECORDS" & String.Concat(joins.Select(Function(j) " " & j)) &
                   " WHERE RECORDS.IS_CONSTITUENT <> 0 AND (" & If(where.Length = 0, "1 = 1", where.ToString()) & ") ORDER BY RECORDS.ID"
        End Function

        Private Shared Function SelectExpression(f As CSelectField, expr As Func(Of Integer, String)) As String
            If f.PhoneType <> 0 Then Return "(select MIN(P.NUMBER1) from DBO.CONSTIT_ADDRESS_PHONES AS P inner join DBO.CONSTIT_ADDRESS AS CA on CA.ID = P.CONSTIT_ADDRESS_ID" &
                " inner join DBO.TABLEENTRIES AS T on T.LONGDESCRIPTION = P.PHONE_TYPE where CA.CONSTIT_ID = RECORDS.ID and CA.PREFERRED <> 0 and T.TABLEENTRIESID = " & f.PhoneType & ")"
            If f.AttributeType = 0 Then Return expr(f.FieldID)
            Return "(select MIN(A.TEXT) from DBO.CONSTITUENTATTRIBUTES AS A where A.PARENTID = RECORDS.ID and A.ATTRIBUTETYPESID = " & CInt(f.AttributeType) & ")"
        End Function

        ''' <summary>The join a query field needs; PHONES and STATES joins get a T_n alias that the
        ''' field's expression names as T_.</summary>
        Private Shared Function AddJoin(name As String, expression As String, joins As List(Of String), aliases As Dictionary(Of String, String)) As String
            Dim a As String = Nothing
            If Not aliases.TryGetValue(name, a) Then
                a = If(name = "PHONES" OrElse name = "STATES", "T_" & (aliases.Count + 1), name)
                Select Case name
                    Case "CAPREFERRED"
                        joins.Add("LEFT OUTER JOIN DBO.CONSTIT_ADDRESS AS CAPREFERRED ON CAPREFERRED.CONSTIT_ID = RECORDS.ID AND CAPREFERRED.PREFERRED <> 0")
                    Case "QSPOUSE"
                        joins.Add("LEFT OUTER JOIN DBO.QSPOUSE AS QSPOUSE ON QSPOUSE.CONSTIT_ID = RECORDS.ID")
                    Case "QBUSINESS"
                        joins.Add("LEFT OUTER JOIN DBO.QBUSINESS AS QBUSINESS ON QBUSINESS.CONSTIT_ID = RECORDS.ID")
                    Case "PHONES"
                        If Not aliases.ContainsKey("CAPREFERRED") Then AddJoin("CAPREFERRED", "", joins, aliases)
                        joins.Add("LEFT OUTER JOIN DBO.CONSTIT_ADDRESS_PHONES AS " & a & " ON " & a & ".CONSTIT_ADDRESS_ID = CAPREFERRED.ID")
                    Case "STATES"
                        If Not aliases.ContainsKey("CAPREFERRED") Then AddJoin("CAPREFERRED", "", joins, aliases)
                        joins.Add("LEFT OUTER JOIN DBO.STATES AS " & a & " ON " & a & ".SHORTDESCRIPTION = CAPREFERRED.STATE")
                    Case Else
                        Throw New ArgumentException("No query join " & name)
                End Select
                aliases(name) = a
            End If
            Return If(a.StartsWith("T_"), expression.Replace("T_.", a & "."), expression)
        End Function

        Private Shared Function Literal(v As Object) As String
            If TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Long OrElse TypeOf v Is Boolean Then Return CStr(CInt(v))
            Return "'" & CStr(v).Replace("'", "''") & "'"
        End Function
    End Class

    <Runtime.InteropServices.ProgId("requex7.csqlstmt")>
    Public Class CSqlStmt
        Inherits _CSqlStmt
    End Class

    Public Class CFilterField
        Public Property FieldID As Integer
        Public Property [Operator] As bbSQLOperators
        Public Property Connector As ESQLCompare
        Public Property LeftParen As Boolean
        Public Property RightParen As Boolean
        Public Property Value As Object
        Public Property AddExtraParenL2 As Boolean
        Public Property AddExtraParenR2 As Boolean
    End Class

    ''' <summary>The filters of a statement: field, comparison, the AND/OR that joins it to the previous
    ''' filter, parentheses and the value.</summary>
    Public Class CFilterFields
        Private ReadOnly _items As New List(Of CFilterField)

        Public Function Add(fieldId As Integer, op As bbSQLOperators, connector As ESQLCompare, leftParen As Boolean, rightParen As Boolean, value As Object) As CFilterField
            Dim f As New CFilterField With {.FieldID = fieldId, .Operator = op, .Connector = connector, .LeftParen = leftParen, .RightParen = rightParen, .Value = value}
            _items.Add(f)
            Return f
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As CFilterField
            Get
                Return _items(index - 1)
            End Get
        End Property

        Public Sub Clear()
            _items.Clear()
        End Sub
    End Class

    Public Class CSelectField
        Public Property FieldID As Integer
        ''' <summary>For an attribute column: the attribute type whose value it shows.</summary>
        Public Property AttributeType As Integer
        ''' <summary>For a phone column: the phone type (TABLEENTRIESID) whose number it shows.</summary>
        Public Property PhoneType As Integer
    End Class

    Public Class _CSelectFields
        Friend ReadOnly Items As New List(Of CSelectField)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Sub Clear()
            Items.Clear()
        End Sub
    End Class

    Public Class CSelectFields
        Inherits _CSelectFields

        Public Function Add(fieldId As Integer) As CSelectField
            Dim f As New CSelectField With {.FieldID = fieldId}
            Items.Add(f)
            Return f
        End Function
    End Class

    ''' <summary>Results come in record order; no sort fields are kept.</summary>
    Public Class _CSortFields
        Public Sub Clear()
        End Sub
    End Class

    Public Class CSortFields
        Inherits _CSortFields
    End Class

    ''' <summary>Records picked by a WHERE over RECORDS, in name order.</summary>
    Public Class _CRecords
        Implements IEnumerable, IBBFieldDefer

        Private ReadOnly _ids As New List(Of Integer)
        Private _sc As IBBSessionContext

        Public Sub Init(sc As IBBSessionContext, Optional order As TopViewFilter_Record = TopViewFilter_Record.TopView_RecordOrd_NameCls, Optional where As String = "", Optional unused As Boolean = False)
            _sc = sc
            _ids.Clear()
            For Each r As DataRow In Host.Db.Query("SELECT ID FROM RECORDS" & If(String.IsNullOrWhiteSpace(where), "", " WHERE " & where) & " ORDER BY SORT_NAME, ID").Rows
                _ids.Add(CInt(r(0)))
            Next
        End Sub

        Public Sub CloseDown()
            _ids.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _ids.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _ids.Select(Function(id)
                                   Dim r As New CRecord
                                   r.Init(_sc)
                                   r.Load(id, True)
                                   Return r
                               End Function).GetEnumerator()
        End Function

        ''' <summary>Every field is read with the record, so nothing is deferred.</summary>
        Public Sub DeferFields() Implements IBBFieldDefer.DeferFields
        End Sub

        Public Sub RequestException(field As Integer) Implements IBBFieldDefer.RequestException
        End Sub
    End Class

    Public Class CRecords
        Inherits _CRecords
    End Class

    ''' <summary>A saved query (QUERIES).</summary>
    Public Class CQueryObject
        Inherits DataObject

        Public Sub New()
            MyBase.New("QUERIES", GetType(Query))
        End Sub
    End Class

    ''' <summary>Matches a company name to an organization: the constituent's organization
    ''' relationship of that name, else an organization record of that name.</summary>
    <Runtime.InteropServices.ProgId("REOPXData7.COPXDonation")>
    Public Class COPXDonation
        Implements IBBTopObject, IBBDataObject

        Private ReadOnly _values As New Dictionary(Of Integer, Object)

        Public Sub Init(sc As IBBSessionContext) Implements IBBTopObject.Init
        End Sub

        Public Sub CloseDown() Implements IBBTopObject.CloseDown, IBBDataObject.CloseDown
        End Sub

        Default Public Property Fields(field As Integer) As Object Implements IBBDataObject.Fields
            Get
                Dim v As Object = Nothing
                _values.TryGetValue(field, v)
                Return v
            End Get
            Set(value As Object)
                _values(field) = value
            End Set
        End Property

        Public Sub AutoMatchCompanyToOrgRelationship()
            Dim name = CStr(Fields(EOPXDONATIONFldsFromDorrivo2.EFldOPXDonationFirmName))
            Dim id = Host.Db.Scalar("SELECT X.ID FROM CONSTIT_RELATIONSHIPS R INNER JOIN RECORDS X ON X.ID = R.RELATION_ID WHERE R.CONSTIT_ID = @p0 AND R.RELATION_TYPE = 'O' AND UPPER(X.ORG_NAME) = UPPER(@p1) ORDER BY R.ID",
                                    CInt(If(Fields(EOPXDONATIONFldsFromDorrivo2.EFldOPXDonationConstitID), 0)), If(name, ""))
            If id Is Nothing OrElse IsDBNull(id) Then id = Host.Db.Scalar("SELECT ID FROM RECORDS WHERE KEY_INDICATOR = 'O' AND UPPER(ORG_NAME) = UPPER(@p0) ORDER BY ID", If(name, ""))
            Fields(EOPXDONATIONFldsFromDorrivo2.EFldOPXDonationOrgRecordID) = If(id Is Nothing OrElse IsDBNull(id), 0, CInt(id))
        End Sub

        Public ReadOnly Property MetaField As IBBMetaField Implements IBBDataObject.MetaField
            Get
                Return Nothing
            End Get
        End Property

        Public Property Dirty As Boolean Implements IBBDataObject.Dirty

        Public ReadOnly Property Initialized As Boolean Implements IBBDataObject.Initialized
            Get
                Return True
            End Get
        End Property
    End Class

    Public Enum EOPXDONATIONFldsFromDorrivo2
        EFldOPXDonationConstitID = 1
        EFldOPXDonationFirmName = 2
        EFldOPXDonationMatchOnlyInSharedDB = 3
        EFldOPXDonationOrgRecordID = 4
    End Enum

    ''' <summary>The connector that joins a filter to the one before it: OR for ESQAndOr (the
    ''' further values of a group in parentheses), AND otherwise.</summary>
    Public Enum ESQLCompare
        SC_AND = 1
        eEquals = 1
        ESQAndOr = 3
        ESQEqualTo = 2
    End Enum

    Public Enum EQFormats
        eqfToolbarPhrase = 1
    End Enum

    Public Enum TopViewFilter_Record
        TopView_RecordOrd_NameCls = 1
    End Enum
End Namespace
