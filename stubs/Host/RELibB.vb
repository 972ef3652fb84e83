' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.RELibB: code tables and
' their entries, static tables, attribute types, the common-code server, countries, business
' rules and banks, all read from the host database (see HostStandIn.vb).
Imports Eltelix.PIA.RE7.BBInterfaces
Imports HostStandIn

Namespace Eltelix.PIA.RE7.RELibB

#Region "Code tables"
    ''' <summary>The code-table server: entries of the user-defined code tables (TABLEENTRIES) and
    ''' the built-in static tables (STATICENTRIES).</summary>
    Public Class _CCodeTablesServer
        Private _sc As IBBSessionContext

        Public Sub Init(sc As IBBSessionContext)
            _sc = sc
        End Sub

        Public Sub CloseDown()
            _sc = Nothing
        End Sub

        ''' <summary>The entry's ID by its long (or short) description; 0 when there is none.</summary>
        Public Function GetTableEntryID(description As String, codeTable As Integer, Optional OnlyActive As Boolean = True) As Integer
            Dim v = Host.Db.Scalar("SELECT TABLEENTRIESID FROM TABLEENTRIES WHERE CODETABLESID = @p0 AND (UPPER(LONGDESCRIPTION) = UPPER(@p1) OR UPPER(SHORTDESCRIPTION) = UPPER(@p1))" &
                                   If(OnlyActive, " AND ACTIVE <> 0", "") & " ORDER BY TABLEENTRIESID", codeTable, If(description, ""))
            Return If(v Is Nothing OrElse IsDBNull(v), 0, CInt(v))
        End Function

        Public Function GetTableEntryDescription(entryId As Integer, codeTable As Integer, Optional useShortDescription As Boolean = False) As String
            Dim s = If(useShortDescription, GetTableEntryShortDescription(entryId), "")
            Return If(String.IsNullOrEmpty(s), GetTableEntryLongDescription(entryId), s)
        End Function

        Public Function GetTableEntryLongDescription(entryId As Integer, Optional unused As Boolean = False) As String
            Return Column(entryId, "LONGDESCRIPTION")
        End Function

        Public Function GetTableEntryShortDescription(entryId As Integer, Optional unused As Integer = 0, Optional unused2 As Boolean = False) As String
            Return Column(entryId, "SHORTDESCRIPTION")
        End Function

        Private Shared Function Column(entryId As Integer, name As String) As String
            Dim v = Host.Db.Scalar("SELECT " & name & " FROM TABLEENTRIES WHERE TABLEENTRIESID = @p0", entryId)
            Return If(v Is Nothing OrElse IsDBNull(v), "", CStr(v))
        End Function

        ''' <summary>The longest short description the table allows (0: the table has none).</summary>
        Public Function ShortDescriptionLength(codeTable As Integer) As Integer
            Return CInt(If(Host.Db.Scalar("SELECT SHORTDESCRIPTIONLENGTH FROM CODETABLES WHERE CODETABLESID = @p0", codeTable), 0))
        End Function

        Public Function GetNextCodeTablesID(Optional userTable As Boolean = True) As Integer
            Return CInt(Host.Db.Scalar("SELECT COALESCE(MAX(CODETABLESID), 0) + 1 FROM CODETABLES"))
        End Function

        ''' <summary>All code tables.</summary>
        Public ReadOnly Property CodeTables As IEnumerable
            Get
                Dim list As New List(Of CCodeTable)
                For Each r As DataRow In Host.Db.Query("SELECT * FROM CODETABLES ORDER BY CODETABLESID").Rows
                    Dim t As New CCodeTableClass
                    t.Init(_sc)
                    t.LoadRow(r)
                    list.Add(t)
                Next
                Return list
            End Get
        End Property

        ''' <summary>The description of an item of a static table.</summary>
        Public Function StaticTableTranslation(staticTable As Integer, itemId As Integer) As String
            Dim v = Host.Db.Scalar("SELECT DESCRIPTION FROM STATICENTRIES WHERE TABLENUMBER = @p0 AND ITEMID = @p1", staticTable, itemId)
            Return If(v Is Nothing OrElse IsDBNull(v), "", CStr(v))
        End Function

        ''' <summary>The item ID of a static table's description (0 when there is none).</summary>
        Public Function StaticGetItemID(staticTable As Integer, description As Object) As Integer
            Dim v = Host.Db.Scalar("SELECT ITEMID FROM STATICENTRIES WHERE TABLENUMBER = @p0 AND UPPER(DESCRIPTION) = UPPER(@p1)", staticTable, CStr(If(description, "")))
            Return If(v Is Nothing OrElse IsDBNull(v), 0, CInt(v))
        End Function

        ''' <summary>The static phone type and display format of a phone-type entry.</summary>
        Public Sub GetPhoneTypeAndFormat(phoneTypeDescription As String, ByRef phoneType As EST_PhoneType, ByRef format As EST_PhoneFormat)
            Dim t = Host.Db.Query("SELECT PHONETYPE, PHONEFORMAT FROM TABLEENTRIES WHERE CODETABLESID = @p0 AND UPPER(LONGDESCRIPTION) = UPPER(@p1)", ECodeTableNumbers.PhoneType, If(phoneTypeDescription, ""))
            If t.Rows.Count = 0 Then Return
            phoneType = CInt(If(IsDBNull(t.Rows(0)(0)), 0, t.Rows(0)(0)))
            format = CInt(If(IsDBNull(t.Rows(0)(1)), 0, t.Rows(0)(1)))
        End Sub
    End Class

    Public Class CCodeTablesServer
        Inherits _CCodeTablesServer
    End Class

    Public Class CCodeTablesServerClass
        Inherits CCodeTablesServer
    End Class

    Public Class CCodeTable
        Inherits DataObject

        Public Sub New()
            MyBase.New("CODETABLES", GetType(ECodeTableFields), "CODETABLESID")
        End Sub
    End Class

    Public Class CCodeTableClass
        Inherits CCodeTable
    End Class

    Public Class CTableEntry
        Inherits DataObject

        Public Sub New()
            MyBase.New("TABLEENTRIES", GetType(ETableEntryFields), "TABLEENTRIESID")
        End Sub

        Public Overloads Sub Init(sc As IBBSessionContext, Optional unused As Boolean = False)
            MyBase.Init(sc)
            Values("ACTIVE") = -1
        End Sub

        ''' <summary>The static phone type of a phone-type entry, in words.</summary>
        Protected Overrides Function GetField(column As String) As Object
            If column.Equals("PHONETYPE_DESC", StringComparison.OrdinalIgnoreCase) Then
                Return New CCodeTablesServer().StaticTableTranslation(EStaticTableNumbers.ePhoneType, CInt(If(GetValue("PHONETYPE"), 0)))
            End If
            Return MyBase.GetField(column)
        End Function
    End Class

    Public Class CTableEntryClass
        Inherits CTableEntry
    End Class

    ''' <summary>The entries of one code table (Init names it), in their order.</summary>
    Public Class CTableEntries
        Inherits DataObjectList(Of CTableEntry)

        Public Sub New()
            MyBase.New("CODETABLESID")
        End Sub

        Public Overloads Sub Init(sc As IBBSessionContext, codeTable As Integer)
            LoadFor(sc, codeTable, "SEQUENCE, TABLEENTRIESID")
        End Sub
    End Class

    Public Class CTableEntriesClass
        Inherits CTableEntries
    End Class

    Public Enum ECodeTableFields
        CODETABLESID = 1
        CODETABLES_ID = 1
        ctlocNUMBER = 1
        NAME = 2
        CODETABLES_ID_DESC = 2
        ctlocDESCRIPTION = 2
        ID_VAL = 3
        CODETABLES_ID_VAL = 3
        SYSTEM = 4
        CODETABLES_SYS_CODE_TABLE = 4
        ACTIVE = 5
        CODETABLES_ACTIVE = 5
        SHORTDESCRIPTIONLENGTH = 6
    End Enum

    Public Enum ETableEntryFields
        TABLEENTRIESID = 1
        CODETABLESID = 2
        TABLE_ENTRIES_TV_TABLENUMBER = 2
        LONGDESCRIPTION = 3
        TABLEENTRIES_LONG_DESC = 3
        TABLE_ENTRIES_TV_DESCRIPTION = 3
        tbeDescription = 3
        eTF_ShortDescriptionX = 3
        SHORTDESCRIPTION = 4
        ACTIVE = 5
        TABLEENTRIES_ACTIVE = 5
        tbePUBLIC = 5
        SEQUENCE = 6
        PHONETYPE = 7
        PHONEFORMAT = 8
        PHONETYPE_DESC = 9
        eTF_DIR_SHORTDESC = 9
    End Enum
#End Region

#Region "Attribute types"
    ''' <summary>An attribute type (ATTRIBUTETYPES).</summary>
    Public Class CAttributeType
        Inherits DataObject

        Public Sub New()
            MyBase.New("ATTRIBUTETYPES", GetType(EAttributeTypeFields), "ATTRIBUTETYPESID")
        End Sub

        Public Overrides Sub Init(sc As IBBSessionContext)
            MyBase.Init(sc)
            Values("ACTIVE") = -1
            Values("MAY_REPEAT") = -1
        End Sub
    End Class

    ''' <summary>The attribute types of one record type (new ones are saved by Save).</summary>
    Public Class CAttributeTypes
        Inherits DataObjectList(Of CAttributeType)

        Public Sub New()
            MyBase.New("RECORDTYPE")
        End Sub

        Public Overrides Function Add() As CAttributeType
            Dim t = MyBase.Add()
            t.Fields(EAttributeTypeFields.RECORDTYPE) = ParentID
            Return t
        End Function

        Public Sub Save()
            SaveFor(ParentID)
        End Sub
    End Class

    ''' <summary>The attribute-type server: lookups over ATTRIBUTETYPES.</summary>
    Public Class CAttributeTypeServer
        Private _sc As IBBSessionContext

        Public Sub Init(sc As IBBSessionContext)
            _sc = sc
        End Sub

        Public Sub CloseDown()
            _sc = Nothing
        End Sub

        Public Function AttributeTypes(recordType As bbAttributeRecordTypes) As CAttributeTypes
            Dim t As New CAttributeTypes
            t.LoadFor(_sc, recordType)
            Return t
        End Function

        Public Function GetAttributeTypeID(description As String, recordType As bbAttributeRecordTypes) As Integer
            Dim v = Host.Db.Scalar("SELECT ATTRIBUTETYPESID FROM ATTRIBUTETYPES WHERE UPPER(DESCRIPTION) = UPPER(@p0) AND RECORDTYPE = @p1", If(description, ""), recordType)
            Return If(v Is Nothing OrElse IsDBNull(v), 0, CInt(v))
        End Function

        Public Function GetAttributeTypeDescription(attributeTypeId As Integer) As String
            Return CStr(If(Host.Db.Scalar("SELECT DESCRIPTION FROM ATTRIBUTETYPES WHERE ATTRIBUTETYPESID = @p0", attributeTypeId), ""))
        End Function

        ''' <summary>The type's data type (0 when there is no such type); mustBeUnique tells whether
        ''' a record may hold it only once.</summary>
        Public Function GetAttributeDataType(attributeTypeId As Integer, Optional ByRef mustBeUnique As Boolean = False) As bbAttributeTypes
            Dim t = Host.Db.Query("SELECT TYPEOFDATA, MAY_REPEAT FROM ATTRIBUTETYPES WHERE ATTRIBUTETYPESID = @p0", attributeTypeId)
            If t.Rows.Count = 0 Then Return 0
            mustBeUnique = CInt(If(IsDBNull(t.Rows(0)(1)), 0, t.Rows(0)(1))) = 0
            Return CType(CInt(If(IsDBNull(t.Rows(0)(0)), 0, t.Rows(0)(0))), bbAttributeTypes)
        End Function

        Public Function AttributeMustBeUnique(attributeTypeId As Integer) As Boolean
            Dim unique As Boolean
            GetAttributeDataType(attributeTypeId, unique)
            Return unique
        End Function

        Public Function GetAttributeCodeTableID(attributeTypeId As Integer) As Integer
            Return CInt(If(Host.Db.Scalar("SELECT CODETABLESID FROM ATTRIBUTETYPES WHERE ATTRIBUTETYPESID = @p0", attributeTypeId), 0))
        End Function
    End Class

    Public Class CAttributeTypeServerClass
        Inherits CAttributeTypeServer
    End Class

    Public Enum EAttributeTypeFields
        ATTRIBUTETYPESID = 1
        Attribute_Type_ID = 1
        DESCRIPTION = 2
        ART_fld_CATEGORY_DESCRIPTION = 2
        RECORDTYPE = 3
        ART_fld_ATTRIBUTE_RECORD_TYPE = 3
        TYPEOFDATA = 4
        ART_fld_ATTRIBUTE_TYPE = 4
        CODETABLESID = 5
        EDD_fld_ATTRIBUTE_LOOKUP_CODE = 5
        MAY_REPEAT = 6
        ART_fld_MAY_REPEAT = 6
        ACTIVE = 7
        ART_fld_ACTIVE = 7
    End Enum
#End Region

#Region "Common code"
    ''' <summary>The common-code server: names, products, users' settings, descriptions of funds,
    ''' campaigns, appeals and packages, batch numbers.</summary>
    Public Class _CCommonCode
        Implements IBBCommonCode2

        Private _sc As IBBSessionContext

        Public Sub Init(sc As IBBSessionContext)
            _sc = sc
        End Sub

        Public Sub CloseDown()
            _sc = Nothing
        End Sub

        ''' <summary>A context for host objects that skip the user's rights checks. The stand-in's
        ''' objects check no rights, so the session itself serves; the key is not looked at.</summary>
        Public Function GetBypassContext(flags As Integer, key As String) As IBBSessionContext
            Return _sc
        End Function

        ''' <summary>Whether the product is installed (PRODUCTS).</summary>
        Public Function ProductIs(product As EBBProductTypes) As Boolean
            Return CInt(Host.Db.Scalar("SELECT COUNT(*) FROM PRODUCTS WHERE ID = @p0 AND INSTALLED <> 0", product)) > 0
        End Function

        Public Function IsConstituent(recordId As Integer) As Boolean
            Return CInt(Host.Db.Scalar("SELECT COUNT(*) FROM RECORDS WHERE ID = @p0 AND IS_CONSTITUENT <> 0", recordId)) > 0
        End Function

        Public Function GetConstituentName(recordId As Integer) As String
            Return CStr(If(Host.Db.Scalar("SELECT FULL_NAME FROM RECORDS WHERE ID = @p0", recordId), ""))
        End Function

        Public Function Users_GetUserName(userId As Integer) As String
            Return CStr(If(Host.Db.Scalar("SELECT NAME FROM USERS WHERE ID = @p0", userId), ""))
        End Function

        ''' <summary>A preference of the current user (USER_PREFS; 0 when not set).</summary>
        Public Function Users_GetUserPref(pref As Integer) As Integer
            Return CInt(If(Host.Db.Scalar("SELECT VALUE FROM USER_PREFS WHERE USER_ID = @p0 AND PREF = @p1", _sc.CurrentUserID, pref), 0))
        End Function

        Public Function GenInfo_GetField(field As EGENINFOFields) As Object
            Select Case field
                Case EGENINFOFields.Country
                    Return Host.Db.Scalar("SELECT C.DESCRIPTION FROM GENERAL_INFORMATION G INNER JOIN COUNTRY_CODES C ON C.COUNTRYCODESID = G.COUNTRY")
            End Select
            Return Nothing
        End Function

        ''' <summary>The event's name (SPECIAL_EVENT) into eventName; returns it, with its ID after it
        ''' when includeId ("" when there is no such event).</summary>
        Public Function GetEventNameAndID(eventId As Integer, ByRef eventName As String, Optional includeId As Boolean = False) As String
            eventName = Convert.ToString(Host.Db.Scalar("SELECT NAME FROM SPECIAL_EVENT WHERE ID = @p0", eventId))
            Return If(includeId AndAlso eventName <> "", eventName & " (" & eventId & ")", eventName)
        End Function

        Public Function GetBatchNumber(batchId As Integer) As String
            Return CStr(If(Host.Db.Scalar("SELECT BATCH_NUMBER FROM BATCHHEADER WHERE BATCHID = @p0", batchId), ""))
        End Function

        Public Function Fund_GetFundDescription(id As Integer, Optional useShort As Boolean = False, Optional unused As Integer = 0, Optional unused2 As Integer = 0) As String
            Return Describe("FUND", id, useShort)
        End Function

        Public Function Campaign_GetCampaignDescription(id As Integer, Optional useShort As Boolean = False, Optional unused As Integer = 0, Optional unused2 As Integer = 0) As String
            Return Describe("CAMPAIGN", id, useShort)
        End Function

        Public Function Appeal_GetAppealDescription(id As Integer, Optional useShort As Boolean = False, Optional unused As Integer = 0, Optional unused2 As Integer = 0) As String
            Return Describe("APPEAL", id, useShort)
        End Function

        Public Function Package_GetPackageDescription(id As Integer, Optional useShort As Boolean = False) As String
            Return Describe("PACKAGE", id, useShort)
        End Function

        ''' <summary>Whether funds (and so on) are shown by their lookup ID rather than their name:
        ''' a preference of the current user.</summary>
        Public Function Fund_UseShortDesc() As Boolean
            Return Users_GetUserPref(EUSERFields.eREGUser_ShortAccountDescrioptn) <> 0
        End Function

        Public Function Campaign_UseShortDesc() As Boolean
            Return Users_GetUserPref(EUSERFields.eREGUser_ShortAccountDescrioptn) <> 0
        End Function

        Public Function APPEAL_UseShortDesc() As Boolean
            Return Users_GetUserPref(EUSERFields.eREGUser_ShortAccountDescrioptn) <> 0
        End Function

        Public Function Package_UseShortDesc() As Boolean
            Return Users_GetUserPref(EUSERFields.eREGUser_ShortAccountDescrioptn) <> 0
        End Function

        Private Shared Function Describe(table As String, id As Integer, useShort As Boolean) As String
            Dim t = Host.Db.Query("SELECT LOOKUP_ID, DESCRIPTION FROM " & table & " WHERE ID = @p0", id)
            If t.Rows.Count = 0 Then Return ""
            Dim v = t.Rows(0)(If(useShort, 0, 1))
            Return If(IsDBNull(v), "", CStr(v))
        End Function

        ''' <summary>Splits a name such as "Dr. John Q. Public Jr." into its parts.</summary>
        Public Sub ParseName(fullName As String, Optional ByRef title As String = Nothing, Optional ByRef firstName As String = Nothing,
                             Optional ByRef middleName As String = Nothing, Optional ByRef lastName As String = Nothing,
                             Optional ByRef suffix As String = Nothing, Optional ByRef order As String = Nothing, Optional ByRef keyword As String = Nothing)
            Dim words = If(fullName, "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries).ToList()
            title = "" : firstName = "" : middleName = "" : lastName = "" : suffix = ""
            If words.Count > 1 AndAlso Host.Db.Scalar("SELECT COUNT(*) FROM TABLEENTRIES WHERE CODETABLESID = @p0 AND UPPER(LONGDESCRIPTION) = UPPER(@p1)", _CRecordTitles, words(0)) > 0 Then
                title = words(0) : words.RemoveAt(0)
            End If
            If words.Count > 1 AndAlso Host.Db.Scalar("SELECT COUNT(*) FROM TABLEENTRIES WHERE CODETABLESID = @p0 AND UPPER(LONGDESCRIPTION) = UPPER(@p1)", _CRecordSuffixes, words(words.Count - 1)) > 0 Then
                suffix = words(words.Count - 1) : words.RemoveAt(words.Count - 1)
            End If
            If words.Count > 0 Then lastName = words(words.Count - 1) : words.RemoveAt(words.Count - 1)
            If words.Count > 0 Then firstName = words(0) : words.RemoveAt(0)
            middleName = String.Join(" ", words)
            order = "FML"
            keyword = lastName
        End Sub

        Private Const _CRecordTitles As Integer = 5012, _CRecordSuffixes As Integer = 5013

        ''' <summary>The address block with the country line as the installed country's address
        ''' format puts it: the country of the installation is left out.</summary>
        Public Function BuildFullAddressNew(address As String, city As String, state As String, postCode As String, countyId As Integer, countryId As Integer, nzSuburb As String, nzCity As String) As String Implements IBBCommonCode2.BuildFullAddressNew
            Dim country = If(countryId > 0, New CCodeTablesServer().GetTableEntryLongDescription(countryId), CStr(GenInfo_GetField(EGENINFOFields.Country)))
            Dim lines As New List(Of String)
            If Not String.IsNullOrEmpty(address) Then lines.Add(address)
            If Not String.IsNullOrEmpty(nzSuburb) Then lines.Add(nzSuburb)
            Dim cityLine = Trim(Trim(city & " " & state) & " " & postCode)
            If Not String.IsNullOrEmpty(nzCity) Then cityLine = Trim(nzCity & " " & postCode)
            If cityLine.Length > 0 Then lines.Add(cityLine)
            If Not String.IsNullOrEmpty(country) Then lines.Add(country)
            Return String.Join(vbCrLf, lines)
        End Function
    End Class

    Public Class CCommonCode
        Inherits _CCommonCode
    End Class

    Public Class CCommonCodeClass
        Inherits CCommonCode
    End Class

    Public Enum EGENINFOFields
        Country = 1
    End Enum
#End Region

#Region "Countries, business rules, banks"
    Public Class CCountry
        Inherits DataObject

        Public Sub New()
            MyBase.New("COUNTRY_CODES", GetType(ECOUNTRY_CODESFields))
        End Sub
    End Class

    ''' <summary>All countries (COUNTRY_CODES).</summary>
    Public Class CCountries
        Implements IEnumerable

        Private ReadOnly _items As New List(Of CCountry)

        Public Sub Init(sc As IBBSessionContext)
            _items.Clear()
            For Each r As DataRow In Host.Db.Query("SELECT * FROM COUNTRY_CODES ORDER BY ID").Rows
                Dim c As New CCountry
                c.Init(sc)
                c.LoadRow(r)
                _items.Add(c)
            Next
        End Sub

        Public Sub CloseDown()
            _items.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class CCountriesClass
        Inherits CCountries
    End Class

    Public Enum ECOUNTRY_CODESFields
        ID = 1
        ECOUNTRY_CODES_LOOKUPID = 1
        COUNTRYCODESID = 2
        DESCRIPTION = 3
        eCC_Description = 3
        NLSISO3CODE = 4
        eCC_NLSISO3Code = 4
        CURRENCYSYMBOL = 5
        eCC_CurrencySymbol = 5
    End Enum

    ''' <summary>The system business rules (BUSINESS_RULES: RULE_ID, VALUE).</summary>
    <Runtime.InteropServices.ProgId("RE7.CBBSystemBusinessRule")>
    Public Class CBBSystemBusinessRule
        Implements IBBSystemBusinessRule

        Public Sub Init(sc As IBBSessionContext) Implements IBBSystemBusinessRule.Init
        End Sub

        Public Sub CloseDown() Implements IBBSystemBusinessRule.CloseDown
        End Sub

        Public Function GetRule(rule As Integer) As Object Implements IBBSystemBusinessRule.GetRule
            Return Host.Db.Scalar("SELECT VALUE FROM BUSINESS_RULES WHERE RULE_ID = @p0", rule)
        End Function
    End Class

    ''' <summary>A bank (BANK).</summary>
    Public Class CBankClass
        Inherits DataObject

        Public Sub New()
            MyBase.New("BANK", GetType(EBANKFields))
        End Sub
    End Class

    Public Enum EBANKFields
        ID = 1
        NAME = 2
        SORT_CODE = 3
        SORT_CODE_RAW = 4
    End Enum
#End Region
End Namespace
