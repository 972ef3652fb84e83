' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.BBInterfaces: the shared
' interfaces and enums (see HostStandIn.vb). Enum members that name the same thing share a value.
Namespace Eltelix.PIA.RE7.BBInterfaces

    Public Interface IBBTransactor
        Sub BeginTrans(name As String)
        Sub Commit()
        Sub Rollback()
        ReadOnly Property TranCount As Integer
        ReadOnly Property DescriptionChain As String
    End Interface

    Public Interface IBBSecurityAccess
        Function AccessTo(rightId As Integer, subId As Integer) As Boolean
        Function HasSuperVisorRights(userId As Integer) As Boolean
        Function AccessToActionConstituent(action As ESecurityAccessActionConstituent) As Boolean
        Function AccessToConstituent(access As ESecurityAccessConstituent) As Boolean
        Function AccessToGift(access As ESecurityAccessGift) As Boolean
        Function AccessToCodeTables(codeTable As Integer) As Boolean
    End Interface

    Public Interface IBBCOMRoomate
        Function CreateObjectInSameApartment(progId As String) As Object
    End Interface

    Public Interface IBBTopObject
        Sub Init(sc As IBBSessionContext)
        Sub CloseDown()
    End Interface

    Public Interface IBBDataObject
        Default Property Fields(field As Integer) As Object
        Sub CloseDown()
        ReadOnly Property MetaField As IBBMetaField
        Property Dirty As Boolean
        ReadOnly Property Initialized As Boolean
    End Interface

    Public Interface IBBMetaField
        ReadOnly Property DisplayText(field As Integer) As String
        ReadOnly Property MaxFieldLength(field As Integer) As Integer
        ReadOnly Property TableNumber(field As Integer) As Integer
        ReadOnly Property UserLookup(field As Integer) As Boolean
        ReadOnly Property UserTableNumber(field As Integer) As Integer
    End Interface

    Public Interface IBBFieldDefer
        Sub DeferFields()
        Sub RequestException(field As Integer)
    End Interface

    Public Interface IBBPhone
        Inherits IBBDataObject
    End Interface

    Public Interface IBBAttribute
        Inherits IBBDataObject
        ReadOnly Property AttributeDataType As bbAttributeTypes
        ReadOnly Property MustBeUnique As Boolean
    End Interface

    Public Interface IBBAttributes
        Inherits IEnumerable
        ReadOnly Property Count As Integer
    End Interface

    Public Interface IBBAttributesAPI
        Inherits IBBAttributes
        Function Add() As IBBAttribute
        Sub Remove(attribute As IBBAttribute)
    End Interface

    Public Interface IBBSearchScreen
        Sub Init(sc As IBBSessionContext)
        Sub CloseDown()
        Property AllowAddNew(Optional searchType As bbSearchTypes = bbSearchTypes.SearchAll) As Boolean
        Sub ClearSearchTypes()
        Sub AddSearchType(searchType As bbSearchTypes)
        Property DefaultSearchType As bbSearchTypes
        Property CustomProperty(name As String) As Object
        Property LimitFlags As RecordFinderLimits
        Property SearchOnLoad As Boolean
        Function ShowSearchForm() As Boolean
        ReadOnly Property SelectedOption As bbSearchScreenOption
        ReadOnly Property SelectedID As Integer
        ReadOnly Property SelectedDataObject As IBBDataObject
    End Interface

    Public Interface IBBSystemBusinessRule
        Sub Init(sc As IBBSessionContext)
        Sub CloseDown()
        Function GetRule(rule As Integer) As Object
    End Interface

    Public Interface IBBMiscUI
        Sub Init(sc As IBBSessionContext)
        Sub CloseDown()
        Function ShowUIForDataObject(dataObjectType As bbDataObjConstants, id As Integer) As Boolean
        Function ShowUIForDataObjectO(dataObjectType As bbDataObjConstants, dataObject As IBBDataObject, Optional modal As Boolean = True, Optional parentHwnd As Integer = 0, Optional moveServer As IBBMoveServer = Nothing, Optional moveClient As IBBMoveClient = Nothing) As Boolean
    End Interface

    Public Interface IBBFieldFormatter
        Function FormatField(format As Integer, value As Object, Optional flag As Boolean = False) As String
    End Interface

    Public Interface IBBExportGroup
        Function AddField(leaf As Object) As ExportData.CGroupField
        Property NumberToExport As Integer
        ReadOnly Property FilterCollections(filterType As ExportData.ExportFilterTypes) As Collection
    End Interface

    Public Interface IBBQueryServer
        ReadOnly Property QueryHeader As REQUEX.CQueryHeader
    End Interface

    Public Interface IBBCommonCode2
        Function BuildFullAddressNew(address As String, city As String, state As String, postCode As String, countyId As Integer, countryId As Integer, nzSuburb As String, nzCity As String) As String
    End Interface

    Public Interface IBBMoveClient
    End Interface

    Public Interface IBBMoveServer
        Sub Init(oSC As IBBSessionContext, Optional lDataObjectType As bbDataObjConstants = 0)
        Sub AddClient(oMoveClient As IBBMoveClient)
        Sub RemoveClient(oMoveClient As IBBMoveClient)
        ReadOnly Property EnableMoveNext(oMoveClient As IBBMoveClient) As Boolean
        ReadOnly Property EnableMovePrevious(oMoveClient As IBBMoveClient) As Boolean
        ReadOnly Property FirstRecord(oMoveClient As IBBMoveClient) As Integer
        ReadOnly Property LastRecord(oMoveClient As IBBMoveClient) As Integer
        ReadOnly Property NextRecord(oMoveClient As IBBMoveClient) As Integer
        ReadOnly Property PreviousRecord(oMoveClient As IBBMoveClient) As Integer
        Sub Highlight(sKey As String, bRefresh As Boolean)
    End Interface

    Public Enum EST_PhoneFormat
        ST_PHONEFORMAT_NONE = 0
    End Enum

    Public Enum EFormatDescriptors
        eft_SHORTDATE = 1
        formatPhoneNumber = 2
    End Enum

    ''' <summary>User preferences (USER_PREFS.PREF).</summary>
    Public Enum EUSERFields
        EUSER_BackColor = 1
        eREGUser_MyRequiredBackColor = 2
        bbUEF_SORTLOOKUPS = 3
        eREGUser_ShortAccountDescrioptn = 4
    End Enum

    ''' <summary>What a bypass context (CCommonCode.GetBypassContext) lets its objects skip.</summary>
    Public Enum BYPASS_FLAG
        bbBypassELS = 41439
    End Enum

    Public Enum EBBEnvironmentOptions
        eEnv_IsHosted = 1
        eo_BBHosting = 1
    End Enum

    Public Enum BBVersionInfo
        eVI_MajorVersion = 1
        REWinClientMajor = 1
        eVI_MinorVersion = 2
        eVI_BuildVersion = 3
    End Enum

    Public Enum EBBProductTypes
        eConstituentExperienceProduct = 1
        eEventsProduct = 2
        eTributeProduct = 3
        eEFTProduct = 4
    End Enum

    Public Enum bbInstalledCountries
        bbStandardVersion = 0
        bbCountryUS = 0
        bbUKVersion = 1
        bbCountryUK = 1
        bbICUK = 1
        bbInstalledCountries_France = 2
    End Enum

    ''' <summary>Code table numbers (CODETABLES.CODETABLESID).</summary>
    Public Enum ECodeTableNumbers
        ADDRESS_COUNTRY = 5005
        AddressTableCountryTable = 5005
        County = 5006
        AddressInfoSource = 5007
        tableAddressInfoSources = 5007
        tableAddressTypes = 5008
        CONSTITUENT_CODES = 5010
        BBREECodeTableTenConstituentCodeTable = 5010
        tableConstituentCode = 5010
        PhoneType = 5014
        tableCreditCardTypes = 5020
        ctGiftNoteMessages = 5030
        ETRIBUTE_TYPE = 5040
        eTributeForm = 5041
        tableConstitStates = 5049
    End Enum

    ''' <summary>Static (built-in) tables the code-table server translates.</summary>
    Public Enum EStaticTableNumbers
        ePhoneType = 1
        ESTNGender = 2
        ESTPhoneShareStatus = 3
        StaticTableGiftPymtMethod = 4
        TABLE_EXPORT_TYPE = 5
        TABLE_RECORD_TYPE = 6
    End Enum

    Public Enum EST_PhoneType
        bbSTPhone = 1
        ESTPhonePrimary = 1
        ESTPhoneWork = 2
        bbSTEMailAddress = 3
        ESTPhoneEmail = 3
    End Enum

    Public Enum EST_PhoneShareStatus
        ST_SHARE_NONE = 0
        ST_SHARE_SPOUSE = 1
    End Enum

    Public Enum EST_DuplicatePhoneOption
        SbrDuplicatePhoneSkipApprovalRequired = 1
        SbrDuplicatePhoneSkipNoApprovalRequired = 2
    End Enum

    Public Enum EST_BatchType
        ST_BATCHTYPE_GiftsReceived = 1
    End Enum

    Public Enum bbAttributeTypes
        bbATYP_TEXT = 1
        bbATChar = 1
        [CHAR] = 1
        bbATYP_NUMBER = 2
        bbATNumber = 2
        NUMBER = 2
        bbATYP_DATE = 3
        bbATDate = 3
        bbADTDate = 3
        bbATYP_CURRENCY = 4
        bbATYP_BOOLEAN = 5
        bbATBool = 5
        bbADTBool = 5
        attBoolean = 5
        attMultiSelect = 6
        bbATYP_TABLE = 7
        bbATCodeTable = 7
        bbATYP_FUZZYDATE = 8
        bbADTFuzzyDate = 8
    End Enum

    Public Enum bbAttributeRecordTypes
        bbARTConstituent = 1
        bbARTGift = 2
        bbARTParticipant = 3
        bbARTSqueezePlay = 4
    End Enum

    Public Enum bbDataObjConstants
        eRecord = 1
        dataObjBatchHeader = 2
        eBank = 3
    End Enum

    Public Enum bbKeyIndicator
        bbKeyNoCheck = 0
        biPrimary = 1
        biOrganization = 2
    End Enum

    Public Enum bbTF
        bbFalse = 0
        bbTrue = -1
    End Enum

    Public Enum bbQueryTypes
        bbQueryConstit = 1
        bbQTReadsByName = 1
        EQueryAutoMatchConstituents = 1
        EQueryAutoMatchOrgs = 1
    End Enum

    Public Enum bbSearchTypes
        SearchAll = 0
        bbSTconstituent = 1
        bbSTConstituents = 1
        BB_SEARCH_TYPE_CONSTITUENT = 1
        bbSTindividual = 2
        BB_SEARCH_TYPE_CONSTITUENT_QUERY = 3
        bbSearchTypeBatch = 4
        bdxSpecialEvents = 5
    End Enum

    Public Enum bbSearchScreenOption
        bbSearchScreenOptionCancel = 0
        Edit = 1
        bbSSConstituent = 1
        OptionUseID = 1
        bbSearchScreenOptionSearchSelect = 1
        bbSearchScreenOptionAddNew = 2
        bbSearchScreenOptionSearchSelectOutsideOwnQuery = 3
    End Enum

    Public Enum RecordFinderLimits
        bbRFLimitNone = 0
        bbRFLimitConstituent = 1
    End Enum

    Public Enum bbSQLOperators
        EQEQEqual = 1
        bbSQLEqualsBeginning = 1
        EQEQStartsWithString = 2
        bbSQLStartsWith = 2
        sqlOpOR = 3
    End Enum

    Public Enum ESecurityAccessActionConstituent
        Allow = 1
    End Enum

    Public Enum ESecurityAccessConstituent
        AddNew = 1
    End Enum

    Public Enum ESecurityAccessGift
        AccessGiftTransRevision = 1
    End Enum

    Public Enum ESpecialEventFields
        ID = 1
        sefID = 1
        NAME = 2
    End Enum

    Public Enum EattributeFields
        ATTRIBUTESID = 1
        ATTRIBUTETYPESID = 2
        ATTRIBUTE_TYPE_ID = 2
        TEXT = 3
        ATTRIBUTE_VALUE = 3
        PARENTID = 4
        ATTRIBUTEDATE = 5
        COMMENTS = 6
    End Enum

    ''' <summary>Fields of a query (QUERIES table).</summary>
    Public Enum Query
        ID = 1
        QUERY_NAME = 2
        QUERY_TYPE = 3
    End Enum

    ''' <summary>An address of a constituent (CONSTIT_ADDRESS).</summary>
    Public Enum ECONSTIT_ADDRESSFields
        CONSTIT_ID = 2
        ECONSTIT_ADDRESSFIELD_FCONSTITID = 2
        ID = 6
        ECONSTIT_ADDRESSBBNC_RowId32 = 6
        SEND_MAIL = 10
        PREFERRED = 12
        SEQUENCE = 13
        [TYPE] = 14
        ECONSTIT_ADDRESSBBNC_AddressType = 14
        INFO_SOURCE = 15
        constit_address_source = 15
        DATE_FROM = 16
        ADDRESS_LINE6 = 17
        constit_address_line6 = 17
        FORMATTED_ADDRESS = 18
        ADDRESS_BLOCK = 22
        constit_address_line1 = 22
        BIO_ADDRESS_STREET = 22
        eConstAddrAddressBlock = 22
        CITY = 24
        constit_address_city = 24
        BIO_ADDRESS_CITY = 24
        eConstAddrCity = 24
        COUNTRY = 25
        cuf_country_8 = 25
        BIO_ADDRESS_COUNTRY = 25
        COUNTY = 26
        constit_address_county = 26
        BIO_ADDRESS_COUNTY = 26
        eConstAddrCounty = 26
        POST_CODE = 27
        constit_address_ZIP = 27
        BIO_ADDRESS_ZIP = 27
        STATE = 29
        constit_address_state = 29
        BIO_ADDRESS_STATE = 29
        eConstAddrState = 29
        [SHARED] = 32
        NZ_CITY = 33
        cuf_NZCity_14 = 33
        BIO_ADDRESS_NZ_CITY = 33
        NZ_SUBURB = 34
        cuf_NZSub_15 = 34
        BIO_ADDRESS_NZ_SUBURB = 34
    End Enum

    ''' <summary>A phone or e-mail of an address (CONSTIT_ADDRESS_PHONES).</summary>
    Public Enum EPhonesFields
        CONSTITADDRESSPHONESID = 1
        PHONE_TYPE = 2
        NUMBER1 = 3
        cpPHONE = 3
        CONSTIT_ADDRESS_ID = 4
        SEQUENCE = 5
        PRIMARY_FLAG = 6
        EMAIL_fld_NUMBER1 = 7
        DO_NOT_SHARE = 8
        [SHARED] = 9
        cpSHARED = 9
        DO_NOT_CALL = 10
        SHARE_STATUS = 11
        cpSHAREDISCONFIRMED = 11
    End Enum

End Namespace
