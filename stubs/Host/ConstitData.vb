' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.ConstitData: constituent
' records (RECORDS) with their addresses, phones, relationships, codes, tributes and attributes,
' kept in the host database (see HostStandIn.vb and DataObject.vb).
Imports Eltelix.PIA.RE7.BBInterfaces
Imports HostStandIn

Namespace Eltelix.PIA.RE7.ConstitData

    ''' <summary>A constituent (or a non-constituent individual/organization that a relationship names).</summary>
    Public Class _CRecord
        Inherits DataObject

        Private _addresses As CConstitAddresses
        Private _relations As CRelations
        Private _codes As CConstituentCodes
        Private _tributes As CTributes
        Private _attributes As CConstituentAttributes
        Private _notepads As CNotepads

        Public Sub New()
            MyBase.New("RECORDS", GetType(ERECORDSFields))
        End Sub

        Public Overrides Sub Init(sc As IBBSessionContext)
            MyBase.Init(sc)
            Values("IS_CONSTITUENT") = -1
            Values("KEY_INDICATOR") = "I"
            Values("DATE_ADDED") = Now
        End Sub

        Public Overrides Sub Load(id As Integer, Optional readOnlyMode As Boolean = False)
            MyBase.Load(id, readOnlyMode)
            _addresses = Nothing : _relations = Nothing : _codes = Nothing : _tributes = Nothing : _attributes = Nothing : _notepads = Nothing
        End Sub

        ''' <summary>Saves the record, then its addresses (with their phones), relationships, codes,
        ''' tributes and attributes under its ID.</summary>
        Public Overrides Sub Save()
            Values("FULL_NAME") = CStr(GetField("FULL_NAME"))
            Values("SORT_NAME") = If(CStr(GetValue("KEY_INDICATOR")) = "O", GetValue("ORG_NAME"), Trim(GetValue("LAST_NAME") & " " & GetValue("FIRST_NAME")))
            Values("DATE_LAST_CHANGED") = Now
            ' A spouse relationship ended since the record was loaded is no longer its spouse.
            If CInt(If(GetValue("SPOUSE_ID"), 0)) > 0 AndAlso CInt(Host.Db.Scalar("SELECT COUNT(*) FROM CONSTIT_RELATIONSHIPS WHERE ID = @p0 AND IS_SPOUSE = 0", GetValue("SPOUSE_ID"))) > 0 Then Values("SPOUSE_ID") = Nothing
            MyBase.Save()
            If String.IsNullOrEmpty(CStr(GetValue("CONSTITUENT_ID"))) AndAlso CInt(GetValue("IS_CONSTITUENT")) <> 0 Then
                Values("CONSTITUENT_ID") = CStr(RowID)
                MyBase.Save()
            End If
            If _addresses IsNot Nothing Then _addresses.SaveFor(RowID)
            If _relations IsNot Nothing Then _relations.SaveFor(RowID)
            If _codes IsNot Nothing Then _codes.SaveFor(RowID)
            If _tributes IsNot Nothing Then _tributes.SaveFor(RowID)
            If _attributes IsNot Nothing Then _attributes.SaveFor(RowID)
        End Sub

        Protected Overrides Function ChildrenChanged() As Boolean
            Return AnyChanged(_addresses, _relations, _codes, _tributes, _attributes)
        End Function

        Public Overrides Sub Delete()
            Host.Db.Execute("DELETE FROM CONSTIT_ADDRESS_PHONES WHERE CONSTIT_ADDRESS_ID IN (SELECT ID FROM CONSTIT_ADDRESS WHERE CONSTIT_ID = @p0)", RowID)
            For Each t In {"CONSTIT_ADDRESS", "CONSTIT_RELATIONSHIPS", "CONSTITUENT_CODES", "TRIBUTE", "CONSTITUENTATTRIBUTES"}
                Host.Db.Execute("DELETE FROM " & t & If(t = "CONSTITUENTATTRIBUTES", " WHERE PARENTID = @p0", " WHERE CONSTIT_ID = @p0"), RowID)
            Next
            MyBase.Delete()
        End Sub

        ''' <summary>Fields worked out from others: the name, the type and the preferred address.</summary>
        Protected Overrides Function GetField(column As String) As Object
            Select Case column.ToUpperInvariant()
                Case "FULL_NAME"
                    Dim v = GetValue(column)
                    If Not String.IsNullOrEmpty(CStr(v)) Then Return v
                    If CStr(GetValue("KEY_INDICATOR")) = "O" Then Return GetValue("ORG_NAME")
                    Return String.Join(" ", {GetValue("TITLE_1"), GetValue("FIRST_NAME"), GetValue("MIDDLE_NAME"), GetValue("LAST_NAME"), GetValue("SUFFIX_1")}.Select(Function(x) CStr(x)).Where(Function(x) Not String.IsNullOrEmpty(x)))
                Case "CONSTITUENT_TYPE_CODE"
                    Return If(CStr(GetValue("KEY_INDICATOR")) = "O", bbKeyIndicator.biOrganization, bbKeyIndicator.biPrimary)
                Case "ERECFIELD_FBUSINESSTYPE"
                    Return CStr(GetValue("KEY_INDICATOR")) = "O"
                Case "PREFERRED_ADDRESS_STATE"
                    Return If(HasPreferredAddress, PreferredAddress.Fields(ECONSTIT_ADDRESSFields.STATE), Nothing)
            End Select
            Return MyBase.GetField(column)
        End Function

        Protected Overrides Sub SetField(column As String, value As Object)
            Select Case column.ToUpperInvariant()
                Case "CONSTITUENT_TYPE_CODE"
                    Values("KEY_INDICATOR") = If(CInt(value) = bbKeyIndicator.biPrimary, "I", "O")
                Case "ERECFIELD_FBUSINESSTYPE"
                    Values("KEY_INDICATOR") = If(CBool(value), "O", "I")
                Case "FIRST_NAME", "MIDDLE_NAME", "LAST_NAME", "TITLE_1", "SUFFIX_1", "ORG_NAME"
                    MyBase.SetField(column, value)
                    Values("FULL_NAME") = Nothing
                Case Else
                    MyBase.SetField(column, value)
            End Select
        End Sub

        Protected Overrides Function CodeTableOf(column As String) As Integer
            Select Case column.ToUpperInvariant()
                Case "TITLE_1", "TITLE_2" : Return Titles
                Case "SUFFIX_1", "SUFFIX_2" : Return Suffixes
                Case "MARITAL_STATUS" : Return 5016
                Case "RELIGION" : Return 5017
                Case "ETHNICITY" : Return 5018
                Case "INDUSTRY" : Return 5019
            End Select
            Return 0
        End Function

        Friend Const Titles As Integer = 5012, Suffixes As Integer = 5013

        Public ReadOnly Property Addresses As CConstitAddresses
            Get
                If _addresses Is Nothing Then
                    _addresses = New CConstitAddresses
                    _addresses.LoadFor(Context, RowID)
                End If
                Return _addresses
            End Get
        End Property

        ''' <summary>Whether Links.BreakLink unshared one of its loaded addresses.</summary>
        Friend ReadOnly Property AddressLinkBroken As Boolean
            Get
                Return _addresses IsNot Nothing AndAlso _addresses.Cast(Of CConstitAddress)().Any(Function(a) a.LinkBroken)
            End Get
        End Property

        Private ReadOnly Property HasPreferredAddress As Boolean
            Get
                Return Addresses.Count > 0
            End Get
        End Property

        ''' <summary>The address marked preferred (the first one when none is); a new preferred
        ''' address is added when the record has none.</summary>
        Public ReadOnly Property PreferredAddress As CConstitAddress
            Get
                For Each a As CConstitAddress In Addresses
                    If CInt(If(a.Fields(ECONSTIT_ADDRESSFields.PREFERRED), 0)) <> 0 Then Return a
                Next
                If Addresses.Count > 0 Then Return Addresses(1)
                Dim n = Addresses.Add()
                n.Fields(ECONSTIT_ADDRESSFields.PREFERRED) = -1
                Return n
            End Get
        End Property

        ''' <summary>The phones and e-mails of the record (those of its preferred address).</summary>
        Public Function Phones() As CConstitPhones
            Return PreferredAddress.Phones
        End Function

        Public ReadOnly Property Relations As CRelations
            Get
                If _relations Is Nothing Then
                    _relations = New CRelations(Context, RowID)
                End If
                Return _relations
            End Get
        End Property

        Public ReadOnly Property ConstituentCodes As CConstituentCodes
            Get
                If _codes Is Nothing Then
                    _codes = New CConstituentCodes
                    _codes.LoadFor(Context, RowID)
                End If
                Return _codes
            End Get
        End Property

        Public ReadOnly Property Tributes As CTributes
            Get
                If _tributes Is Nothing Then
                    _tributes = New CTributes
                    _tributes.LoadFor(Context, RowID)
                End If
                Return _tributes
            End Get
        End Property

        Public ReadOnly Property Attributes As IBBAttributesAPI
            Get
                If _attributes Is Nothing Then
                    _attributes = New CConstituentAttributes
                    _attributes.LoadFor(Context, RowID)
                End If
                Return _attributes
            End Get
        End Property

        Public ReadOnly Property Notepads As CNotepads
            Get
                If _notepads Is Nothing Then
                    _notepads = New CNotepads
                    _notepads.LoadFor(Context, RowID)
                End If
                Return _notepads
            End Get
        End Property
    End Class

    Public Class CRecord
        Inherits _CRecord
    End Class

    Public Class CRecordClass
        Inherits CRecord
    End Class

#Region "Addresses and phones"
    Public Class CConstitAddress
        Inherits DataObject

        Private _phones As CConstitAddressPhones

        Public Sub New()
            MyBase.New("CONSTIT_ADDRESS", GetType(ECONSTIT_ADDRESSFields))
        End Sub

        Friend Overrides Sub LoadRow(row As DataRow)
            MyBase.LoadRow(row)
            _phones = Nothing
        End Sub

        Public ReadOnly Property Phones As CConstitAddressPhones
            Get
                If _phones Is Nothing Then
                    _phones = New CConstitAddressPhones
                    _phones.LoadFor(Context, RowID, "SEQUENCE, CONSTITADDRESSPHONESID")
                End If
                Return _phones
            End Get
        End Property

        Public ReadOnly Property Links As CAddressLinks
            Get
                Return New CAddressLinks(Me)
            End Get
        End Property

        ''' <summary>Set once Links.BreakLink has unshared the address.</summary>
        Friend Property LinkBroken As Boolean

        Public Overrides Sub Save()
            MyBase.Save()
            If _phones IsNot Nothing Then _phones.SaveFor(RowID)
        End Sub

        Public Overrides Sub Delete()
            Host.Db.Execute("DELETE FROM CONSTIT_ADDRESS_PHONES WHERE CONSTIT_ADDRESS_ID = @p0", RowID)
            MyBase.Delete()
        End Sub

        Protected Overrides Function GetField(column As String) As Object
            If column.Equals("FORMATTED_ADDRESS", StringComparison.OrdinalIgnoreCase) Then
                Dim cityLine = Trim(Trim(GetValue("CITY") & " " & GetValue("STATE")) & " " & GetValue("POST_CODE"))
                Return String.Join(vbCrLf, {CStr(GetValue("ADDRESS_BLOCK")), cityLine, CStr(GetValue("COUNTRY"))}.Where(Function(x) Not String.IsNullOrEmpty(x)))
            End If
            Return MyBase.GetField(column)
        End Function

        Protected Overrides Function CodeTableOf(column As String) As Integer
            Select Case column.ToUpperInvariant()
                Case "COUNTRY" : Return ECodeTableNumbers.ADDRESS_COUNTRY
                Case "COUNTY" : Return ECodeTableNumbers.County
                Case "STATE" : Return ECodeTableNumbers.tableConstitStates
                Case "TYPE" : Return ECodeTableNumbers.tableAddressTypes
                Case "INFO_SOURCE" : Return ECodeTableNumbers.tableAddressInfoSources
            End Select
            Return 0
        End Function
    End Class

    ''' <summary>The sharing links of an address (an address shared with a spouse, say).</summary>
    Public Class CAddressLinks
        Private ReadOnly _address As CConstitAddress

        Friend Sub New(address As CConstitAddress)
            _address = address
        End Sub

        ''' <summary>The address stops being shared; the record keeps its own copy.</summary>
        Public Sub BreakLink(addressId As Integer)
            If addressId <> _address.RowID Then Return
            _address.Fields(ECONSTIT_ADDRESSFields.SHARED) = 0
            _address.LinkBroken = True
        End Sub
    End Class

    Public Class _CConstitAddresses
        Inherits DataObjectList(Of CConstitAddress)

        Public Sub New()
            MyBase.New("CONSTIT_ID")
        End Sub
    End Class

    Public Class CConstitAddresses
        Inherits _CConstitAddresses
    End Class

    ''' <summary>A phone or e-mail of an address.</summary>
    Public Class CConstitAddressPhone
        Inherits DataObject
        Implements IBBPhone

        Public Sub New()
            MyBase.New("CONSTIT_ADDRESS_PHONES", GetType(ECONSTIT_ADDRESS_PHONEFields), "CONSTITADDRESSPHONESID")
        End Sub

        Protected Overrides Function CodeTableOf(column As String) As Integer
            Return If(column.Equals("PHONE_TYPE", StringComparison.OrdinalIgnoreCase), ECodeTableNumbers.PhoneType, 0)
        End Function
    End Class

    ''' <summary>The phones of a record (those of its preferred address).</summary>
    Public Class CConstitPhones
        Inherits DataObjectList(Of CConstitAddressPhone)

        Public Sub New()
            MyBase.New("CONSTIT_ADDRESS_ID")
        End Sub

        ''' <summary>A new phone numbered after the others.</summary>
        Public Overrides Function Add() As CConstitAddressPhone
            Dim p = MyBase.Add()
            p.Fields(ECONSTIT_ADDRESS_PHONEFields.SEQUENCE) = Count
            Return p
        End Function
    End Class

    Public Class CConstitAddressPhones
        Inherits CConstitPhones
    End Class
#End Region

#Region "Relationships"
    ''' <summary>A relationship of a constituent (CONSTIT_RELATIONSHIPS). Its name, address and the
    ''' like are those of the related RECORDS row (a constituent or not).</summary>
    Public MustInherit Class CRelationObject
        Inherits DataObject

        Private _related As CRecord
        Private ReadOnly _keyIndicator As String
        Private Shared ReadOnly PersonColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "FIRST_NAME", "LAST_NAME", "MIDDLE_NAME", "MAIDEN_NAME", "TITLE_1", "TITLE_2", "SUFFIX_1", "SUFFIX_2",
            "GENDER", "FULL_NAME", "ORG_NAME", "NICKNAME", "BIRTH_DATE", "DECEASED", "INDUSTRY", "CONSTITUENT_ID"}

        Protected Sub New(fieldsEnum As Type, keyIndicator As String)
            MyBase.New("CONSTIT_RELATIONSHIPS", fieldsEnum)
            _keyIndicator = keyIndicator
        End Sub

        Public Overrides Sub Init(sc As IBBSessionContext)
            MyBase.Init(sc)
            Values("RELATION_TYPE") = _keyIndicator
        End Sub

        ''' <summary>The related record, loaded on first use (new when there is none yet).</summary>
        Protected ReadOnly Property Related As CRecord
            Get
                If _related Is Nothing Then
                    _related = New CRecord
                    _related.Init(Context)
                    Dim id = CInt(If(GetValue("RELATION_ID"), 0))
                    If id > 0 Then
                        _related.Load(id)
                    Else
                        _related.ValuesOf("IS_CONSTITUENT") = 0
                        _related.ValuesOf("KEY_INDICATOR") = _keyIndicator
                    End If
                End If
                Return _related
            End Get
        End Property

        Friend Overrides Sub LoadRow(row As DataRow)
            MyBase.LoadRow(row)
            _related = Nothing
        End Sub

        Public ReadOnly Property Address As CConstitAddress
            Get
                Return Related.PreferredAddress
            End Get
        End Property

        ''' <summary>A spouse whose address link was broken stops being the constituent's spouse; the
        ''' relationship and the related record stay.</summary>
        Public Overrides Sub Save()
            If _related IsNot Nothing AndAlso _related.AddressLinkBroken AndAlso CInt(If(GetValue("IS_SPOUSE"), 0)) <> 0 Then
                Values("IS_SPOUSE") = 0
                Host.Db.Execute("UPDATE RECORDS SET SPOUSE_ID = NULL WHERE SPOUSE_ID = @p0", RowID)
            End If
            If _related IsNot Nothing Then
                _related.Save()
                Values("RELATION_ID") = _related.RowID
            End If
            MyBase.Save()
        End Sub

        Protected Overrides Function GetField(column As String) As Object
            If PersonColumns.Contains(column) Then Return Related.ValuesOf(column)
            If column.Equals("FORMATTED_NAME", StringComparison.OrdinalIgnoreCase) Then Return Related.Fields(ERECORDSFields.FULL_NAME)
            Return MyBase.GetField(column)
        End Function

        Protected Overrides Sub SetField(column As String, value As Object)
            If PersonColumns.Contains(column) Then
                Related.ValuesOf(column) = value
                If Not column.Equals("FULL_NAME", StringComparison.OrdinalIgnoreCase) Then Related.ValuesOf("FULL_NAME") = Nothing
            Else
                MyBase.SetField(column, value)
                If column.Equals("RELATION_ID", StringComparison.OrdinalIgnoreCase) Then _related = Nothing
            End If
        End Sub

        Protected Overrides Function CodeTableOf(column As String) As Integer
            Select Case column.ToUpperInvariant()
                Case "TITLE_1", "TITLE_2" : Return _CRecord.Titles
                Case "SUFFIX_1", "SUFFIX_2" : Return _CRecord.Suffixes
                Case "RELATION_CODE", "RECIPROCAL_CODE" : Return 5021
            End Select
            Return 0
        End Function

        ''' <summary>Deletes the relationship; with deleteNonConstituent also the related record when it
        ''' is no constituent (such a record exists only for this relationship).</summary>
        Public Overloads Sub Delete(deleteNonConstituent As Boolean)
            If deleteNonConstituent AndAlso CInt(If(GetValue("RELATION_ID"), 0)) > 0 AndAlso CInt(Related.ValuesOf("IS_CONSTITUENT")) = 0 Then Related.Delete()
            Delete()
        End Sub

        ''' <summary>Relationships to constituents are kept as they are: the flag is the host's own check.</summary>
        Public Property OverrideMembershipCheck As Boolean
    End Class

    ''' <summary>An individual relationship (a spouse, say).</summary>
    Public Class CIndividual2
        Inherits CRelationObject

        Public Sub New()
            MyBase.New(GetType(EINDIVIDUAL2Fields), "I")
        End Sub

        ''' <summary>Loads the spouse relationship whose ID the record's SPOUSE_ID field holds.</summary>
        Public Sub LoadSpouse(relationshipId As Integer, Optional readOnlyMode As Boolean = False)
            Load(relationshipId, readOnlyMode)
        End Sub
    End Class

    Public Class CIndividual2Class
        Inherits CIndividual2
    End Class

    ''' <summary>An organization relationship (a business, say).</summary>
    Public Class COrganization2
        Inherits CRelationObject

        Public Sub New()
            MyBase.New(GetType(EORGANIZATION2FIELDS), "O")
        End Sub
    End Class

    ''' <summary>The relationships of a constituent of one kind (Init loads them).</summary>
    Public MustInherit Class CRelationList(Of T As {CRelationObject, New})
        Inherits DataObjectList(Of T)

        Private ReadOnly _type As String

        Protected Sub New(type As String)
            MyBase.New("CONSTIT_ID")
            _type = type
        End Sub

        Public Sub Init(sc As IBBSessionContext, Optional constitId As Integer = 0, Optional filter As Object = Nothing, Optional unused As Object = Nothing, Optional readOnlyMode As Boolean = False)
            LoadFor(sc, constitId)
            Items.RemoveAll(Function(o) CStr(o.ValuesOf("RELATION_TYPE")) <> _type)
        End Sub
    End Class

    Public Class CIndividuals2
        Inherits CRelationList(Of CIndividual2)

        Public Sub New()
            MyBase.New("I")
        End Sub

        ''' <summary>The spouse relationship, or Nothing.</summary>
        Public Function Spouse() As CIndividual2
            Return Items.FirstOrDefault(Function(o) CInt(If(o.Fields(EINDIVIDUAL2Fields.IS_SPOUSE), 0)) <> 0)
        End Function
    End Class

    Public Class CIndividuals2Class
        Inherits CIndividuals2
    End Class

    Public Class COrganizations2
        Inherits CRelationList(Of COrganization2)

        Public Sub New()
            MyBase.New("O")
        End Sub
    End Class

    Public Class CEducations
        Inherits DataObjectList(Of CEducation)

        Public Sub New()
            MyBase.New("CONSTIT_ID")
        End Sub
    End Class

    ''' <summary>An education record; only its field captions are used.</summary>
    Public Class CEducation
        Inherits DataObject

        Public Sub New()
            MyBase.New("EDUCATION", GetType(EEDUCATIONFields))
        End Sub
    End Class

    ''' <summary>The relationships of a record.</summary>
    Public Class _CRelations
        Private ReadOnly _sc As IBBSessionContext
        Private ReadOnly _constitId As Integer
        Private _individuals As CIndividuals2
        Private _organizations As COrganizations2

        Friend Sub New(sc As IBBSessionContext, constitId As Integer)
            _sc = sc
            _constitId = constitId
        End Sub

        Public Function Individuals() As CIndividuals2
            If _individuals Is Nothing Then
                _individuals = New CIndividuals2
                _individuals.Init(_sc, _constitId)
            End If
            Return _individuals
        End Function

        Public Function Organizations() As COrganizations2
            If _organizations Is Nothing Then
                _organizations = New COrganizations2
                _organizations.Init(_sc, _constitId)
            End If
            Return _organizations
        End Function

        Public Function Education() As CEducations
            Return New CEducations
        End Function

        Friend Sub SaveFor(constitId As Integer)
            If _individuals IsNot Nothing Then _individuals.SaveFor(constitId)
            If _organizations IsNot Nothing Then _organizations.SaveFor(constitId)
        End Sub
    End Class

    Public Class CRelations
        Inherits _CRelations

        Friend Sub New(sc As IBBSessionContext, constitId As Integer)
            MyBase.New(sc, constitId)
        End Sub
    End Class

    ''' <summary>One line of the list of all relationships of a constituent.</summary>
    Public Class CRelationship2
        Inherits DataObject

        Public Sub New()
            MyBase.New("CONSTIT_RELATIONSHIPS", GetType(ERelationshipFields))
        End Sub
    End Class

    ''' <summary>All relationships of a constituent, with the related name and kind.</summary>
    Public Class CRelationships2
        Implements IEnumerable

        Private ReadOnly _items As New List(Of CRelationship2)

        Public Sub Init(sc As IBBSessionContext, constitId As Integer, Optional filter As TopViewFilter_Relationship2 = TopViewFilter_Relationship2.VIEW_ALL)
            _items.Clear()
            Dim sql = "SELECT R.*, X.FULL_NAME AS BIO_FULLNAME, CASE WHEN R.RELATION_TYPE = 'O' THEN 'Organization' ELSE 'Individual' END AS CORPNAME_LABEL " &
                      "FROM CONSTIT_RELATIONSHIPS R INNER JOIN RECORDS X ON X.ID = R.RELATION_ID WHERE R.CONSTIT_ID = @p0 ORDER BY R.ID"
            For Each r As DataRow In Host.Db.Query(sql, constitId).Rows
                Dim o As New CRelationship2
                o.Init(sc)
                o.LoadRow(r)
                _items.Add(o)
            Next
        End Sub

        Public Sub CloseDown()
            _items.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class
#End Region

#Region "Codes, tributes, attributes, notepads, bank accounts"
    Public Class CConstituentCode
        Inherits DataObject

        Public Sub New()
            MyBase.New("CONSTITUENT_CODES", GetType(ECONSTITUENT_CODEFields))
        End Sub

        Public ReadOnly Property Code As String
            Get
                Return CStr(Fields(ECONSTITUENT_CODEFields.CONSTITUENT_CODE))
            End Get
        End Property
    End Class

    Public Class CConstituentCodes
        Inherits DataObjectList(Of CConstituentCode)

        Public Sub New()
            MyBase.New("CONSTIT_ID")
        End Sub
    End Class

    Public Class CTribute
        Inherits DataObject

        Private _acknowledgees As CTributeAcknowledgees

        Public Sub New()
            MyBase.New("TRIBUTE", GetType(ETributeFields))
        End Sub

        Public ReadOnly Property Acknowledgees As CTributeAcknowledgees
            Get
                If _acknowledgees Is Nothing Then
                    _acknowledgees = New CTributeAcknowledgees
                    _acknowledgees.LoadFor(Context, RowID)
                End If
                Return _acknowledgees
            End Get
        End Property

        Public Overrides Sub Save()
            MyBase.Save()
            If _acknowledgees IsNot Nothing Then _acknowledgees.SaveFor(RowID)
        End Sub

        Protected Overrides Function ChildrenChanged() As Boolean
            Return AnyChanged(_acknowledgees)
        End Function

        Protected Overrides Function CodeTableOf(column As String) As Integer
            Return If(column.Equals("TRIBUTE_TYPE", StringComparison.OrdinalIgnoreCase), ECodeTableNumbers.ETRIBUTE_TYPE, 0)
        End Function
    End Class

    Public Class CTributes
        Inherits DataObjectList(Of CTribute)

        Public Sub New()
            MyBase.New("CONSTIT_ID")
        End Sub

        ''' <summary>A new tribute has a temporary (negative) ID until its record is saved.</summary>
        Public Overrides Function Add() As CTribute
            Dim t = MyBase.Add()
            t.ValuesOf("ID") = -Count
            Return t
        End Function
    End Class

    Public Class CTributeAcknowledgee
        Inherits DataObject

        Public Sub New()
            MyBase.New("TRIBUTE_ACKNOWLEDGEE", GetType(ETributeAcknowledgeeFields))
        End Sub
    End Class

    Public Class CTributeAcknowledgees
        Inherits DataObjectList(Of CTributeAcknowledgee)

        Public Sub New()
            MyBase.New("TRIBUTE_ID")
        End Sub
    End Class

    ''' <summary>An attribute of a constituent (CONSTITUENTATTRIBUTES).</summary>
    Public Class CConstituentAttribute
        Inherits CAttributeBase

        Public Sub New()
            MyBase.New("CONSTITUENTATTRIBUTES")
        End Sub
    End Class

    Public Class CConstituentAttributes
        Inherits CAttributeList(Of CConstituentAttribute)
    End Class

    Public Class CNotepad
        Inherits DataObject

        Public Sub New()
            MyBase.New("CONSTIT_NOTEPADS", GetType(ENotepadFields))
        End Sub
    End Class

    Public Class CNotepads
        Inherits DataObjectList(Of CNotepad)

        Public Sub New()
            MyBase.New("CONSTIT_ID")
        End Sub
    End Class

    ''' <summary>A bank account of a constituent (CONSTITUENT_BANK), with its bank's name.</summary>
    Public Class CFinancial2
        Inherits DataObject

        Public Sub New()
            MyBase.New("CONSTITUENT_BANK", GetType(EFINANCIAL2Fields))
        End Sub

        ''' <summary>The bank's name and sort code come from BANK; the account type is kept as its
        ''' number in the account-type static table.</summary>
        Protected Overrides Function GetField(column As String) As Object
            Select Case column.ToUpperInvariant()
                Case "BANK_NAME" : Return Host.Db.Scalar("SELECT NAME FROM BANK WHERE ID = @p0", If(GetValue("BRANCH_ID"), 0))
                Case "ROUTING_NUMBER" : Return Host.Db.Scalar("SELECT SORT_CODE FROM BANK WHERE ID = @p0", If(GetValue("BRANCH_ID"), 0))
                Case "ACCOUNTTYPE" : Return New RELibB.CCodeTablesServer().StaticTableTranslation(AccountTypes, CInt(If(GetValue("ACCOUNTTYPE"), 0)))
            End Select
            Return MyBase.GetField(column)
        End Function

        Protected Overrides Sub SetField(column As String, value As Object)
            If column.Equals("ACCOUNTTYPE", StringComparison.OrdinalIgnoreCase) AndAlso Not IsNumeric(value) Then value = New RELibB.CCodeTablesServer().StaticGetItemID(AccountTypes, value)
            MyBase.SetField(column, value)
        End Sub

        Friend Const AccountTypes As Integer = 8
    End Class

    Public Class CFinancial2Class
        Inherits CFinancial2
    End Class
#End Region

#Region "Field enums"
    ''' <summary>Numbered as EPhonesFields (the same rows); 7 is the number again, as the merge reads
    ''' an e-mail address there.</summary>
    Public Enum ECONSTIT_ADDRESS_PHONEFields
        CONSTITADDRESSPHONESID = 1
        PHONE_TYPE = 2
        PhoneType = 2
        NUMBER1 = 3
        Phone = 3
        cadphPHONE = 3
        cadphPHONENUM = 3
        CONSTIT_ADDRESS_ID = 4
        SEQUENCE = 5
        PRIMARY_FLAG = 6
        cadphPRIMARY = 6
        EMAIL_fld_NUMBER1 = 7
        DO_NOT_SHARE = 8
        [SHARED] = 9
        cadphSHARED = 9
        DO_NOT_CALL = 10
        cadphSOLICIT = 10
        SHARE_STATUS = 11
        ECONSTIT_ADDRESS_PHONEShareStatus = 11
    End Enum

    Public Enum EINDIVIDUAL2Fields
        ID = 1
        INDIVIDUAL2Id = 1
        eIndividual2ConstitID = 1
        CONSTIT_ID = 2
        RecordID = 2
        eIndividual2RelatedrecordID = 2
        RELATION_ID = 3
        RECORD2Id = 3
        EFldINDIVIDUAL2SpouseRecID = 3
        IS_SPOUSE = 4
        GIFT_AID = 5
        EFldINDIVIDUAL2GiftAidDecl = 5
        NO_MATCH = 6
        EFldINDIVIDUAL2NoMatch = 6
        POST_PRIMARY = 7
        eIndividual2PostPrimary = 7
        PARTNER_STATUS = 8
        INDIVIDUAL2MIVOTRA_PartnerStatus = 8
        MODIFIED_ON_IMPORT = 9
        RECORD2ModifiedOnImport = 9
        FULL_NAME = 10
        eIndividual2FullName = 10
        CONSTITUENT_ID = 11
        ConstitID = 11
        FORMATTED_NAME = 12
        FormattedName = 12
        RELATION_CODE = 13
        RECIPROCAL_CODE = 14
        RELATION_TYPE = 15
        GENDER = 43
        MAIDEN_NAME = 49
        TITLE_1 = 57
        eIndividual2Title1 = 57
        TITLE_2 = 58
        FIRST_NAME = 59
        EFldINDIVIDUAL2FirstName = 59
        eIndividual2FirstName = 59
        MIDDLE_NAME = 60
        eIndividual2MiddleName = 60
        LAST_NAME = 61
        EFldINDIVIDUAL2LastName = 61
        eIndividual2LastKeyname = 61
        SUFFIX_1 = 62
        eIndividual2Suffix1 = 62
        SUFFIX_2 = 63
        CLASS_OF = 80
    End Enum

    Public Enum EORGANIZATION2FIELDS
        ID = 1
        RelationshipID = 1
        CONSTIT_ID = 2
        Constituent_ID = 2
        ORGANIZATION2FIELD_FINDVIDUALRECORDID = 2
        RELATION_ID = 3
        Organization_ID = 3
        ORGANIZATION2FIELD_FORGANIZATIONID = 3
        ORGANIZATION2FIELD_FBUSINESSCONSTITID = 3
        IS_PRIMARY = 4
        PRIMARY_FLAG = 4
        Primary_Business = 4
        ORGANIZATION2FIELD_FISPRIMARYORGANIZATION = 4
        ORGANIZATION2FIELD_FPRIMARYORGLINK = 4
        ACTIVE = 5
        MATCHING_ELIGIBLE = 6
        PRIMARY_ALLOCATION = 7
        ORGANIZATION2FIELD_FPRIMARALLOCATION = 7
        IS_CONSTIT = 8
        ORGANIZATION2FIELD_FISCONSTIT = 8
        SOFT_CREDIT = 9
        RELATION_CODE = 13
        RECIPROCAL_CODE = 14
        RELATION_TYPE = 15
        INDUSTRY = 16
        POSITION = 18
        PROFESSION = 19
        ORG_NAME = 58
        ORGANIZATION2FIELD_FBUSINESSNAME = 58
    End Enum

    Public Enum ERelationshipFields
        ID = 1
        CONSTIT_ID = 2
        RELATION_ID = 3
        ORG_ID = 3
        Organization_IDH = 3
        RELATION_TYPE = 4
        SOFT_CREDIT = 5
        IsSoftCreditOnDonation = 5
        BIO_FULLNAME = 6
        CORPNAME_LABEL = 7
    End Enum

    Public Enum EEDUCATIONFields
        ID = 1
        CONSTIT_ID = 2
        SCHOOL = 3
        CLASS_OF = 80
    End Enum

    Public Enum ECONSTITUENT_CODEFields
        ID = 1
        CONSTIT_ID = 2
        CONSTITUENT_CODE = 3
        DATE_FROM = 4
        CONSTITUENT_CODE_DATE_ADDED = 4
    End Enum

    Public Enum ETributeFields
        ID = 1
        eTributeID = 1
        CONSTIT_ID = 2
        TRIBUTE_TYPE = 3
        DESCRIPTION = 4
        eTributeDataFormDesc = 3
        MESSAGE = 5
        eTributeMessage = 5
        FORM_ID = 6
        eTributeDataFormID = 6
    End Enum

    Public Enum ETributeAcknowledgeeFields
        ID = 1
        eTributeAcknowledgeeID = 1
        TRIBUTE_ID = 2
        RELATIONSHIP_ID = 3
        eTributeAcknowledgeeConstitID = 3
        INDIVIDUAL_RELATION_ID = 3
    End Enum

    Public Enum ENotepadFields
        ID = 1
        CONSTIT_ID = 2
        NOTES = 3
    End Enum

    Public Enum EFINANCIAL2Fields
        ID = 1
        CONSTIT_ID = 2
        ConstitId = 2
        BRANCH_ID = 3
        BankId = 3
        ACCOUNT_NO = 4
        AccountNumber = 4
        ACCOUNTTYPE = 5
        ACCOUNT_HOLDER = 6
        AccountHolder = 6
        ROUTING_NUMBER = 7
        RoutingNumber = 7
        BANK_NAME = 8
        BankName = 8
    End Enum

    Public Enum TopViewFilter_Individual2
        bbTVAllRecords = 0
        bbTVFilteredView = 1
    End Enum

    Public Enum TopViewFilter_Organization2
        AllRecords = 0
    End Enum

    Public Enum TopViewFilter_Relationship2
        VIEW_ALL = 0
        ViewConstitRelationships = 1
    End Enum
#End Region
End Namespace
