' Helper methods that turn back-office constituent records into text blocks, match incoming web
' donor data against existing constituents and organizations, and create, load or open constituent
' records. Every instance method works through the Plugin's session context, code table server and
' common code, so Plugin must be set, normally by the constructor, before any of them is called.
' Incoming data is first converted into a ConstitData by CreateConstitDataFromDonorData and then
' passed to AutoMatch_Constituent. The AutoMatch methods then call BuildConstitBlock or
' BuildOrgBioBlock to produce the text block returned through their ByRef argument. The address
' formatters share one cached country label line number across all instances.
Imports LuminateOnlineREPluginUI.CyneVik
Imports Eltelix.PIA.RE7.REQUEX
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.RELibB
Imports BBWOModel = Eltelix.WebServices.Adapter.RE

<CLSCompliant(False)>
Partial Public Class ConstituentHelper
    ''' <summary>
    ''' Backing field for Plugin; the methods below read it directly or through the property, so
    ''' both always see the same object.
    ''' </summary>
    Private mPlugin As Plugin

    Public Property Plugin() As Plugin
        Get
            Return mPlugin
        End Get
        Set(ByVal value As Plugin)
            mPlugin = value
        End Set
    End Property

    ''' <summary>
    ''' Shared cache for the address line that holds the default country; -1 means it has not been
    ''' read yet. Because it is Shared, one successful lookup serves every instance for the life of
    ''' the process.
    ''' </summary>
    Private Shared countryLabelLineNum As Integer = -1
    ''' <summary>
    ''' Returned by AutoMatch_Constituent in place of a record ID when the search finds more than
    ''' one candidate, so callers must test for it before treating the result as an ID.
    ''' </summary>
    Public Const DUPLICATES_FOUND_ID As Integer = -1

    Public Sub New(ByVal oPlugin As Plugin)
        Me.Plugin = oPlugin
    End Sub

    ''' <summary>
    ''' Loads the record for an ID and formats it with the CRecord overload, then releases it. An ID
    ''' of zero or less returns Nothing without touching the database.
    ''' </summary>
    Public Function BuildConstitBlock(ByVal constitID As Integer) As String
        Dim sRes As String = Nothing

        If constitID > 0 Then
            Dim oConstit As New CRecord
            oConstit.Init(mPlugin.SessionContext)
            oConstit.Load(constitID)
            sRes = BuildConstitBlock(oConstit)
            ' The record is always non-Nothing here; the check only guards the CloseDown that
            ' releases it once the block text is built.
            If oConstit IsNot Nothing Then
                oConstit.CloseDown()
                oConstit = Nothing
            End If
        End If
        Return sRes
    End Function

    ''' <summary>
    ''' Produces the name line followed by the formatted preferred address, each ending in a line
    ''' break; a Nothing record gives Nothing rather than an empty string.
    ''' </summary>
    Public Function BuildConstitBlock(ByVal oConstit As CRecord) As String
        Dim sRes As String = Nothing
        Dim sb As Text.StringBuilder = Nothing

        If oConstit IsNot Nothing Then
            sb = New Text.StringBuilder
            ' Individuals are written as last name, a space, first name and a line break; any
            ' other constituent type uses the organization name instead.
            If oConstit.Fields(ERECORDSFields.CONSTITUENT_TYPE_CODE) = bbKeyIndicator.biPrimary Then
                sb.AppendFormat("{0} {1}{2}", oConstit.Fields(ERECORDSFields.BIO_LNAME), oConstit.Fields(ERECORDSFields.BIO_FNAME), vbCrLf)
            Else
                sb.AppendLine(oConstit.Fields(ERECORDSFields.ORG_NAME))
            End If
            ' An empty preferred address adds nothing, so a record without an address yields only
            ' the name line.
            Dim sAddr1 As String = FormattedAddress(oConstit.PreferredAddress)

            If Len(sAddr1) > 0 Then
                sb.AppendLine(sAddr1)
            End If
            sRes = sb.ToString
        End If
        Return sRes
    End Function

    ''' <summary>
    ''' Searches for an existing constituent that matches the incoming data. It returns the matched
    ''' ID (0 when nothing matched), or DUPLICATES_FOUND_ID when several matched, and fills
    ''' sBioBlock with either a fixed duplicates marker or the matched record's block.
    ''' </summary>
    Public Function AutoMatch_Constituent(oConstit As BBWOModel.LO.Data.ConstitData, ByRef sBioBlock As String) As Integer
        Dim sek As New RELOEncryption
        Dim sKey As String = sek.GetEncryptionKey(Me.Plugin.SessionContext)
        Dim dbVer As String = sek.GetDBVersion(Me.Plugin.SessionContext)
        Dim iRes As Integer = 0

        ' The search object needs the database encryption key and version read just above. Using
        ' releases it even if Search throws, and any such exception reaches the caller.
        Using oSearch As New BBWOModel.LO.AutoMatchSearch(mPlugin.SessionContext, sKey, dbVer)

        With oSearch
            .QueryType = Eltelix.PIA.RE7.BBInterfaces.bbQueryTypes.EQueryAutoMatchConstituents
            .Search(oConstit)
            ' Duplicates are tested before the matched ID is read, so a caller never receives an
            ' ID picked arbitrarily from several candidates.
            If .HasDuplicates Then
                iRes = DUPLICATES_FOUND_ID
                sBioBlock = "{Duplicates Found}"
            Else
                ' When no match is found the ID is 0, and BuildConstitBlock(0) leaves sBioBlock as
                ' Nothing.
                iRes = .AutoMatchConstituentID
                sBioBlock = BuildConstitBlock(iRes)
            End If
        End With
        End Using

        Return iRes
    End Function

    ''' <summary>
    ''' Looks for an existing organization by name and returns its ID (0 when none), filling
    ''' sBioBlock with that record's block. An empty name skips the name filter and searches with
    ''' only the query's own conditions.
    ''' </summary>
    Public Function AutoMatch_Organization(ByVal sOrgName As String, Optional ByRef sBioBlock As String = Nothing) As Integer
        Dim iRes As Integer = 0
        Dim sek As New RELOEncryption
        Dim sKey As String = sek.GetEncryptionKey(Me.Plugin.SessionContext)
        Dim dbVer As String = sek.GetDBVersion(Me.Plugin.SessionContext)

        Using oSvr As New BBWOModel.LO.AutoMatchSearch(mPlugin.SessionContext, sKey, dbVer)
            Dim oFlds As CFilterFields = Nothing

            With oSvr
                .QueryType = Eltelix.PIA.RE7.BBInterfaces.bbQueryTypes.EQueryAutoMatchOrgs
                If Len(sOrgName) > 0 Then
                    oFlds = .SQLStatement.FilterFields
                    ' Wrapping the existing filter conditions in an extra pair of parentheses
                    ' (left on the first, right on the last) keeps the name condition appended
                    ' below ANDed with the whole group rather than with the last term only.
                    If oFlds.Count > 0 Then
                        oFlds.Item(1).AddExtraParenL2 = True
                        oFlds.Item(oFlds.Count).AddExtraParenR2 = True
                    End If
                    ' Adds a starts-with condition, so the name typed on the web only has to match
                    ' the beginning of the stored organization name.
                    AddStringFld(oFlds, sOrgName, 14300, True)
                End If
                .Search()
                iRes = .AutoMatchConstituentID

                sBioBlock = BuildConstitBlock(iRes)

            End With
        End Using

        Return iRes
    End Function

    ''' <summary>
    ''' Finds the organization already related to a constituent by name. The host's company matcher
    ''' is tried first, then the constituent's own relationship list. A constituent ID of zero or
    ''' less returns 0 at once.
    ''' </summary>
    Public Function AutoMatch_OrganizationRelation(ByVal sOrganizationName As String, ByVal iConstituentID As Integer, Optional ByRef sBioBlock As String = Nothing) As Integer
        If iConstituentID <= 0 Then Return 0

        Dim iRes As Integer = 0

        '' added 20151123
        Dim obj As Object = CreateObject("REOPXData7.COPXDonation")
        ' The object is created late bound from its ProgID, so its interfaces are reached by
        ' DirectCast, and the call below is resolved only at run time.
        With DirectCast(obj, IBBTopObject)
            .Init(mPlugin.SessionContext)
            With DirectCast(obj, IBBDataObject)
                .Fields(EOPXDONATIONFldsFromDorrivo2.EFldOPXDonationMatchOnlyInSharedDB) = True
                .Fields(EOPXDONATIONFldsFromDorrivo2.EFldOPXDonationConstitID) = iConstituentID
                .Fields(EOPXDONATIONFldsFromDorrivo2.EFldOPXDonationFirmName) = sOrganizationName

                Try
                    ' Any exception from the match or from the fallback scan is swallowed. iRes
                    ' keeps whatever value it had reached and sBioBlock may stay unset, while
                    ' Finally still releases the object.
                    obj.AutoMatchCompanyToOrgRelationship()
                    iRes = .Fields(EOPXDONATIONFldsFromDorrivo2.EFldOPXDonationOrgRecordID)
                    ' A zero organization record ID means the matcher found nothing. The fallback
                    ' takes the first relationship labelled "Organization" whose full name equals
                    ' the given name exactly, and stops there.
                    If iRes = 0 Then
                        Dim oConstit As New CRelationships2
                        oConstit.Init(Me.Plugin.SessionContext, iConstituentID, TopViewFilter_Relationship2.VIEW_ALL)
                        Dim oRelRec As CRelationship2
                        For Each oRelRec In oConstit
                            If oRelRec.Fields(ERelationshipFields.CORPNAME_LABEL) = "Organization" AndAlso oRelRec.Fields(ERelationshipFields.BIO_FULLNAME) = sOrganizationName Then
                                iRes = oRelRec.Fields(ERelationshipFields.ORG_ID)
                                Exit For
                            End If
                        Next
                        oConstit.CloseDown()
                        oConstit = Nothing

                    End If
                    ' Only a found organization gets a bio block, and that block is just the name
                    ' passed in, not data read from the record.
                    If iRes > 0 Then
                        sBioBlock = BuildOrgBioBlock(sOrganizationName)
                    End If
                Catch ex As Exception
                    ' nop
                Finally
                    DirectCast(obj, IBBTopObject).CloseDown()
                    obj = Nothing
                End Try

            End With
        End With


        Return iRes
    End Function

    ''' <summary>
    ''' Appends one ANDed condition to a filter; it does nothing when the text is empty or the field
    ''' ID is not positive. bBeginsWith chooses a starts-with comparison over exact equality.
    ''' </summary>
    Private Shared Sub AddStringFld(ByVal ffs As CFilterFields, ByVal s As String, ByVal qfid As Integer, Optional ByVal bBeginsWith As Boolean = False)
        If Len(s) > 0 AndAlso qfid > 0 Then
            If bBeginsWith Then
                ffs.add(qfid, bbSQLOperators.EQEQStartsWithString, ESQLCompare.SC_AND, False, False, s)
            Else
                ffs.add(qfid, bbSQLOperators.EQEQEqual, ESQLCompare.SC_AND, False, False, s)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the bio block/address block
    ''' </summary>
    Public Function BuildOrgBioBlock(ByVal sOrgName As String) As String
        Dim sRes As String = String.Empty

        ' The org block is simply the name itself, with no address.
        sRes = sOrgName

        Return sRes
    End Function

    Public Function BuildOrgBioBlock(ByVal oConstitProvider As ConstituentDataProvider) As String
        Dim sRes As String = String.Empty
        ' A Nothing provider gives an empty string. Otherwise the business organization name is
        ' read from the provider's first entry, with an empty string as its default.
        If oConstitProvider IsNot Nothing Then
            sRes = oConstitProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationName,
                                                 0, Nothing, String.Empty)
        End If
        Return sRes
    End Function

    ''' <summary>
    ''' Currently this funnels straight to the ORGANIZATION2 class,
    ''' eventually this should be in the business layer. The reason it needs to stay in the plugin is that we have to 
    ''' load default data from within it and the default data must be pulled locally, not from the luminate server. Once I 
    ''' get back to it the default data shuld be loading on the server.
    ''' </summary>
    Public Function AddOrgRelationship(ByVal iOrgRecordID As Integer, ByVal iConstituentID As Integer) As Integer
        Dim iRes As Integer = 0

        ' Both IDs must be positive; otherwise nothing is created and 0 is returned.
        If iOrgRecordID > 0 AndAlso iConstituentID > 0 Then
            Dim oOrg As COrganization2 = Nothing
            oOrg = New COrganization2
            With oOrg
                ' This record is opened through a bypass context from the common code rather than
                ' the plain session context that the other methods use.
                .Init(mPlugin.CommonCode.GetBypassContext(57855 - 16416, Me.Plugin.SDLK1))
                .Fields(EORGANIZATION2FIELDS.Constituent_ID) = iConstituentID
                .Fields(EORGANIZATION2FIELDS.Organization_ID) = iOrgRecordID
                .Fields(EORGANIZATION2FIELDS.Active) = True
                .Fields(EORGANIZATION2FIELDS.Primary_Business) = True
                .Fields(EORGANIZATION2FIELDS.Matching_Eligible) = True
                ' Option defaults are loaded after the fixed fields are set, so whatever the
                ' defaults assign for these fields wins.
                If Me.Plugin.Options.OrgDefaultsEnabled Then
                    LoadOrgDefaults(oOrg, Me.Plugin)
                End If

                Try
                    .Save()
                Catch ex As Exception
                    mPlugin.HandleException(ex, mPlugin.SessionContext.MsgBoxCaption, False)
                Finally
                    If oOrg IsNot Nothing Then
                        ' The relationship ID is read in Finally after the save attempt, whether
                        ' or not it succeeded. A save error is reported through HandleException
                        ' and does not stop the return.
                        iRes = oOrg.Fields(EORGANIZATION2FIELDS.RelationshipID)
                        oOrg.CloseDown()
                        oOrg = Nothing
                    End If
                End Try

            End With

        End If

        Return iRes
    End Function

    ''' <summary>
    ''' Builds an unsaved individual record, using the given session when one is passed or the
    ''' plugin's session otherwise. It applies individual defaults when enabled and adds the signup
    ''' constituent code. It returns Nothing only when the user refuses to continue after defaults
    ''' fail to load.
    ''' </summary>
    Friend Function CreateNewConstituent(Optional ByVal SessionContext As Eltelix.PIA.RE7.BBInterfaces.IBBSessionContext = Nothing) As CRecord
        Dim oConstit As New CRecord
        With oConstit
            If SessionContext IsNot Nothing Then
                .Init(SessionContext)
            Else
                .Init(mPlugin.SessionContext)
            End If
            ' The type is set before defaults are loaded so defaults apply to an individual.
            .Fields(ERECORDSFields.CONSTITUENT_TYPE_CODE) = Eltelix.PIA.RE7.BBInterfaces.bbKeyIndicator.biPrimary
            'defaults should not be applied directly to a constitutuent. constitutuent defaults should be by event
            Try
                If Me.Plugin.Options.IndDefaultsEnabled Then
                    LoadConstitDefaults(oConstit, Me.Plugin)
                End If
            Catch ex As Exception
                ' Any exception from LoadConstitDefaults is treated as a deleted default set. Yes
                ' continues without defaults; No deletes and releases the record and returns
                ' Nothing.
                Dim defDelWarningResponse As MsgBoxResult
                defDelWarningResponse = MsgBox("The default data set specified to be used for new Individuals has been deleted.  Would you like to continue without loading the default data?", MsgBoxStyle.YesNo, "Default Set Deleted")
                If defDelWarningResponse = vbYes Then
                    'Do nothing continue as normal
                ElseIf defDelWarningResponse = vbNo Then
                    oConstit.Delete()
                    .CloseDown()
                    oConstit = Nothing
                    Return Nothing
                End If
            End Try

            ' Runs whether or not defaults loaded, and adds nothing when the option holds 0 or the
            ' code is already present.
            AddConstitCode(Me.Plugin, oConstit, mPlugin.Options.SignupConstitCodeTableEntryID)

        End With

        Return oConstit
    End Function

    ''' <summary>
    ''' Returns the record named by the provider's system ID when that ID is a real constituent.
    ''' Otherwise it returns a new record when bCreateIfInvalid is set, or Nothing. For example, a
    ''' system ID of "123" that is not a constituent is reset to 0, and with the flag off the result
    ''' is Nothing.
    ''' </summary>
    Public Function GetOrCreateConstituent(ByVal oDataProvider As ConstituentDataProvider, Optional ByVal bCreateIfInvalid As Boolean = False,
                                   Optional ByVal SessionContext As Eltelix.PIA.RE7.BBInterfaces.IBBSessionContext = Nothing) As CRecord
        Dim iConstitID As Integer
        Dim oConstit As CRecord = Nothing

        If oDataProvider IsNot Nothing Then
            ' Val turns a missing or non-numeric ID into 0, which the checks below treat the same
            ' as no ID.
            iConstitID = Val(oDataProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId, 0, Nothing, String.Empty))
            If iConstitID > 0 AndAlso Not Me.Plugin.CommonCode.IsConstituent(iConstitID) Then iConstitID = 0

            If iConstitID <= 0 Then
                If bCreateIfInvalid Then
                    oConstit = CreateNewConstituent(SessionContext)
                End If
            End If
        ElseIf bCreateIfInvalid Then
            oConstit = CreateNewConstituent(SessionContext)
        End If

        ' Loading happens only when no new record was created and a valid ID survived, so the two
        ' branches never both run.
        If oConstit Is Nothing AndAlso iConstitID > 0 Then
            oConstit = New CRecord
            With oConstit
                If SessionContext IsNot Nothing Then
                    .Init(SessionContext)
                Else
                    .Init(Me.Plugin.SessionContext)
                End If
                .Load(iConstitID)
                '234789
            End With
        End If

        Return oConstit
    End Function

    ''' <summary>
    ''' An empty string stands for a Nothing address; each field is converted with CStr before it
    ''' goes to the shared formatter.
    ''' </summary>
    Public Function FormattedAddress(ByVal oAddr As CConstitAddress) As String
        If oAddr Is Nothing Then
            Return String.Empty
        End If
        '04/16/09 added NZCity and NZSuburb parameters on call to FormattedAddressInternal
        Return FormattedAddressInternal(
        CStr(oAddr.Fields(ECONSTIT_ADDRESSFields.BIO_ADDRESS_STREET)),
        CStr(oAddr.Fields(ECONSTIT_ADDRESSFields.BIO_ADDRESS_CITY)),
        CStr(oAddr.Fields(ECONSTIT_ADDRESSFields.BIO_ADDRESS_STATE)),
        CStr(oAddr.Fields(ECONSTIT_ADDRESSFields.BIO_ADDRESS_ZIP)),
        CStr(oAddr.Fields(ECONSTIT_ADDRESSFields.BIO_ADDRESS_COUNTY)),
        CStr(oAddr.Fields(ECONSTIT_ADDRESSFields.BIO_ADDRESS_COUNTRY)),
        CStr(oAddr.Fields(ECONSTIT_ADDRESSFields.BIO_ADDRESS_NZ_SUBURB)),
        CStr(oAddr.Fields(ECONSTIT_ADDRESSFields.BIO_ADDRESS_NZ_CITY)))
    End Function

    ''' <summary>
    ''' Same formatting for the web address model, whose properties are already strings.
    ''' </summary>
    Public Function FormattedAddress(ByVal oAddr As BBWOModel.LO.Data.AddressInformation) As String
        If oAddr Is Nothing Then
            Return String.Empty
        End If
        '04/16/09 added NZCity and NZSuburb parameters on call to FormattedAddressInternal
        Return FormattedAddressInternal(
        oAddr.StreetAddress,
        oAddr.City,
        oAddr.State,
        oAddr.ZIP,
        oAddr.County,
        oAddr.Country,
        oAddr.NZSuburb,
        oAddr.NZCity)
    End Function

    ''' <summary>
    ''' For the data model each field is unwrapped with ParseFieldData first. The country is passed
    ''' as its long description, which the formatter looks up in the country code table.
    ''' </summary>
    Public Function FormattedAddress(ByVal oAddressData As BBWOModel.LO.Data.AddressData) As String
        If oAddressData Is Nothing Then
            Return String.Empty
        End If
        Return FormattedAddressInternal(
       BBWOModel.LO.Data.FieldData.ParseFieldData(oAddressData.Address),
       BBWOModel.LO.Data.FieldData.ParseFieldData(oAddressData.City),
       BBWOModel.LO.Data.FieldData.ParseFieldData(oAddressData.State),
       BBWOModel.LO.Data.FieldData.ParseFieldData(oAddressData.ZIP),
       BBWOModel.LO.Data.FieldData.ParseFieldData(oAddressData.County),
       BBWOModel.LO.Data.FieldData.ParseFieldData(oAddressData.CountryLongDescription),
       BBWOModel.LO.Data.FieldData.ParseFieldData(oAddressData.NZ_Suburb),
       BBWOModel.LO.Data.FieldData.ParseFieldData(oAddressData.NZ_City))
    End Function

    ''' <summary>
    ''' Builds the full address text through the common code, which takes table entry IDs for county
    ''' and country. When no country ID applies, the database's default country text on its label
    ''' line is replaced with the given country name.
    ''' </summary>
    Private Function FormattedAddressInternal(ByVal address As String, ByVal city As String, ByVal state As String, ByVal postCode As String,
                                              ByVal county As String, ByVal countryLong As String, ByVal nzSuburb As String, ByVal nzCity As String) As String
        Dim csvr As CCodeTablesServer = Me.Plugin.CodeTableServer
        Dim com As CCommonCode = Me.Plugin.CommonCode
        Dim com2 As IBBCommonCode2 = com
        ' The country is looked up among active entries first and then again including inactive
        ' ones. A missing entry leaves countryID at 0.
        Dim countryID As Integer = csvr.GetTableEntryID(countryLong, ECodeTableNumbers.ADDRESS_COUNTRY)

        'added this back in to account for country entry is not found. handle odd situation of country code table entry missing
        If countryID = 0 Then countryID = csvr.GetTableEntryID(countryLong, ECodeTableNumbers.ADDRESS_COUNTRY, OnlyActive:=False)

        ' County is looked up including inactive entries in one step; 0 means no county entry.
        Dim countyID As Integer = csvr.GetTableEntryID(county, ECodeTableNumbers.County, OnlyActive:=False)
        Dim retVal As String

        retVal = com2.BuildFullAddressNew(address, city, state, postCode, countyID, countryID, nzSuburb, nzCity)
        'added this back in also to account for if address comes back empty but we do have address info
        If countryID <> 0 AndAlso retVal Is Nothing Then
            ' A Nothing result with a known country is retried with country 0, so the address
            ' still comes back without the country formatting.
            countryID = 0
            retVal = com2.BuildFullAddressNew(address, city, state, postCode, countyID, countryID, nzSuburb, nzCity)
        End If

        ' If no default country id defined on Dorrivo and countryLong has value
        If 0 = countryID AndAlso countryLong IsNot Nothing AndAlso GetDefaultCountryLabelLineNumber() > 0 Then
            Dim lines As String() = retVal.Split(vbCr)
            If countryLabelLineNum <= lines.Count Then
                ' Replaces the default country text from general information with the given
                ' country name on that line only, leaving other lines untouched.
                lines(countryLabelLineNum - 1) = lines(countryLabelLineNum - 1).Replace(CStr(com.GenInfo_GetField(Eltelix.PIA.RE7.RELibB.EGENINFOFields.Country)), countryLong)
                ' The lines are rejoined with no separator, so each vbLf left after splitting on
                ' vbCr is what keeps the line breaks.
                retVal = String.Join(String.Empty, lines)
            End If
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Reads the address label line that holds the default country once and caches it in the Shared
    ''' field. A failure leaves it at -1, so the query is retried on the next call.
    ''' </summary>
    Private Function GetDefaultCountryLabelLineNumber() As Integer

        If countryLabelLineNum < 0 Then

            Try
                'Retrieve linenumber of Country on Dorrivo
                Dim db As New REDataBaseAccess(Me.Plugin.SessionContext)
                Dim sSQLstr As String = "select LINE_NUM" &
                              " from dbo.COUNTRY_LABELS" &
                              " inner join dbo.COUNTRY_CODES" &
                              " on COUNTRY_LABELS.COUNTRY_ID = COUNTRY_CODES.ID" &
                              " inner join dbo.GENERAL_INFORMATION" &
                              " on COUNTRY_CODES.COUNTRYCODESID = GENERAL_INFORMATION.COUNTRY" &
                              " where FIELD_NUM = 5" 'Address Block1 Field

                ' A stored value of 0 or less is cached as is, and FormattedAddressInternal then
                ' skips the country replacement.
                countryLabelLineNum = Convert.ToInt32(db.ExecuteScalar(sSQLstr))

            Catch ex As Exception
                ' The error is shown to the user and the method returns -1, which callers treat as
                ' no line number.
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Plugin.SessionContext.MsgBoxCaption)
            End Try
        End If

        Return countryLabelLineNum
    End Function

    ''' <summary>
    ''' This opens the constituent specified in the current session
    ''' </summary>
    ''' <returns>The constituents id if it is known</returns>
    Public Function OpenConstituent(ByVal iConstituentID As Integer, Optional ByVal readOnlyMode As Boolean = False) As Integer
        ' Loads the record and opens it non-modally. Any exception is shown in a message box
        ' rather than thrown.
        Try
            If iConstituentID > 0 Then
                Dim oConstit As New CRecord
                With oConstit
                    .Init(Me.Plugin.SessionContext)
                    .Load(iConstituentID)
                    ' The ID is replaced with the one the opened record reports; if loading fails,
                    ' the input ID is returned unchanged.
                    iConstituentID = OpenConstituent(oConstit, False, readOnlyMode)
                End With
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Plugin.SessionContext.MsgBoxCaption)
        End Try

        Return iConstituentID
    End Function

    ''' <summary>
    ''' Opens the host's record window on a loaded constituent (modal when asked, with the record
    ''' in read-only mode when asked) and returns the record's ID.
    ''' </summary>
    Public Function OpenConstituent(ByVal oConstit As CRecord, ByVal bModal As Boolean, ByVal readOnlyMode As Boolean) As Integer
        ' Read-only mode is set before the window is shown so the window opens in that mode.
        oConstit.ReadOnlyMode = readOnlyMode
        Dim miscui As IBBMiscUI = New Eltelix.PIA.RE7.RELibUI.CMiscUIClass
        miscui.Init(Me.Plugin.SessionContext)
        miscui.ShowUIForDataObjectO(bbDataObjConstants.eRecord, oConstit, bModal, 0, Nothing, Nothing)
        miscui.CloseDown()
        Return CInt(oConstit.Fields(ERECORDSFields.eRecordsRecordID))
    End Function

#Region " Phone Type Enumeration "
    ''' <summary>
    ''' Phone Type Enumeration
    ''' </summary>
    Public Enum EPhoneType
        ' Value = Form.Control.Tag
        EmailAddress = 0
        HomePhone = 1
        FaxNumber = 2
    End Enum
#End Region


    ''' <summary>
    ''' Adds one constituent code table entry to a record unless it is already present. The VB
    ''' comparison with Nothing makes an ID of 0 mean no code.
    ''' </summary>
    Public Shared Sub AddConstitCode(ByVal oPlugin As Plugin, ByVal oConstit As CRecord, ByVal ConstitCodeToAdd As Integer)

        ' We need to add in the Constituent code for new constituents from the Signup and My Account pages

        ' Test to see if the constituent code is already set, in which case we won't add it
        Dim bAddConstitCode As Boolean = True
        Dim CodeID As Integer
        Dim sCode As String
        Dim o As CConstituentCode

        If ConstitCodeToAdd <> Nothing Then

            ' Each existing code is stored as a description, so it is converted back to its table
            ' entry ID before it is compared with the requested ID.
            For Each o In oConstit.ConstituentCodes
                CodeID = oPlugin.CodeTableServer.GetTableEntryID(o.Code, ECodeTableNumbers.CONSTITUENT_CODES)

                ' Get constituent code from Codeid
                If ConstitCodeToAdd.Equals(CodeID) Then
                    ' A match stops the scan and nothing is added, so the same code is not added
                    ' twice.
                    bAddConstitCode = False
                    Exit For
                End If

            Next

            If bAddConstitCode Then
                'Now add in the constituent code for people adding themselves from the web
                sCode = oPlugin.CodeTableServer.GetTableEntryDescription(ConstitCodeToAdd, ECodeTableNumbers.CONSTITUENT_CODES,
                                                                         oPlugin.UseShortDescription)
                ' An ID whose description comes back empty adds nothing. Short or long
                ' descriptions are chosen by the plugin setting.
                If Len(sCode) > 0 Then
                    'Add to collection
                    Dim oCode As CConstituentCode = oConstit.ConstituentCodes.Add

                    With oCode
                        .Fields(Eltelix.PIA.RE7.ConstitData.ECONSTITUENT_CODEFields.CONSTITUENT_CODE) = sCode
                        ' The date added is built as a four-digit year followed by a two-digit
                        ' month and day, so month 3 is written as "03".
                        .Fields(Eltelix.PIA.RE7.ConstitData.ECONSTITUENT_CODEFields.CONSTITUENT_CODE_DATE_ADDED) = String.Concat(Year(Now).ToString(),
                                                                                                                                   Month(Now).ToString("00"),
                                                                                                                                   Now.Day.ToString("00"))
                    End With
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the single-code overload to each ID in order; a Nothing or empty array does nothing.
    ''' </summary>
    Public Shared Sub AddConstitCode(ByVal oPlugin As Plugin, ByVal oConstit As CRecord, ByVal ConstitCodesToAdd() As Integer)

        If ConstitCodesToAdd IsNot Nothing AndAlso ConstitCodesToAdd.Length > 0 Then

            For Each ID As Integer In ConstitCodesToAdd
                AddConstitCode(oPlugin, oConstit, ID)
            Next

        End If

    End Sub

    ' Parse data from the Donor Address and communication method
    Public Shared Function CreateConstitDataFromDonorData(ByVal oPlugin As Plugin, ByVal oTran As BBWOModel.LO.Data.DonorInformation) As BBWOModel.LO.Data.ConstitData
        ' this is an awkward exception handler that seems to be there because almost anything in here can have a NULL reference exception
        ' and we never know what is going to be missing. This results in an error that is not exciting to the end user, fixing the API when
        ' this does lead to a new bug.
        Try
            ' The result is the web constituent model the auto-match search takes. Any exception
            ' along the way makes the method return Nothing instead of throwing.
            Dim oConstit As New BBWOModel.LO.Data.ConstitData
            With oTran
                oConstit.Biographical = New BBWOModel.LO.Data.BioData
                oConstit.Address = New BBWOModel.LO.Data.MainAddressData
                oConstit.Address.Preferred_Address = New BBWOModel.LO.Data.AddressData
                ' An upper bound of 2 creates three slots. The code uses 0 for email, 1 for the
                ' personal phone and 2 for the business fax, and CreateDonorDataFromConstitData
                ' reads them back with the same indices.
                oConstit.Address.Preferred_Address.Phones = New BBWOModel.LO.Data.PhoneData(2) {}
                oConstit.Address.Preferred_Address.Phones(1) = New BBWOModel.LO.Data.PhoneData
                oConstit.Address.Preferred_Address.Phones(0) = New BBWOModel.LO.Data.PhoneData
                oConstit.Address.Preferred_Address.Phones(2) = New BBWOModel.LO.Data.PhoneData

                oConstit.Primary_Business_information = New BBWOModel.LO.Data.PrimaryBusinessData
                oConstit.Primary_Business_information.Is_Primary = CStr(True)
                If Not .Address Is Nothing Then

                    ' force CRLF carriage returns to replace LF only line feeds 
                    If InStr(.Address.StreetAddress, vbLf) > 0 AndAlso InStr(.Address.StreetAddress, vbCrLf) = 0 Then
                        ' Bare LF breaks are turned into CRLF only when the text has no CRLF at
                        ' all. For example, a street with one LF becomes two lines separated by
                        ' CRLF, while mixed text is left as is. The new value is also written back
                        ' to the donor object.
                        .Address.StreetAddress = Replace(.Address.StreetAddress, vbLf, vbCrLf)
                    End If

                    ' The street goes into both Addrline1 and Address.
                    oConstit.Address.Preferred_Address.Addrline1 = .Address.StreetAddress
                    oConstit.Address.Preferred_Address.City = .Address.City
                    oConstit.Address.Preferred_Address.CountryLongDescription = .Address.Country
                    oConstit.Address.Preferred_Address.County = .Address.County
                    oConstit.Address.Preferred_Address.NZ_City = .Address.NZCity
                    oConstit.Address.Preferred_Address.NZ_Suburb = .Address.NZSuburb
                    oConstit.Address.Preferred_Address.State = .Address.State
                    oConstit.Address.Preferred_Address.Address = .Address.StreetAddress
                    oConstit.Address.Preferred_Address.ZIP = .Address.ZIP


                End If
                ' BackOfficeID carries an existing constituent's system ID when the donor already
                ' has one; the company relation ID below plays the same role for the work
                ' relationship.
                oConstit.Biographical.System_ID = .BackOfficeID 'test for existing constituent
                oConstit.Primary_Business_information.Org_Name = .CompanyName
                oConstit.Primary_Business_information.System_ID = .CompanyRelationID                ' used to test for existing relationships when work address is filled out
                oConstit.Biographical.Constituent_Code = .ConstituentCodeID
                ' Without PhoneTypes no phones are filled and all three slots stay empty. Missing
                ' type names are filled from the plugin's defaults and written back into the donor
                ' object as well.
                If .PhoneTypes IsNot Nothing Then
                    If Len(.PhoneTypes.Email) <= 0 Then
                        .PhoneTypes.Email = oPlugin.GetPhoneType(Eltelix.PIA.RE7.BBInterfaces.EST_PhoneType.ESTPhoneEmail)
                    End If
                    ' for setting type on constituent phone object
                    oConstit.Address.Preferred_Address.Phones(0).Phone_number = .EmailAddress
                    ' The email is stored as a phone entry whose type is the email phone type
                    ' name.
                    oConstit.Address.Preferred_Address.Phones(0).Phone_type = .PhoneTypes.Email          ' Put Names in Here
                    ' setting default phone descriptions
                    If Len(.PhoneTypes.Business) <= 0 Then
                        .PhoneTypes.Business = oPlugin.GetPhoneType(Eltelix.PIA.RE7.BBInterfaces.EST_PhoneType.ESTPhoneWork)
                    End If
                    ' The fax number is formatted for the business phone type before it is stored
                    ' in slot 2.
                    oConstit.Address.Preferred_Address.Phones(2).Phone_number = modPlugin.FormatPhone(oPlugin, .PhoneTypes.Business, .Fax)
                    oConstit.Address.Preferred_Address.Phones(2).Phone_type = .PhoneTypes.Business 'lets try this
                    ' setting default phone descriptions
                    If Len(.PhoneTypes.Personal) <= 0 Then
                        .PhoneTypes.Personal = oPlugin.GetPhoneType(Eltelix.PIA.RE7.BBInterfaces.EST_PhoneType.ESTPhonePrimary)
                    End If
                    ' The main phone is formatted for the personal phone type and stored in slot
                    ' 1.
                    oConstit.Address.Preferred_Address.Phones(1).Phone_number = modPlugin.FormatPhone(oPlugin, .PhoneTypes.Personal, .Phone)
                    oConstit.Address.Preferred_Address.Phones(1).Phone_type = .PhoneTypes.Personal
                End If

                oConstit.Biographical.First_Name = .FirstName
                oConstit.Biographical.Last_Name = .LastName
                oConstit.Biographical.Title_1 = .Title

            End With
            Return oConstit
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Update Donor Data obj with Constituent field data ex: fname, lname, etc
    ''' </summary>
    ''' <param name="oDonorInformation">BBWOModel.LO.Data.DonorInformation (Donor Information Object)</param>
    ''' <returns>Updated Donor Object</returns>
    Public Shared Function CreateDonorDataFromConstitData(ByVal oDonorInformation As BBWOModel.LO.Data.DonorInformation, ByVal oConstitProvider As ConstituentDataProvider) As BBWOModel.LO.Data.DonorInformation

        ' Copies constituent fields into the given donor object and returns that same instance.
        ' The system ID and relation ID are provider strings converted to Integer.
        oDonorInformation.BackOfficeID = CType( _
                    oConstitProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId, 0, Nothing, String.Empty), Integer)

        oDonorInformation.CompanyName = _
                oConstitProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationName, 0, Nothing, String.Empty)

        oDonorInformation.CompanyRelationID = CType( _
                    oConstitProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationRelationID, 0, Nothing, String.Empty), Integer)

        oDonorInformation.Title = _
                oConstitProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioTitle1, 0, Nothing, String.Empty)

        oDonorInformation.FirstName = _
                oConstitProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioFirstName, 0, Nothing, String.Empty)

        oDonorInformation.LastName = _
        oConstitProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioLastName, 0, Nothing, String.Empty)

        With oDonorInformation
            ' Show Email / Legacy Phone 1
            With oConstitProvider.ConstituentData.Address.Preferred_Address.Phones(0)
                If Not String.IsNullOrEmpty(.Phone_type) Then
                    oDonorInformation.PhoneTypes.Email = .Phone_type
                    oDonorInformation.EmailAddress = .Phone_number
                End If
            End With

            'Show Business Fax / Legacy Phone 2
            With oConstitProvider.ConstituentData.Address.Preferred_Address.Phones(2)
                If Not String.IsNullOrEmpty(.Phone_type) Then
                    oDonorInformation.PhoneTypes.Business = .Phone_type
                    oDonorInformation.Fax = .Phone_number
                End If
            End With

            'Show Phone 3
            With oConstitProvider.ConstituentData.Address.Preferred_Address.Phones(1)
                If Not String.IsNullOrEmpty(.Phone_type) Then
                    oDonorInformation.PhoneTypes.Personal = .Phone_type
                    oDonorInformation.Phone = .Phone_number
                End If
            End With

            ' Unlike the phones, every address field is overwritten, using empty strings where the
            ' provider has no value.
            With .Address
                .City = oConstitProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressCity, 0, Nothing, String.Empty)
                .Country = oConstitProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressCountry, 0, Nothing, String.Empty)
                .County = oConstitProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressCounty, 0, Nothing, String.Empty)
                .NZCity = oConstitProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressNZCity, 0, Nothing, String.Empty)
                .NZSuburb = oConstitProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressNZSuburb, 0, Nothing, String.Empty)
                .State = oConstitProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressState, 0, Nothing, String.Empty)
                .StreetAddress = oConstitProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressLine1, 0, Nothing, String.Empty)
                .ZIP = oConstitProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressZip, 0, Nothing, String.Empty)
            End With

        End With

        Return oDonorInformation
    End Function


    ''' <summary>
    ''' Parses the Acknowledgee info into a new Constit Object
    ''' </summary>
    Public Shared Function CreateConstitDataFromAcknowledgeeData(ByVal plugin As Plugin, ByVal tran As BBWOModel.LO.Data.GiftInformation.TributeInformation.AcknowledgeeInformation) As BBWOModel.LO.Data.ConstitData
        ' Builds a minimal constituent model for a tribute acknowledgee: name, street, city, state
        ' and ZIP. It has a single phone slot holding the email address.
        Dim oConstit As New BBWOModel.LO.Data.ConstitData
        With tran
            oConstit.Biographical = New BBWOModel.LO.Data.BioData
            oConstit.Biographical.First_Name = .FirstName
            oConstit.Biographical.Last_Name = .LastName
            oConstit.Address = New BBWOModel.LO.Data.MainAddressData
            oConstit.Address.Preferred_Address = New BBWOModel.LO.Data.AddressData

            oConstit.Address.Preferred_Address.Addrline1 = .Address.StreetAddress
            oConstit.Address.Preferred_Address.City = .Address.City
            oConstit.Address.Preferred_Address.State = .Address.State
            oConstit.Address.Preferred_Address.ZIP = .Address.ZIP
            ' An upper bound of 0 creates one slot, used only for the email.
            oConstit.Address.Preferred_Address.Phones = New BBWOModel.LO.Data.PhoneData(0) {}

            oConstit.Address.Preferred_Address.Phones(0) = New BBWOModel.LO.Data.PhoneData
            oConstit.Address.Preferred_Address.Phones(0).Phone_number = .EmailAddress
            ' The email slot always receives the plugin's email phone type name, because the
            ' acknowledgee data carries no phone types.
            oConstit.Address.Preferred_Address.Phones(0).Phone_type = plugin.GetPhoneType(Eltelix.PIA.RE7.BBInterfaces.EST_PhoneType.ESTPhoneEmail)

        End With
        Return oConstit
    End Function

End Class
