' Wraps one constituent record from the web-service adapter and lets callers read and change it by
' field code. Reads go through GetFieldById to the private GetConstitFieldByID, which walks the
' nested record, swallows any exception and turns a missing value into an empty FieldData, so
' callers get "" instead of Nothing. Writes go through SetFieldById, which assigns straight into
' the nested objects with no null checks and then raises the shared dirty flag, except for a few
' identifier codes. SetAddressLines and GetAddressLines convert multi-line text to the five
' consecutive line codes and back, and the phone helpers look up entries by type in the preferred
' or business phone array. The shared functions need no instance: they translate codes into
' categories, numeric record IDs and CRecord meta fields.
Imports Eltelix.WebServices.Adapter.RE.LO.Common

''' <summary>
''' Holds one ConstitData record and reads and writes its fields by the codes in
''' EConstituentFieldsDorrivo. The shared functions map those codes to categories, RE field numbers
''' and RE meta objects.
''' </summary>
<CLSCompliant(False)> Public Class ConstituentDataProvider

#Region "GLOBAL DECLARATIONS"

    ''' <summary>
    ''' Field codes shared by the getters, setters and mapping functions below. The five
    ''' address-line codes must stay consecutive and in order: 78-82 for the preferred address and
    ''' 83-87 for the business address. GetAddressLines loops over them as integers and
    ''' GetREAddressFieldsFromDorrivoID tests them as ranges.
    ''' </summary>
    Public Enum EConstituentFieldsDorrivo
        ''' <summary>
        ''' Not stored anywhere. GetConstitFieldByID builds it from the first, middle and last names
        ''' through BuildFullName. SetFieldById has no case for it, so writing it changes nothing
        ''' but still marks the record dirty.
        ''' </summary>
        EFldBioFullName = 57
        EFldBioFirstName = 2
        EFldBioMiddleName = 3
        EFldBioLastName = 4
        EFldBioTitle1 = 5
        EFldBioSuffix1 = 6
        EFldBioTitle2 = 74
        EFldBioSuffix2 = 75
        EFldBioNickname = 7
        EFldBioMaidenName = 8
        EFldBioGender = 9
        EFldBioBirthDate = 10
        EFldBioMaritalStatus = 11
        EFldBioDeceased = 1001
        EFldBioEthnicity = 1002
        EFldBioReligion = 1003
        ''' <summary>
        ''' Addressee and salutation live on Addressee_Salutation, not on Biographical. The getter
        ''' checks that object for Nothing; SetFieldById does not, so it must exist before these two
        ''' are written.
        ''' </summary>
        EFldBioPrimaryAddressee = 1006
        EFldBioPrimarySalutation = 1007
        EFldBioUserName = 1020
        EFldPhoneHomePhone = 21
        EFldPhoneBusinessPhone = 22
        EFldPhonePreferredEmail = 23
        ''' <summary>
        ''' Writing this code, EFldBioSystemId or EFldBusinessOrganizationRelationID leaves the
        ''' dirty flag as it was. Every other write through SetFieldById sets the flag.
        ''' </summary>
        EFLDBioConstituentID = 120
        EFLDBioEEIntegrationID = 121
        EFLDBioEEIntegrationDetails = 122
        ''' <summary>
        ''' Read from EA7RecordsID at the top level of the record, not from Biographical like the
        ''' other identifier codes in this block.
        ''' </summary>
        EFLDBioEEEA7RecordsID = 123
        ''' <summary>
        ''' The organisation codes are read and written on Biographical (Org_Name, Income and so on)
        ''' and map to EFldCatOrg. GetFieldsForCategory returns a zero-length list for that
        ''' category, so these fields are reached only by code.
        ''' </summary>
        EFldOrgOrgName = 141
        EFldOrgTarget = 142
        EFldOrgIncome = 143
        EFldOrgIndustry = 144
        EFldOrgNumEmp = 145
        EFldOrgNumSub = 146
        EFldPreferredAddressLine1 = 78
        EFldPreferredAddressLine2 = 79
        EFldPreferredAddressLine3 = 80
        EFldPreferredAddressLine4 = 81
        EFldPreferredAddressLine5 = 82
        EFldPreferredAddressCity = 15
        EFldPreferredAddressState = 16
        EFldPreferredAddressZip = 17
        EFldPreferredAddressCounty = 18
        EFldPreferredAddressCountry = 19
        EFldPreferredAddressNZCity = 114
        EFldPreferredAddressNZSuburb = 115
        EFldPreferredAddressFormattedAddress = 116
        ''' <summary>
        ''' Only the preferred address has this flag. The business address block has no counterpart
        ''' code, and GetREAddressFieldsFromDorrivoID maps this one to its own address field value.
        ''' </summary>
        EFldPreferredAddressSendMailToThisAddress = 1004
        ''' <summary>
        ''' One code stands for every phone-array entry. The entry is chosen by the separate
        ''' phone-type string passed to GetFieldById or SetFieldById, matched without regard to
        ''' case, and only the preferred address's phones are searched.
        ''' </summary>
        EFldPhoneOrEmail = 1008
        EFldBusinessOrganizationRelationID = 200
        EFldBusinessOrganizationName = 25
        EFldBusinessPosition = 26
        EFldBusinessProfession = 27
        EFldBusinessAddressLine1 = 83
        EFldBusinessAddressLine2 = 84
        EFldBusinessAddressLine3 = 85
        EFldBusinessAddressLine4 = 86
        EFldBusinessAddressLine5 = 87
        EFldBusinessCity = 30
        EFldBusinessState = 31
        EFldBusinessZip = 32
        EFldBusinessCounty = 33
        EFldBusinessCountry = 34
        EFldBusinessNZCity = 117
        EFldBusinessNZSuburb = 118
        EFldBusinessFormattedAddress = 119
        ''' <summary>
        ''' Listed among the business address codes but placed in EFldCatPrimaryBusiness by the
        ''' category map. GetRERecordIDFromDorrivoID returns 16 for it, the same number as
        ''' EFldOrgIncome.
        ''' </summary>
        EFldBusinessIndustry = 35
        ''' <summary>
        ''' Spouse codes are read and written on Spouse.Biographical. Reads return "" when Spouse or
        ''' its Biographical is missing, but SetFieldById dereferences both directly, so a spouse
        ''' object must exist before any of these is written.
        ''' </summary>
        EFldSpouseFirstName = 37
        EFldSpouseMiddleName = 38
        EFldSpouseLastName = 39
        EFldSpouseMaidenName = 40
        EFldSpouseTitle1 = 41
        EFldSpouseSuffix1 = 42
        EFldSpouseTitle2 = 76
        EFldSpouseSuffix2 = 77
        EFldSpouseClassof = 43					'Now using RECORD_ID = 80. 43 is used for Set methods
        EFldSpouseGender = 1005
        ''' <summary>
        ''' The education codes in this block and the primary-alumni block below are handled here
        ''' only by GetDorrivoCategoryForDorrivoFieldID. GetConstitFieldByID has no case for them,
        ''' so GetFieldById returns "". A few, such as EFldPrimaryEducationDateLeft and
        ''' EFldEducationSystemID, are not in the category map either and give category 0.
        ''' </summary>
        EFldEducationHistory = 44
        EFldEducationSchoolName = 45
        EFldEducationSchoolType = 46
        EFldEducationCampus = 47
        EFldEducationKnownName = 48
        EFldEducationFraternitySorority = 49
        EFldEducationDegree = 50
        EFldEducationGPA = 51
        EFldEducationClassof = 52
        EFldEducationDateEntered = 53
        EFldEducationDateGraduated = 54
        EFldEducationMajor = 55
        EFldEducationMinor = 56
        EFldPrimaryEducationClassOf = 59
        EFldPrimaryEducationSchoolName = 60
        EFldPrimaryEducationSchoolType = 62
        EFldPrimaryEducationCampus = 61
        EFldPrimaryEducationKnownName = 63
        EFldPrimaryEducationFraternitySorority = 64
        EFldPrimaryEducationDegree = 65
        EFldPrimaryEducationGPA = 66
        EFldPrimaryEducationDateEntered = 67
        EFldPrimaryEducationDateGraduated = 68
        EFldPrimaryEducationMajor = 69
        EFldPrimaryEducationMinor = 70
        EFldBioSystemId = 73
        ''' <summary>
        ''' Readable through Biographical.Import_ID. It has no SetFieldById case and no category, so
        ''' it maps to category 0 and record ID 0.
        ''' </summary>
        EFldBioImportID = 93
        EFldConstitAttributes = 101
        EFldBioRequestNoEmail = 94
        EFldPrimaryEducationSubjectOfStudy = 95
        EFldPrimaryEducationDepartment = 96
        EFldPrimaryEducationFaculty = 97
        EFldPrimaryEducationClassOfDegree = 98
        EFldPrimaryEducationRegistrationNo = 99
        EFldPrimaryEducationDateLeft = 125
        EFldPrimaryEducationStatus = 126
        EFldEducationSubjectOfStudy = 105
        EFldEducationDepartment = 106
        EFldEducationFaculty = 107
        EFldEducationClassOfDegree = 108
        EFldEducationRegistrationNo = 109
        EFldEducationPrimaryAlumni = 132
        EFldEducationDateleft = 130
        EFldEducationStatus = 131
        EFldEducationSystemID = 133
        EFldEducationAttributes = 111
        EFldGiftAttributes = 500
        EFldRemoveSpouse = 600
        EFldRemovePrimaryBusiness = 601
        ' The spouse tab's removal row; UpdateSpouse removes the spouse when the row's ID is 600.
        EFldSpouseRelationship = EFldRemoveSpouse
        ' Row and case identifiers of the editor's grids (whole addresses, the primary business
        ' address lines); not fields of the online data.
        EFLDBioPrimaryAddress = 2001
        EFLDBioSecondaryAddress = 2002
        EFldAddressLine1 = 2003
        EFldAddressLine2 = 2004
        EFldAddressLine3 = 2005
        EFldAddressLine4 = 2006
        EFldAddressLine5 = 2007
        EFldCity = 2008
        EFldState = 2009
        EFldZip = 2010
        EFldCountry = 2011
        EFldBusinessNAICSCode = 2012
        EFldBusinessNAICSDescription = 2013
        EFldPreferredAddressFullAddress = 2014
        EFldPrimaryBusinessFullAddress = 2015
    End Enum

    ''' <summary>
    ''' These are the values GetDorrivoCategoryForDorrivoFieldID returns and that
    ''' GetFieldsForCategory and MetaObjectForCategory switch on. No member is 0, so the 0 returned
    ''' for an unmapped code falls into every Case Else.
    ''' </summary>
    Public Enum EConstituentFieldCategories
        EFldCatBio = 1
        ' CAT_SPOUSE_INFO - Spouse
        EFldCatSpouse = 36
        ' CAT_PREF_ADDRESS - Address Information
        EFldCatPreferredAddress = 12
        EFldCatPhonesAndEmail = 20
        ' CAT_PRIMARY_BUSINESS - Primary Business Information
        EFldCatPrimaryBusiness = 24
        ''' <summary>
        ''' Split from EFldCatPrimaryBusiness. Business address codes map here, while organisation
        ''' name, position, profession and industry map to EFldCatPrimaryBusiness.
        ''' MetaObjectForCategory treats this category like the preferred address and answers with
        ''' the addresses meta field.
        ''' </summary>
        EFldCatPrimaryBusinessPrimaryAddress = 9924
        ' CAT_PRIMARY_ALUMNI - Primary Alumni Information
        EFldCatPrimaryAlumni = 58
        EFldCatEducationHistory = 44
        EFldCatUserLogin = 88
        EFldCatConstitAttribs = 100
        EFldCatEducationAttribs = 110
        EFldCatNotepad = 200
        EFldCatOrg = 140
    End Enum

    ''' <summary>
    ''' Chooses which sub-object the phone and address-line methods use: Preferred means
    ''' Address.Preferred_Address and PrimaryBusiness means Primary_Business_information.Address.
    ''' Any other value matches no Case, so the getters return Nothing or "" and the setters write
    ''' nothing.
    ''' </summary>
    Public Enum EAddressType
        Preferred = 0
        PrimaryBusiness = 1
    End Enum

    ''' <summary>
    ''' The record every instance method reads and writes. Replacing it through ConstituentData
    ''' redirects all later reads and writes to the new object.
    ''' </summary>
    Private mConstitData As Eltelix.WebServices.Adapter.RE.LO.Data.ConstitData
    ''' <summary>
    ''' Set by the constructor to the same object as mConstitData. The ConstituentData setter
    ''' changes only mConstitData, so after a replacement this field still refers to the record the
    ''' provider was built with.
    ''' </summary>
    Private mConstitDataSystem As Eltelix.WebServices.Adapter.RE.LO.Data.ConstitData
    Private _encryptionKey As String
    ''' <summary>
    ''' Raised by SetFieldById (except for identifier codes), SetPhoneDataByType and
    ''' SetAddressLines. No method here lowers it; only assigning False through TransactionIsDirty
    ''' brings it back down.
    ''' </summary>
    Private mbTransactionDataIsDirty As Boolean
    ''' <summary>
    ''' Held for the caller through the properties below. None of the methods in this class reads or
    ''' sets these flags.
    ''' </summary>
    Private mbAddNewSpouse As Boolean
    Private mbRemoveSpouse As Boolean
    Private mbRemovePrimaryBusiness As Boolean
    Private mbProfileInfoProcessed As Boolean

    Public Property TransactionIsDirty() As Boolean
        Get
            Return mbTransactionDataIsDirty
        End Get
        Set(ByVal value As Boolean)
            mbTransactionDataIsDirty = value
        End Set
    End Property

    Public Property AddNewSpouse() As Boolean
        Get
            Return mbAddNewSpouse
        End Get
        Set(ByVal value As Boolean)
            mbAddNewSpouse = value
        End Set
    End Property

    Public Property RemoveSpouse() As Boolean
        Get
            Return mbRemoveSpouse
        End Get
        Set(ByVal value As Boolean)
            mbRemoveSpouse = value
        End Set
    End Property

    Public Property RemovePrimaryBusiness() As Boolean
        Get
            Return mbRemovePrimaryBusiness
        End Get
        Set(ByVal value As Boolean)
            mbRemovePrimaryBusiness = value
        End Set
    End Property

    ''' <summary>
    ''' The setter swaps the record that every instance method works on. It leaves
    ''' mConstitDataSystem and the dirty flag unchanged.
    ''' </summary>
    Public Property ConstituentData() As Eltelix.WebServices.Adapter.RE.LO.Data.ConstitData
        Get
            Return mConstitData
        End Get
        Set(ByVal value As Eltelix.WebServices.Adapter.RE.LO.Data.ConstitData)
            mConstitData = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the preferred address's Phones array itself, not a copy, so changing an element
    ''' changes the record. Returns Nothing when the record, its Address or the preferred address is
    ''' missing, and also when the array itself is Nothing.
    ''' </summary>
    Public ReadOnly Property PhoneTypes() As Eltelix.WebServices.Adapter.RE.LO.Data.PhoneData()
        Get
            If ConstituentData IsNot Nothing AndAlso ConstituentData.Address IsNot Nothing AndAlso ConstituentData.Address.Preferred_Address IsNot Nothing Then
                Return ConstituentData.Address.Preferred_Address.Phones
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property ProfileInfoProcessed() As Boolean
        Get
            Return mbProfileInfoProcessed
        End Get
        Set(ByVal value As Boolean)
            mbProfileInfoProcessed = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Both record fields start as the same reference. oConstitData may be Nothing: getters then
    ''' return "" and phone lookups return Nothing, but SetFieldById throws for any code it writes.
    ''' </summary>
    Public Sub New(ByVal oConstitData As Eltelix.WebServices.Adapter.RE.LO.Data.ConstitData, ByVal encryptionKey As String)
        mConstitData = oConstitData
        mConstitDataSystem = oConstitData
        _encryptionKey = encryptionKey
    End Sub
    ''' <summary>
    ''' Returns Nothing when any link of the chain (record, address, phone array) is missing or the
    ''' array is empty, and also for an EAddressType outside the two members. A match returns the
    ''' array element itself, so a caller that changes it changes the record.
    ''' </summary>
    Public Function GetPhoneDataByType(ByVal sPhoneTypeToSearch As String, ByVal e As EAddressType) As Eltelix.WebServices.Adapter.RE.LO.Data.PhoneData
        Dim oPhoneDataReturned As Eltelix.WebServices.Adapter.RE.LO.Data.PhoneData
        Select Case e
            Case EAddressType.Preferred
                If mConstitData IsNot Nothing AndAlso mConstitData.Address IsNot Nothing AndAlso mConstitData.Address.Preferred_Address IsNot Nothing AndAlso mConstitData.Address.Preferred_Address.Phones IsNot Nothing AndAlso mConstitData.Address.Preferred_Address.Phones.Length > 0 Then
                    For Each oPhoneData As Eltelix.WebServices.Adapter.RE.LO.Data.PhoneData In mConstitData.Address.Preferred_Address.Phones
                        ' UCase on both sides makes the match ignore case, so "home" finds an
                        ' entry typed "Home". The first match is returned at once, and a later
                        ' entry with the same type is never reached.
                        If UCase(oPhoneData.Phone_type) = UCase(sPhoneTypeToSearch) Then
                            oPhoneDataReturned = oPhoneData
                            Return oPhoneDataReturned
                        End If
                    Next
                End If
                Exit Select
            Case EAddressType.PrimaryBusiness
                If mConstitData IsNot Nothing AndAlso mConstitData.Primary_Business_information IsNot Nothing AndAlso mConstitData.Primary_Business_information.Address IsNot Nothing AndAlso mConstitData.Primary_Business_information.Address.Phones IsNot Nothing AndAlso mConstitData.Primary_Business_information.Address.Phones.Length > 0 Then
                    For Each oPhoneData As Eltelix.WebServices.Adapter.RE.LO.Data.PhoneData In mConstitData.Primary_Business_information.Address.Phones
                        If UCase(oPhoneData.Phone_type) = UCase(sPhoneTypeToSearch) Then
                            oPhoneDataReturned = oPhoneData
                            Return oPhoneDataReturned
                        End If
                    Next
                End If
                Exit Select
        End Select
        oPhoneDataReturned = Nothing
        Return oPhoneDataReturned
    End Function

    ''' <summary>
    ''' The dirty flag is set before the search, so it is raised even when no entry matches or the
    ''' chain is missing. Every path returns Nothing; the work is done on the PhoneData objects
    ''' inside the record.
    ''' </summary>
    Public Function SetPhoneDataByType(ByVal sPhoneTypeToSearch As String, ByVal e As EAddressType, ByVal sPhoneNumber As String) As Eltelix.WebServices.Adapter.RE.LO.Data.PhoneData
        mbTransactionDataIsDirty = True

        Select Case e
            Case EAddressType.Preferred
                If mConstitData IsNot Nothing AndAlso mConstitData.Address IsNot Nothing AndAlso mConstitData.Address.Preferred_Address IsNot Nothing AndAlso mConstitData.Address.Preferred_Address.Phones IsNot Nothing AndAlso mConstitData.Address.Preferred_Address.Phones.Length > 0 Then
                    For Each oPhoneData As Eltelix.WebServices.Adapter.RE.LO.Data.PhoneData In mConstitData.Address.Preferred_Address.Phones
                        ' Unlike GetPhoneDataByType, the loop does not stop at the first match.
                        ' Two entries both typed "Home" both receive the new number.
                        If UCase(oPhoneData.Phone_type) = UCase(sPhoneTypeToSearch) Then
                            oPhoneData.Phone_number = sPhoneNumber
                        End If
                    Next
                End If
                Exit Select
            Case EAddressType.PrimaryBusiness
                If mConstitData IsNot Nothing AndAlso mConstitData.Primary_Business_information IsNot Nothing AndAlso mConstitData.Primary_Business_information.Address IsNot Nothing AndAlso mConstitData.Primary_Business_information.Address.Phones IsNot Nothing AndAlso mConstitData.Primary_Business_information.Address.Phones.Length > 0 Then
                    For Each oPhoneData As Eltelix.WebServices.Adapter.RE.LO.Data.PhoneData In mConstitData.Primary_Business_information.Address.Phones
                        If UCase(oPhoneData.Phone_type) = UCase(sPhoneTypeToSearch) Then
                            oPhoneData.Phone_number = sPhoneNumber
                        End If
                    Next
                End If
                Exit Select
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Splits on CR only. For "1 Main St" &amp; vbCrLf &amp; "Apt 2" the pieces are "1 Main St" and
    ''' vbLf &amp; "Apt 2". Trim removes the leading LF, giving Line1 "1 Main St", Line2 "Apt 2" and
    ''' Line3 to Line5 "". Only the first five pieces are written: any further lines are dropped.
    ''' Missing lines are written as "", which clears them. A
    ''' Nothing value throws at Split.
    ''' </summary>
    Public Sub SetAddressLines(ByVal e As EAddressType, ByVal value As String, Optional ByVal bUpdateSystemTransactionData As Boolean = False)
        ' Raised first, so the record counts as changed even if one of the later SetFieldById
        ' calls throws partway through, leaving some lines written and others not.
        mbTransactionDataIsDirty = True
        Dim sLines As String() = value.Split(CChar(vbCr))
        ' Upper bound 4 gives five slots, one for each line written below.
        Dim sText As String() = New String(4) {}

        Dim iLoop As Long
        ' An empty input splits into one empty piece, so all five slots become "" and every
        ' address line of that kind is cleared.
        For iLoop = 0 To sText.Length - 1
            If iLoop >= sLines.Length OrElse sLines(iLoop) Is Nothing Then
                sText(iLoop) = ""
            Else
                sText(iLoop) = sLines(iLoop)
            End If
        Next
        ' Trim also strips leading and trailing spaces the user typed on each line. The Preferred
        ' writes need Address.Preferred_Address, and the business writes need
        ' Primary_Business_information.Address; SetFieldById throws if these are missing. An
        ' EAddressType outside the two members writes nothing, though the flag is already raised.
        Select Case e
            Case EAddressType.Preferred
                SetFieldById(EConstituentFieldsDorrivo.EFldPreferredAddressLine1, sText(0).Trim(), bUpdateSystemTransactionData)
                SetFieldById(EConstituentFieldsDorrivo.EFldPreferredAddressLine2, sText(1).Trim(), bUpdateSystemTransactionData)
                SetFieldById(EConstituentFieldsDorrivo.EFldPreferredAddressLine3, sText(2).Trim(), bUpdateSystemTransactionData)
                SetFieldById(EConstituentFieldsDorrivo.EFldPreferredAddressLine4, sText(3).Trim(), bUpdateSystemTransactionData)
                SetFieldById(EConstituentFieldsDorrivo.EFldPreferredAddressLine5, sText(4).Trim(), bUpdateSystemTransactionData)
                Return
            Case EAddressType.PrimaryBusiness
                SetFieldById(EConstituentFieldsDorrivo.EFldBusinessAddressLine1, sText(0).Trim(), bUpdateSystemTransactionData)
                SetFieldById(EConstituentFieldsDorrivo.EFldBusinessAddressLine2, sText(1).Trim(), bUpdateSystemTransactionData)
                SetFieldById(EConstituentFieldsDorrivo.EFldBusinessAddressLine3, sText(2).Trim(), bUpdateSystemTransactionData)
                SetFieldById(EConstituentFieldsDorrivo.EFldBusinessAddressLine4, sText(3).Trim(), bUpdateSystemTransactionData)
                SetFieldById(EConstituentFieldsDorrivo.EFldBusinessAddressLine5, sText(4).Trim(), bUpdateSystemTransactionData)
                Return
        End Select
    End Sub

    ''' <summary>
    ''' Reads all five lines, skips empty ones and joins the rest with CRLF. For example, Line1 "1
    ''' Main St", Line2 "" and Line3 "Apt 2" give "1 Main St" &amp; vbCrLf &amp; "Apt 2".
    ''' SetAddressLines writes five lines and keeps blank positions, while this reads five and
    ''' drops blanks. A round trip can therefore change the text: "A" &amp; vbCrLf &amp; vbCrLf
    ''' &amp; "B" comes back as "A" &amp; vbCrLf &amp; "B". For an EAddressType outside the two
    ''' cases, both bounds stay 0 and the result is "".
    ''' </summary>
    Public Function GetAddressLines(ByVal e As EAddressType) As String
        Dim iStartFieldID As Integer
        Dim iEndFieldID As Integer

        Select Case e
            Case EAddressType.Preferred
                iStartFieldID = EConstituentFieldsDorrivo.EFldPreferredAddressLine1
                iEndFieldID = EConstituentFieldsDorrivo.EFldPreferredAddressLine5
                Exit Select
            Case EAddressType.PrimaryBusiness
                iStartFieldID = EConstituentFieldsDorrivo.EFldBusinessAddressLine1
                iEndFieldID = EConstituentFieldsDorrivo.EFldBusinessAddressLine5
                Exit Select
        End Select

        Dim sLines As New System.Text.StringBuilder()
        Dim iFieldId As Integer
        ' Each line is read through GetFieldById, so a missing business information or address
        ' object reads as "" and adds nothing. A record with no address at all therefore yields ""
        ' rather than an error.
        For iFieldId = iStartFieldID To iEndFieldID
            ' The 0 is the AttributeID argument. The integer loop variable is cast back to the
            ' enum so the getter's Select Case can match it.
            Dim sText As String = GetFieldById(CType(iFieldId, ConstituentDataProvider.EConstituentFieldsDorrivo), 0)
            If Len(sText) > 0 Then
                ' The separator is added only after something has already been written, so the
                ' result never starts or ends with CRLF, however many lines are blank.
                If sLines.Length > 0 Then
                    sLines.Append(vbCrLf)
                End If

                sLines.Append(sText)
            End If
        Next
        Return sLines.ToString()
    End Function
    ''' <summary>
    ''' Returns the codes grouped under a category, in the fixed order shown; Bio, for instance,
    ''' starts with Title1 before FirstName. Org, Primary Alumni and Education History give a
    ''' zero-length array, while categories with no case, such as EFldCatPhonesAndEmail, give
    ''' Nothing, so callers must handle both. The lists are narrower than the reverse map: Bio omits
    ''' Title2, FullName and the four ID codes, and Spouse omits maiden name, class-of, Title2 and
    ''' Suffix2.
    ''' </summary>
    Public Shared Function GetFieldsForCategory(ByVal iCategoryID As EConstituentFieldCategories) As EConstituentFieldsDorrivo()
        Select Case iCategoryID
            Case EConstituentFieldCategories.EFldCatBio
                Return {EConstituentFieldsDorrivo.EFldBioTitle1, EConstituentFieldsDorrivo.EFldBioFirstName, EConstituentFieldsDorrivo.EFldBioMiddleName, EConstituentFieldsDorrivo.EFldBioLastName, EConstituentFieldsDorrivo.EFldBioSuffix1, EConstituentFieldsDorrivo.EFldBioSuffix2, EConstituentFieldsDorrivo.EFldBioMaidenName, EConstituentFieldsDorrivo.EFldBioNickname, EConstituentFieldsDorrivo.EFldBioGender, EConstituentFieldsDorrivo.EFldBioBirthDate, EConstituentFieldsDorrivo.EFldBioMaritalStatus, EConstituentFieldsDorrivo.EFldBioDeceased, EConstituentFieldsDorrivo.EFldBioEthnicity, EConstituentFieldsDorrivo.EFldBioReligion, EConstituentFieldsDorrivo.EFldBioRequestNoEmail, EConstituentFieldsDorrivo.EFldBioPrimaryAddressee, EConstituentFieldsDorrivo.EFldBioPrimarySalutation}
            Case EConstituentFieldCategories.EFldCatOrg
                ' An upper bound of -1 creates a zero-length array, not Nothing, so a For Each
                ' over it runs zero times.
                Return New EConstituentFieldsDorrivo(-1) {}
            Case EConstituentFieldCategories.EFldCatPreferredAddress
                ' Line1 stands for all five address lines here. The business list below has no
                ' County, while this preferred list does.
                Return {EConstituentFieldsDorrivo.EFldPreferredAddressLine1, EConstituentFieldsDorrivo.EFldPreferredAddressCity, EConstituentFieldsDorrivo.EFldPreferredAddressState, EConstituentFieldsDorrivo.EFldPreferredAddressZip, EConstituentFieldsDorrivo.EFldPreferredAddressCounty, EConstituentFieldsDorrivo.EFldPreferredAddressCountry, EConstituentFieldsDorrivo.EFldPreferredAddressNZCity, EConstituentFieldsDorrivo.EFldPreferredAddressNZSuburb, EConstituentFieldsDorrivo.EFldPreferredAddressSendMailToThisAddress}
            Case EConstituentFieldCategories.EFldCatPrimaryBusiness
                Return {EConstituentFieldsDorrivo.EFldBusinessOrganizationName, EConstituentFieldsDorrivo.EFldBusinessPosition, EConstituentFieldsDorrivo.EFldBusinessProfession}
            Case EConstituentFieldCategories.EFldCatPrimaryBusinessPrimaryAddress
                Return {EConstituentFieldsDorrivo.EFldBusinessAddressLine1, EConstituentFieldsDorrivo.EFldBusinessCity, EConstituentFieldsDorrivo.EFldBusinessCountry, EConstituentFieldsDorrivo.EFldBusinessNZCity, EConstituentFieldsDorrivo.EFldBusinessNZSuburb, EConstituentFieldsDorrivo.EFldBusinessState, EConstituentFieldsDorrivo.EFldBusinessZip}
            Case EConstituentFieldCategories.EFldCatSpouse
                Return {EConstituentFieldsDorrivo.EFldSpouseFirstName, EConstituentFieldsDorrivo.EFldSpouseLastName, EConstituentFieldsDorrivo.EFldSpouseMiddleName, EConstituentFieldsDorrivo.EFldSpouseSuffix1, EConstituentFieldsDorrivo.EFldSpouseTitle1, EConstituentFieldsDorrivo.EFldSpouseGender}
            Case EConstituentFieldCategories.EFldCatPrimaryAlumni
                Return New EConstituentFieldsDorrivo(-1) {}
            Case EConstituentFieldCategories.EFldCatEducationHistory
                Return New EConstituentFieldsDorrivo(-1) {}
            ' Reached for the categories with no list, including the 0 that
            ' GetDorrivoCategoryForDorrivoFieldID returns for an unmapped code.
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Returns the category a code belongs to, or 0 when it has none. Only Line1 of each address is
    ''' listed, so Line2 (79) gives 0. Phone codes, EFldBioSystemId, EFldBioImportID, the attribute
    ''' codes and the editor-grid codes above 2000 also give 0. Business County goes with the
    ''' business address category even though GetFieldsForCategory does not list it there.
    ''' </summary>
    Public Shared Function GetDorrivoCategoryForDorrivoFieldID(ByVal iFieldID As EConstituentFieldsDorrivo) As EConstituentFieldCategories
        Select Case iFieldID
            Case EConstituentFieldsDorrivo.EFldBioFirstName, EConstituentFieldsDorrivo.EFldBioMiddleName, EConstituentFieldsDorrivo.EFldBioLastName, EConstituentFieldsDorrivo.EFldBioTitle1, EConstituentFieldsDorrivo.EFldBioSuffix1, EConstituentFieldsDorrivo.EFldBioNickname, EConstituentFieldsDorrivo.EFldBioMaidenName, EConstituentFieldsDorrivo.EFldBioGender, EConstituentFieldsDorrivo.EFldBioBirthDate, EConstituentFieldsDorrivo.EFldBioMaritalStatus, EConstituentFieldsDorrivo.EFldBioFullName, EConstituentFieldsDorrivo.EFldBioTitle2, EConstituentFieldsDorrivo.EFldBioSuffix2, EConstituentFieldsDorrivo.EFldBioRequestNoEmail, EConstituentFieldsDorrivo.EFLDBioConstituentID, EConstituentFieldsDorrivo.EFLDBioEEIntegrationID, EConstituentFieldsDorrivo.EFLDBioEEIntegrationDetails, EConstituentFieldsDorrivo.EFLDBioEEEA7RecordsID, EConstituentFieldsDorrivo.EFldBioDeceased, EConstituentFieldsDorrivo.EFldBioEthnicity, EConstituentFieldsDorrivo.EFldBioReligion, EConstituentFieldsDorrivo.EFldBioPrimaryAddressee, EConstituentFieldsDorrivo.EFldBioPrimarySalutation
                Return EConstituentFieldCategories.EFldCatBio
            Case EConstituentFieldsDorrivo.EFldOrgOrgName, EConstituentFieldsDorrivo.EFldOrgTarget, EConstituentFieldsDorrivo.EFldOrgIncome, EConstituentFieldsDorrivo.EFldOrgIndustry, EConstituentFieldsDorrivo.EFldOrgNumEmp, EConstituentFieldsDorrivo.EFldOrgNumSub
                Return EConstituentFieldCategories.EFldCatOrg
            Case EConstituentFieldsDorrivo.EFldPreferredAddressCity, EConstituentFieldsDorrivo.EFldPreferredAddressState, EConstituentFieldsDorrivo.EFldPreferredAddressZip, EConstituentFieldsDorrivo.EFldPreferredAddressCounty, EConstituentFieldsDorrivo.EFldPreferredAddressCountry, EConstituentFieldsDorrivo.EFldPreferredAddressLine1, EConstituentFieldsDorrivo.EFldPreferredAddressNZCity, EConstituentFieldsDorrivo.EFldPreferredAddressNZSuburb, EConstituentFieldsDorrivo.EFldPreferredAddressFormattedAddress, EConstituentFieldsDorrivo.EFldPreferredAddressSendMailToThisAddress
                Return EConstituentFieldCategories.EFldCatPreferredAddress
            Case EConstituentFieldsDorrivo.EFldBusinessCity, EConstituentFieldsDorrivo.EFldBusinessState, EConstituentFieldsDorrivo.EFldBusinessZip, EConstituentFieldsDorrivo.EFldBusinessCounty, EConstituentFieldsDorrivo.EFldBusinessCountry, EConstituentFieldsDorrivo.EFldBusinessAddressLine1, EConstituentFieldsDorrivo.EFldBusinessNZCity, EConstituentFieldsDorrivo.EFldBusinessNZSuburb, EConstituentFieldsDorrivo.EFldBusinessFormattedAddress
                Return EConstituentFieldCategories.EFldCatPrimaryBusinessPrimaryAddress
            Case EConstituentFieldsDorrivo.EFldBusinessOrganizationName, EConstituentFieldsDorrivo.EFldBusinessPosition, EConstituentFieldsDorrivo.EFldBusinessProfession, EConstituentFieldsDorrivo.EFldBusinessIndustry
                Return EConstituentFieldCategories.EFldCatPrimaryBusiness
            Case EConstituentFieldsDorrivo.EFldSpouseFirstName, EConstituentFieldsDorrivo.EFldSpouseMiddleName, EConstituentFieldsDorrivo.EFldSpouseLastName, EConstituentFieldsDorrivo.EFldSpouseMaidenName, EConstituentFieldsDorrivo.EFldSpouseTitle1, EConstituentFieldsDorrivo.EFldSpouseSuffix1, EConstituentFieldsDorrivo.EFldSpouseClassof, EConstituentFieldsDorrivo.EFldSpouseTitle2, EConstituentFieldsDorrivo.EFldSpouseSuffix2, EConstituentFieldsDorrivo.EFldSpouseGender
                Return EConstituentFieldCategories.EFldCatSpouse
            Case EConstituentFieldsDorrivo.EFldPrimaryEducationClassOf, EConstituentFieldsDorrivo.EFldPrimaryEducationSchoolName, EConstituentFieldsDorrivo.EFldPrimaryEducationCampus, EConstituentFieldsDorrivo.EFldPrimaryEducationSchoolType, EConstituentFieldsDorrivo.EFldPrimaryEducationKnownName, EConstituentFieldsDorrivo.EFldPrimaryEducationFraternitySorority, EConstituentFieldsDorrivo.EFldPrimaryEducationDegree, EConstituentFieldsDorrivo.EFldPrimaryEducationGPA, EConstituentFieldsDorrivo.EFldPrimaryEducationDateEntered, EConstituentFieldsDorrivo.EFldPrimaryEducationDateGraduated, EConstituentFieldsDorrivo.EFldPrimaryEducationMajor, EConstituentFieldsDorrivo.EFldPrimaryEducationMinor, EConstituentFieldsDorrivo.EFldPrimaryEducationSubjectOfStudy, EConstituentFieldsDorrivo.EFldPrimaryEducationDepartment, EConstituentFieldsDorrivo.EFldPrimaryEducationFaculty, EConstituentFieldsDorrivo.EFldPrimaryEducationClassOfDegree, EConstituentFieldsDorrivo.EFldPrimaryEducationRegistrationNo, EConstituentFieldsDorrivo.EFldPrimaryEducationStatus
                Return EConstituentFieldCategories.EFldCatPrimaryAlumni
            Case EConstituentFieldsDorrivo.EFldEducationHistory, EConstituentFieldsDorrivo.EFldEducationSchoolName, EConstituentFieldsDorrivo.EFldEducationSchoolType, EConstituentFieldsDorrivo.EFldEducationCampus, EConstituentFieldsDorrivo.EFldEducationKnownName, EConstituentFieldsDorrivo.EFldEducationFraternitySorority, EConstituentFieldsDorrivo.EFldEducationDegree, EConstituentFieldsDorrivo.EFldEducationGPA, EConstituentFieldsDorrivo.EFldEducationClassof, EConstituentFieldsDorrivo.EFldEducationDateEntered, EConstituentFieldsDorrivo.EFldEducationDateGraduated, EConstituentFieldsDorrivo.EFldEducationMajor, EConstituentFieldsDorrivo.EFldEducationMinor, EConstituentFieldsDorrivo.EFldEducationSubjectOfStudy, EConstituentFieldsDorrivo.EFldEducationDepartment, EConstituentFieldsDorrivo.EFldEducationFaculty, EConstituentFieldsDorrivo.EFldEducationClassOfDegree, EConstituentFieldsDorrivo.EFldEducationRegistrationNo, EConstituentFieldsDorrivo.EFldEducationStatus
                Return EConstituentFieldCategories.EFldCatEducationHistory
            Case Else
                ' 0 is no member of EConstituentFieldCategories. Passing it on lands in the Case
                ' Else branches: GetFieldsForCategory and MetaObjectForCategory both return
                ' Nothing for it.
                Return CType(0, Integer)
        End Select
    End Function

    ''' <summary>
    ''' Looks up a numeric field number for a code in a fixed table and returns it unchanged;
    ''' address codes are delegated to GetREAddressFieldsFromDorrivoID and returned as that enum's
    ''' integer value. One number can belong to codes of different categories: EFldOrgIncome and
    ''' EFldBusinessIndustry both give 16, and EFldBioTitle2 gives 57 like a non-constituent
    ''' EFldSpouseTitle1. A number therefore identifies a field only together with its category.
    ''' Codes without a case, such as EFldBioFullName, give 0.
    ''' </summary>
    Public Shared Function GetRERecordIDFromDorrivoID(ByVal iFieldID As EConstituentFieldsDorrivo, Optional bSpouseIsConstituent As Boolean = False) As Integer
        Select Case iFieldID
            Case EConstituentFieldsDorrivo.EFldBioTitle1
                Return 56
            Case EConstituentFieldsDorrivo.EFldBioTitle2
                Return 57
            Case EConstituentFieldsDorrivo.EFldBioFirstName
                Return 11
            Case EConstituentFieldsDorrivo.EFldBioMiddleName
                Return 30
            Case EConstituentFieldsDorrivo.EFldBioLastName
                Return 22
            Case EConstituentFieldsDorrivo.EFldBioSuffix1
                Return 53
            Case EConstituentFieldsDorrivo.EFldBioSuffix2
                Return 54
            Case EConstituentFieldsDorrivo.EFldBioMaidenName
                Return 23
            Case EConstituentFieldsDorrivo.EFldBioNickname
                Return 34
            Case EConstituentFieldsDorrivo.EFldBioGender
                Return 112
            Case EConstituentFieldsDorrivo.EFldBioBirthDate
                Return 4
            Case EConstituentFieldsDorrivo.EFldBioMaritalStatus
                Return 24
            Case EConstituentFieldsDorrivo.EFldBioDeceased
                Return 64
            Case EConstituentFieldsDorrivo.EFldBioEthnicity
                Return 10
            Case EConstituentFieldsDorrivo.EFldBioReligion
                Return 46
            Case EConstituentFieldsDorrivo.EFldBioRequestNoEmail
                Return 79
            Case EConstituentFieldsDorrivo.EFldBioPrimaryAddressee
                Return 40
            Case EConstituentFieldsDorrivo.EFldBioPrimarySalutation
                Return 43
            Case EConstituentFieldsDorrivo.EFLDBioConstituentID
                Return 5
            Case EConstituentFieldsDorrivo.EFldOrgIncome
                Return 16
            Case EConstituentFieldsDorrivo.EFldOrgIndustry
                Return 18
            Case EConstituentFieldsDorrivo.EFldOrgNumEmp
                Return 9
            Case EConstituentFieldsDorrivo.EFldOrgNumSub
                Return 52
            Case EConstituentFieldsDorrivo.EFldOrgOrgName
                Return 36
            Case EConstituentFieldsDorrivo.EFldOrgTarget
                Return 55
            ' All ten line codes reach the same function, which gives every one of them the same
            ' value. The address Cases below all make the same call and differ only in which codes
            ' they group.
            Case EConstituentFieldsDorrivo.EFldPreferredAddressLine1, EConstituentFieldsDorrivo.EFldPreferredAddressLine2, EConstituentFieldsDorrivo.EFldPreferredAddressLine3, EConstituentFieldsDorrivo.EFldPreferredAddressLine4, EConstituentFieldsDorrivo.EFldPreferredAddressLine5, EConstituentFieldsDorrivo.EFldBusinessAddressLine1, EConstituentFieldsDorrivo.EFldBusinessAddressLine2, EConstituentFieldsDorrivo.EFldBusinessAddressLine3, EConstituentFieldsDorrivo.EFldBusinessAddressLine4, EConstituentFieldsDorrivo.EFldBusinessAddressLine5
                Return GetREAddressFieldsFromDorrivoID(iFieldID)
            Case EConstituentFieldsDorrivo.EFldPreferredAddressCity, EConstituentFieldsDorrivo.EFldBusinessCity
                Return GetREAddressFieldsFromDorrivoID(iFieldID)
            Case EConstituentFieldsDorrivo.EFldPreferredAddressState, EConstituentFieldsDorrivo.EFldBusinessState
                Return GetREAddressFieldsFromDorrivoID(iFieldID)
            Case EConstituentFieldsDorrivo.EFldPreferredAddressZip, EConstituentFieldsDorrivo.EFldBusinessZip
                Return GetREAddressFieldsFromDorrivoID(iFieldID)
            Case EConstituentFieldsDorrivo.EFldPreferredAddressCounty, EConstituentFieldsDorrivo.EFldBusinessCounty
                Return GetREAddressFieldsFromDorrivoID(iFieldID)
            Case EConstituentFieldsDorrivo.EFldPreferredAddressCountry, EConstituentFieldsDorrivo.EFldBusinessCountry
                Return GetREAddressFieldsFromDorrivoID(iFieldID)
            Case EConstituentFieldsDorrivo.EFldPreferredAddressNZCity, EConstituentFieldsDorrivo.EFldBusinessNZCity
                Return GetREAddressFieldsFromDorrivoID(iFieldID)
            Case EConstituentFieldsDorrivo.EFldPreferredAddressNZSuburb, EConstituentFieldsDorrivo.EFldBusinessNZSuburb
                Return GetREAddressFieldsFromDorrivoID(iFieldID)
            Case EConstituentFieldsDorrivo.EFldPreferredAddressSendMailToThisAddress
                Return GetREAddressFieldsFromDorrivoID(iFieldID)
            Case EConstituentFieldsDorrivo.EFldBusinessOrganizationName
                Return 58
            Case EConstituentFieldsDorrivo.EFldBusinessIndustry
                Return 16
            Case EConstituentFieldsDorrivo.EFldBusinessPosition
                Return 18
            Case EConstituentFieldsDorrivo.EFldBusinessProfession
                Return 19
            Case EConstituentFieldsDorrivo.EFldSpouseClassof
                Return 80
            ' With bSpouseIsConstituent True, each spouse name field gets the number the same
            ' field has for the constituent itself: SpouseFirstName gives 11, like
            ' EFldBioFirstName. With False it gets a separate number, 59 in this case.
            Case EConstituentFieldsDorrivo.EFldSpouseFirstName
                If bSpouseIsConstituent Then
                    Return 11
                End If
                Return 59
            Case EConstituentFieldsDorrivo.EFldSpouseLastName
                If bSpouseIsConstituent Then
                    Return 22
                End If
                Return 61
            Case EConstituentFieldsDorrivo.EFldSpouseMaidenName
                If bSpouseIsConstituent Then
                    Return 23
                End If
                Return 49
            Case EConstituentFieldsDorrivo.EFldSpouseMiddleName
                If bSpouseIsConstituent Then
                    Return 30
                End If
                Return 60
            Case EConstituentFieldsDorrivo.EFldSpouseSuffix1
                If bSpouseIsConstituent Then
                    Return 53
                End If
                Return 62
            Case EConstituentFieldsDorrivo.EFldSpouseSuffix2
                If bSpouseIsConstituent Then
                    Return 54
                End If
                Return 63
            Case EConstituentFieldsDorrivo.EFldSpouseTitle1
                If bSpouseIsConstituent Then
                    Return 56
                End If
                Return 57
            Case EConstituentFieldsDorrivo.EFldSpouseTitle2
                If bSpouseIsConstituent Then
                    Return 57
                End If
                Return 58
            ' With the flag True this gives 112, as EFldBioGender does. With False it gives 43,
            ' the same number EFldBioPrimarySalutation returns.
            Case EConstituentFieldsDorrivo.EFldSpouseGender
                If bSpouseIsConstituent Then
                    Return 112
                End If
                Return 43
        End Select
        ' Reached by codes with no case, such as EFLDBioEEIntegrationID, EFldBioImportID, the
        ' phone codes and all education codes.
        Return CType(0, Integer)
    End Function

    ''' <summary>
    ''' Picks which part of a CRecord supplies the meta field for a category. Bio uses the record
    ''' itself, viewed as IBBDataObject. Primary business uses organisation relations, spouse uses
    ''' individual relations, both address categories use the addresses collection, and both
    ''' education categories use education relations. Any other category, including EFldCatOrg and
    ''' 0, gives Nothing. oMetaRecord is dereferenced with no check, so Nothing throws for every
    ''' handled category.
    ''' </summary>
    <CLSCompliant(False)>
    Public Shared Function MetaObjectForCategory(ByVal oMetaRecord As Eltelix.PIA.RE7.ConstitData.CRecord, ByVal iCategoryId As EConstituentFieldCategories) As Eltelix.PIA.RE7.BBInterfaces.IBBMetaField
        Dim oMetaField As Eltelix.PIA.RE7.BBInterfaces.IBBMetaField = Nothing

        Select Case iCategoryId
            Case EConstituentFieldCategories.EFldCatBio
                ' The Bio meta field belongs to the record itself, reached through the
                ' IBBDataObject interface. CType here is a cast to that interface, which the
                ' record must implement or the call throws.
                oMetaField = CType(oMetaRecord, Eltelix.PIA.RE7.BBInterfaces.IBBDataObject).MetaField
                Exit Select
            Case EConstituentFieldCategories.EFldCatPrimaryBusiness
                oMetaField = oMetaRecord.Relations.Organizations().MetaField
                Exit Select
            Case EConstituentFieldCategories.EFldCatPreferredAddress, EConstituentFieldCategories.EFldCatPrimaryBusinessPrimaryAddress
                oMetaField = oMetaRecord.Addresses.MetaField
                Exit Select
            Case EConstituentFieldCategories.EFldCatSpouse
                oMetaField = oMetaRecord.Relations.Individuals().MetaField
                Exit Select
            Case EConstituentFieldCategories.EFldCatPrimaryAlumni, EConstituentFieldCategories.EFldCatEducationHistory
                oMetaField = oMetaRecord.Relations.Education().MetaField
                Exit Select
        End Select
        Return oMetaField
    End Function

    ''' <summary>
    ''' Turns an address code into an ECONSTIT_ADDRESSFields value with plain comparisons. Matching
    ''' preferred and business codes give the same value; both city codes, for example, give 24. In
    ''' the first test And binds tighter than Or, so it reads as (78 to 82) or (83 to 87):
    ''' EFldPreferredAddressLine3, which is 80, returns 22 like every other line code. Codes
    ''' matching no test give 0 cast to the enum.
    ''' </summary>
    Public Shared Function GetREAddressFieldsFromDorrivoID(ByVal iFieldID As EConstituentFieldsDorrivo) As Eltelix.PIA.RE7.BBInterfaces.ECONSTIT_ADDRESSFields
        If iFieldID >= EConstituentFieldsDorrivo.EFldPreferredAddressLine1 AndAlso iFieldID <= EConstituentFieldsDorrivo.EFldPreferredAddressLine5 OrElse iFieldID >= EConstituentFieldsDorrivo.EFldBusinessAddressLine1 AndAlso iFieldID <= EConstituentFieldsDorrivo.EFldBusinessAddressLine5 Then
            Return CType(22, Eltelix.PIA.RE7.BBInterfaces.ECONSTIT_ADDRESSFields)
        End If
        If iFieldID = EConstituentFieldsDorrivo.EFldPreferredAddressCity OrElse iFieldID = EConstituentFieldsDorrivo.EFldBusinessCity Then
            Return CType(24, Eltelix.PIA.RE7.BBInterfaces.ECONSTIT_ADDRESSFields)
        End If
        If iFieldID = EConstituentFieldsDorrivo.EFldPreferredAddressState OrElse iFieldID = EConstituentFieldsDorrivo.EFldBusinessState Then
            Return CType(29, Eltelix.PIA.RE7.BBInterfaces.ECONSTIT_ADDRESSFields)
        End If
        If iFieldID = EConstituentFieldsDorrivo.EFldPreferredAddressZip OrElse iFieldID = EConstituentFieldsDorrivo.EFldBusinessZip Then
            Return CType(27, Eltelix.PIA.RE7.BBInterfaces.ECONSTIT_ADDRESSFields)
        End If
        If iFieldID = EConstituentFieldsDorrivo.EFldPreferredAddressCounty OrElse iFieldID = EConstituentFieldsDorrivo.EFldBusinessCounty Then
            Return CType(26, Eltelix.PIA.RE7.BBInterfaces.ECONSTIT_ADDRESSFields)
        End If
        If iFieldID = EConstituentFieldsDorrivo.EFldPreferredAddressCountry OrElse iFieldID = EConstituentFieldsDorrivo.EFldBusinessCountry Then
            Return CType(25, Eltelix.PIA.RE7.BBInterfaces.ECONSTIT_ADDRESSFields)
        End If
        If iFieldID = EConstituentFieldsDorrivo.EFldPreferredAddressNZCity OrElse iFieldID = EConstituentFieldsDorrivo.EFldBusinessNZCity Then
            Return CType(33, Eltelix.PIA.RE7.BBInterfaces.ECONSTIT_ADDRESSFields)
        End If
        If iFieldID = EConstituentFieldsDorrivo.EFldPreferredAddressNZSuburb OrElse iFieldID = EConstituentFieldsDorrivo.EFldBusinessNZSuburb Then
            Return CType(34, Eltelix.PIA.RE7.BBInterfaces.ECONSTIT_ADDRESSFields)
        End If
        If iFieldID = EConstituentFieldsDorrivo.EFldPreferredAddressSendMailToThisAddress Then
            Return CType(10, Eltelix.PIA.RE7.BBInterfaces.ECONSTIT_ADDRESSFields)
        End If
        Return CType(0, Eltelix.PIA.RE7.BBInterfaces.ECONSTIT_ADDRESSFields)
    End Function

    ''' <summary>
    ''' Returns the field as trimmed text, for example " Smith " becomes "Smith". The result is ""
    ''' when the record, any object on the path or the value itself is missing, because
    ''' GetConstitFieldByID swallows errors and never returns Nothing. The phone type is consulted
    ''' only for EFldPhoneOrEmail, where it selects the preferred-address phone entry.
    ''' </summary>
    Public Function GetFieldById(ByVal fieldid As EConstituentFieldsDorrivo, Optional ByVal AttributeID As Integer = 0, Optional ByVal AlternateData As Object = Nothing, Optional ByVal sPhoneType As String = "") As String

        Return Trim(CType(GetConstitFieldByID(mConstitData, fieldid, AttributeID, sPhoneType), String))
    End Function

    ''' <summary>
    ''' Reads the Selected flag of the same FieldData the text getter uses. When nothing is found,
    ''' that object is the FieldData converted from an empty string, so the answer then comes from
    ''' that conversion rather than from the record.
    ''' </summary>
    Public Function GetFieldSelectedById(ByVal fieldid As EConstituentFieldsDorrivo, ByVal AttributeID As Integer, Optional ByVal AlternateData As Object = Nothing, Optional ByVal phoneType As String = "") As Boolean

        Return GetConstitFieldByID(mConstitData, fieldid, AttributeID, phoneType).Selected

    End Function

    ''' <summary>
    ''' Writes text into the nested record and, unlike the getter, checks nothing along the way.
    ''' Biographical, Addressee_Salutation, Address.Preferred_Address, Primary_Business_information
    ''' and its Address, and Spouse.Biographical must exist for the codes that use them, or the call
    ''' throws and the flag is left as it was. Codes with no case, such as EFldBioFullName,
    ''' EFldBioImportID or the education codes, write nothing but still set the dirty flag.
    ''' </summary>
    Public Sub SetFieldById(ByVal fieldid As EConstituentFieldsDorrivo, ByVal sValue As String, Optional ByVal sPhoneType As String = "", Optional ByVal AlternateData As Object = Nothing)
        Dim bMarkDirty As Boolean = True
        With mConstitData
            Select Case fieldid
                ' Bio
                Case EConstituentFieldsDorrivo.EFldBioFirstName
                    .Biographical.First_Name = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioMiddleName
                    .Biographical.Middle_Name = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioLastName
                    .Biographical.Last_Name = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioTitle1
                    .Biographical.Title_1 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioTitle2
                    .Biographical.Title_2 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioSuffix1
                    .Biographical.Suffix_1 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioSuffix2
                    .Biographical.Suffix_2 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioNickname
                    .Biographical.Nickname = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioMaidenName
                    .Biographical.Maiden_name = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioGender
                    .Biographical.Gender = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioBirthDate
                    .Biographical.Birth_date = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioMaritalStatus
                    .Biographical.Marital_status = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioDeceased
                    .Biographical.Deceased = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioEthnicity
                    .Biographical.Ethnicity = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioReligion
                    .Biographical.Religion = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioRequestNoEmail
                    .Biographical.Requests_no_email = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioPrimaryAddressee
                    .Addressee_Salutation.PrimaryAddressee = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBioPrimarySalutation
                    .Addressee_Salutation.PrimarySalutation = sValue
                    Exit Select
                ' Identifier writes clear bMarkDirty, so they leave TransactionIsDirty as it was.
                ' If the flag was already True it stays True.
                Case EConstituentFieldsDorrivo.EFldBioSystemId
                    .Biographical.System_ID = sValue
                    bMarkDirty = False
                    Exit Select
                Case EConstituentFieldsDorrivo.EFLDBioConstituentID
                    .Biographical.ID = sValue
                    bMarkDirty = False
                    Exit Select
                    ' Org Info
                Case EConstituentFieldsDorrivo.EFldOrgIncome
                    .Biographical.Income = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldOrgIndustry
                    .Biographical.Industry = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldOrgNumEmp
                    .Biographical.No_employees = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldOrgNumSub
                    .Biographical.No_subsidiaries = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldOrgOrgName
                    .Biographical.Org_Name = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldOrgTarget
                    .Biographical.Target = sValue
                    Exit Select
                    ' Preferred Address
                Case EConstituentFieldsDorrivo.EFldPreferredAddressLine1
                    .Address.Preferred_Address.Addrline1 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldPreferredAddressLine2
                    .Address.Preferred_Address.Addrline2 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldPreferredAddressLine3
                    .Address.Preferred_Address.Addrline3 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldPreferredAddressLine4
                    .Address.Preferred_Address.Addrline4 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldPreferredAddressLine5
                    .Address.Preferred_Address.Addrline5 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldPreferredAddressCity
                    .Address.Preferred_Address.City = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldPreferredAddressState
                    .Address.Preferred_Address.State = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldPreferredAddressZip
                    .Address.Preferred_Address.ZIP = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldPreferredAddressCounty
                    .Address.Preferred_Address.County = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldPreferredAddressCountry
                    ' Country is written as its long description, the same property
                    ' GetConstitFieldByID reads, so the round trip works in description text.
                    .Address.Preferred_Address.CountryLongDescription = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldPreferredAddressNZCity
                    .Address.Preferred_Address.NZ_City = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldPreferredAddressNZSuburb
                    .Address.Preferred_Address.NZ_Suburb = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldPreferredAddressSendMailToThisAddress
                    .Address.Preferred_Address.Send_mail_to_this_address = sValue
                    Exit Select
                    'Primary Business Organization

                Case EConstituentFieldsDorrivo.EFldBusinessOrganizationRelationID
                    ' Same identifier rule as the constituent IDs: the relation's System_ID is
                    ' stored without raising the dirty flag.
                    .Primary_Business_information.System_ID = sValue
                    bMarkDirty = False
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessOrganizationName
                    .Primary_Business_information.Org_Name = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessAddressLine1
                    .Primary_Business_information.Address.Addrline1 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessAddressLine2
                    .Primary_Business_information.Address.Addrline2 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessAddressLine3
                    .Primary_Business_information.Address.Addrline3 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessAddressLine4
                    .Primary_Business_information.Address.Addrline4 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessAddressLine5
                    .Primary_Business_information.Address.Addrline5 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessIndustry
                    .Primary_Business_information.Industry = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessPosition
                    .Primary_Business_information.Position = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessProfession
                    .Primary_Business_information.Profession = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessCity
                    .Primary_Business_information.Address.City = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessState
                    .Primary_Business_information.Address.State = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessZip
                    .Primary_Business_information.Address.ZIP = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessCountry
                    .Primary_Business_information.Address.CountryLongDescription = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessCounty
                    .Primary_Business_information.Address.County = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessNZCity
                    .Primary_Business_information.Address.NZ_City = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldBusinessNZSuburb
                    .Primary_Business_information.Address.NZ_Suburb = sValue
                    Exit Select
                ' Delegates to SetPhoneDataByType for the preferred address. That call updates
                ' every entry of sPhoneType and raises the dirty flag itself, even when nothing
                ' matched, so the bMarkDirty step below only repeats it.
                Case EConstituentFieldsDorrivo.EFldPhoneOrEmail
                    ' Get user selected phone data item
                    SetPhoneDataByType(sPhoneType, EAddressType.Preferred, sValue)
                    Exit Select
                    'Spouse-  Update spouse
                Case EConstituentFieldsDorrivo.EFldSpouseFirstName
                    .Spouse.Biographical.First_Name = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldSpouseMaidenName
                    .Spouse.Biographical.Maiden_name = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldSpouseMiddleName
                    .Spouse.Biographical.Middle_Name = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldSpouseLastName
                    .Spouse.Biographical.Last_Name = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldSpouseSuffix1
                    .Spouse.Biographical.Suffix_1 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldSpouseTitle1
                    .Spouse.Biographical.Title_1 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldSpouseSuffix2
                    .Spouse.Biographical.Suffix_2 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldSpouseTitle2
                    .Spouse.Biographical.Title_2 = sValue
                    Exit Select
                Case EConstituentFieldsDorrivo.EFldSpouseGender
                    .Spouse.Biographical.Gender = sValue
                    Exit Select
            End Select
        End With
        ' Reached only after a successful write. A write that throws skips this step.
        If bMarkDirty Then
            mbTransactionDataIsDirty = True
        End If
    End Sub


    ''' <summary>
    ''' Resolves a code to the FieldData held in the given record. Only some branches check deeper
    ''' objects for Nothing (Addressee_Salutation, business information, spouse). The others rely on
    ''' the surrounding Try, whose empty Catch turns any exception, such as a missing Biographical
    ''' or Preferred_Address, into a not-found result. Every not-found case, and every code without
    ''' a case, ends as the FieldData converted from String.Empty.
    ''' </summary>
    Private Function GetConstitFieldByID(ByVal constit As Eltelix.WebServices.Adapter.RE.LO.Data.ConstitData, ByVal fieldID As EConstituentFieldsDorrivo, ByVal AttributeID As Integer, Optional ByVal sPhoneType As String = "") As Eltelix.WebServices.Adapter.RE.LO.Data.FieldData
        Dim fld As Eltelix.WebServices.Adapter.RE.LO.Data.FieldData = Nothing
        If constit IsNot Nothing Then
            With constit
                Try
                    Select Case fieldID
                        'Bio
                        Case EConstituentFieldsDorrivo.EFldBioFirstName
                            fld = .Biographical.First_Name
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioMiddleName
                            fld = .Biographical.Middle_Name
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioLastName
                            fld = .Biographical.Last_Name
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioTitle1
                            fld = .Biographical.Title_1
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioTitle2
                            fld = .Biographical.Title_2
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioSuffix1
                            fld = .Biographical.Suffix_1
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioSuffix2
                            fld = .Biographical.Suffix_2
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioNickname
                            fld = .Biographical.Nickname
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioMaidenName
                            fld = .Biographical.Maiden_name
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioGender
                            fld = .Biographical.Gender
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioBirthDate
                            ' Formatting is applied on read only. SetFieldById stores the text it
                            ' is given, so a value read as a short date and written back is stored
                            ' in that short-date form instead of the original ISO text.
                            fld = FormatBirthDate(.Biographical.Birth_date)
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioMaritalStatus
                            fld = .Biographical.Marital_status
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioDeceased
                            fld = .Biographical.Deceased
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioEthnicity
                            fld = .Biographical.Ethnicity
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioReligion
                            fld = .Biographical.Religion
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioPrimaryAddressee
                            If .Addressee_Salutation IsNot Nothing Then
                                fld = .Addressee_Salutation.PrimaryAddressee
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioPrimarySalutation
                            If .Addressee_Salutation IsNot Nothing Then
                                fld = .Addressee_Salutation.PrimarySalutation

                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioFullName
                            ' Returns at once, skipping the Nothing check at the end.
                            ' BuildFullName always yields a String, which becomes the FieldData,
                            ' and the three name fields are turned into strings on the way in.
                            Return BuildFullName(.Biographical.First_Name, .Biographical.Middle_Name, .Biographical.Last_Name)
                        Case EConstituentFieldsDorrivo.EFLDBioConstituentID
                            fld = .Biographical.ID
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFLDBioEEIntegrationID
                            fld = .Biographical.EEIntegrationID
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFLDBioEEEA7RecordsID
                            fld = .EA7RecordsID
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioSystemId
                            fld = .Biographical.System_ID
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioRequestNoEmail
                            fld = .Biographical.Requests_no_email
                            Exit Select
                            'Org Info
                        Case EConstituentFieldsDorrivo.EFldOrgOrgName

                            fld = .Biographical.Org_Name
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldOrgIncome
                            fld = .Biographical.Income
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldOrgIndustry
                            fld = .Biographical.Industry
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldOrgNumEmp
                            fld = .Biographical.No_employees
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldOrgNumSub
                            fld = .Biographical.No_subsidiaries
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldOrgTarget
                            fld = .Biographical.Target
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBioImportID
                            fld = .Biographical.Import_ID
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldPreferredAddressLine1
                            fld = .Address.Preferred_Address.Addrline1
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldPreferredAddressLine2
                            fld = .Address.Preferred_Address.Addrline2
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldPreferredAddressLine3
                            fld = .Address.Preferred_Address.Addrline3
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldPreferredAddressLine4
                            fld = .Address.Preferred_Address.Addrline4
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldPreferredAddressLine5
                            fld = .Address.Preferred_Address.Addrline5
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldPreferredAddressCity
                            fld = .Address.Preferred_Address.City
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldPreferredAddressState
                            fld = .Address.Preferred_Address.State
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldPreferredAddressZip
                            fld = .Address.Preferred_Address.ZIP
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldPreferredAddressCounty
                            fld = .Address.Preferred_Address.County
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldPreferredAddressCountry
                            fld = .Address.Preferred_Address.CountryLongDescription
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldPreferredAddressNZCity
                            fld = .Address.Preferred_Address.NZ_City
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldPreferredAddressNZSuburb
                            fld = .Address.Preferred_Address.NZ_Suburb
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldPreferredAddressSendMailToThisAddress
                            fld = .Address.Preferred_Address.Send_mail_to_this_address
                            Exit Select
                            'Primary Business Organization

                        Case EConstituentFieldsDorrivo.EFldBusinessOrganizationRelationID
                            If .Primary_Business_information IsNot Nothing Then
                                fld = .Primary_Business_information.System_ID
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessOrganizationName
                            If .Primary_Business_information IsNot Nothing Then
                                fld = .Primary_Business_information.Org_Name
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessAddressLine1
                            If .Primary_Business_information IsNot Nothing AndAlso .Primary_Business_information.Address IsNot Nothing Then
                                fld = .Primary_Business_information.Address.Addrline1
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessAddressLine2
                            If .Primary_Business_information IsNot Nothing AndAlso .Primary_Business_information.Address IsNot Nothing Then
                                fld = .Primary_Business_information.Address.Addrline2
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessAddressLine3
                            If .Primary_Business_information IsNot Nothing AndAlso .Primary_Business_information.Address IsNot Nothing Then
                                fld = .Primary_Business_information.Address.Addrline3
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessAddressLine4
                            If .Primary_Business_information IsNot Nothing AndAlso .Primary_Business_information.Address IsNot Nothing Then
                                fld = .Primary_Business_information.Address.Addrline4
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessAddressLine5
                            If .Primary_Business_information IsNot Nothing AndAlso .Primary_Business_information.Address IsNot Nothing Then
                                fld = .Primary_Business_information.Address.Addrline5
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessIndustry
                            If .Primary_Business_information IsNot Nothing Then
                                fld = .Primary_Business_information.Industry
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessPosition
                            If .Primary_Business_information IsNot Nothing Then
                                fld = .Primary_Business_information.Position
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessProfession
                            If .Primary_Business_information IsNot Nothing Then
                                fld = .Primary_Business_information.Profession
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessCity
                            If .Primary_Business_information IsNot Nothing AndAlso .Primary_Business_information.Address IsNot Nothing Then
                                fld = .Primary_Business_information.Address.City
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessState
                            If .Primary_Business_information IsNot Nothing AndAlso .Primary_Business_information.Address IsNot Nothing Then
                                fld = .Primary_Business_information.Address.State
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessZip
                            If .Primary_Business_information IsNot Nothing AndAlso .Primary_Business_information.Address IsNot Nothing Then
                                fld = .Primary_Business_information.Address.ZIP
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessCounty
                            If .Primary_Business_information IsNot Nothing AndAlso .Primary_Business_information.Address IsNot Nothing Then
                                fld = .Primary_Business_information.Address.County
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessCountry
                            If .Primary_Business_information IsNot Nothing AndAlso .Primary_Business_information.Address IsNot Nothing Then
                                fld = .Primary_Business_information.Address.CountryLongDescription
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessNZCity
                            If .Primary_Business_information IsNot Nothing AndAlso .Primary_Business_information.Address IsNot Nothing Then
                                fld = .Primary_Business_information.Address.NZ_City
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldBusinessNZSuburb
                            If .Primary_Business_information IsNot Nothing AndAlso .Primary_Business_information.Address IsNot Nothing Then
                                fld = .Primary_Business_information.Address.NZ_Suburb
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldPhoneOrEmail

                            ' Get user selected phone data item
                            Dim oPhoneData As Eltelix.WebServices.Adapter.RE.LO.Data.PhoneData = GetPhoneDataByType(sPhoneType, EAddressType.Preferred)
                            If oPhoneData IsNot Nothing Then
                                fld = oPhoneData.Phone_number
                            End If
                            Exit Select
                            'Spouse- load spouse
                        Case EConstituentFieldsDorrivo.EFldSpouseFirstName
                            ' With no spouse this and the following spouse branches leave fld as
                            ' Nothing, so every spouse field reads as "".
                            If .Spouse IsNot Nothing AndAlso .Spouse.Biographical IsNot Nothing Then
                                fld = .Spouse.Biographical.First_Name
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldSpouseMaidenName
                            If .Spouse IsNot Nothing AndAlso .Spouse.Biographical IsNot Nothing Then
                                fld = .Spouse.Biographical.Maiden_name
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldSpouseMiddleName
                            If .Spouse IsNot Nothing AndAlso .Spouse.Biographical IsNot Nothing Then
                                fld = .Spouse.Biographical.Middle_Name
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldSpouseLastName
                            If .Spouse IsNot Nothing AndAlso .Spouse.Biographical IsNot Nothing Then
                                fld = .Spouse.Biographical.Last_Name
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldSpouseSuffix1
                            If .Spouse IsNot Nothing AndAlso .Spouse.Biographical IsNot Nothing Then
                                fld = .Spouse.Biographical.Suffix_1
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldSpouseTitle1
                            If .Spouse IsNot Nothing AndAlso .Spouse.Biographical IsNot Nothing Then
                                fld = .Spouse.Biographical.Title_1
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldSpouseSuffix2
                            If .Spouse IsNot Nothing AndAlso .Spouse.Biographical IsNot Nothing Then
                                fld = .Spouse.Biographical.Suffix_2
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldSpouseTitle2
                            If .Spouse IsNot Nothing AndAlso .Spouse.Biographical IsNot Nothing Then
                                fld = .Spouse.Biographical.Title_2
                            End If
                            Exit Select
                        Case EConstituentFieldsDorrivo.EFldSpouseGender
                            If .Spouse IsNot Nothing AndAlso .Spouse.Biographical IsNot Nothing Then
                                fld = .Spouse.Biographical.Gender
                            End If
                            Exit Select
                    End Select
                Catch exc As Exception
                End Try
            End With
        End If
        ' Every path that found nothing ends here. The conversion from String.Empty means callers
        ' always get an object and can call .Selected or CType to String on it.
        If fld Is Nothing Then
            Return CType(String.Empty, Eltelix.WebServices.Adapter.RE.LO.Data.FieldData)
        End If
        Return fld
    End Function

    ''' <summary>
    ''' Joins first and last names, reducing the middle name to a capital initial and a period: "
    ''' John ", "quincy", "Smith" gives "John Q. Smith". The initial is kept only if it sorts
    ''' between "A" and "Z" in the current culture's comparison, so a middle name starting with a
    ''' digit, as in "2nd", is dropped and gives "John Smith". The outer Trim closes the gap left by
    ''' an empty part: first "" and last "Smith" give "Smith".
    ''' </summary>
    Private Shared Function BuildFullName(ByVal FirstName As String, ByVal MiddleName As String, ByVal LastName As String) As String
        FirstName = Trim(FirstName)
        MiddleName = Trim(MiddleName)
        LastName = Trim(LastName)
        If Len(MiddleName) > 0 Then
            MiddleName = MiddleName.Substring(0, 1).ToUpper()
            If MiddleName.CompareTo("A") >= 0 AndAlso MiddleName.CompareTo("Z") <= 0 Then
                Return Trim(FirstName + " " + MiddleName + ". " + LastName)
            End If
        End If
            Return Trim(FirstName + " " + LastName)

    End Function

    ''' <summary>
    ''' Returns the preferred address object itself, the one the phone and address-line methods
    ''' change, or Nothing when the record or its Address is missing.
    ''' </summary>
    Public Function GetPrimaryAddressRecord() As Eltelix.WebServices.Adapter.RE.LO.Data.AddressData
        If mConstitData IsNot Nothing AndAlso mConstitData.Address IsNot Nothing Then
            Return mConstitData.Address.Preferred_Address
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the record's attribute array as held, or Nothing when no record is loaded.
    ''' </summary>
    Public Function GetConstituentAttributes() As Eltelix.WebServices.Adapter.RE.LO.Data.AttributeData()
        If mConstitData IsNot Nothing Then
            Return mConstitData.Attributes
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a short multi-line summary: a name line, then the preferred address as formatted by
    ''' ConstituentHelper when that text is non-empty, then "Gender: " and the value when gender has
    ''' one. AppendLine ends each piece with a line break. A Key_Indicator of "o" in either case
    ''' makes the name line the organisation name; otherwise it is the first and last name with a
    ''' space, giving " Doe" when there is no first name. The first test reads
    ''' ConstituentData.Biographical without a check, so both must be set.
    ''' </summary>
    Public Function BuildBioInformation(ByVal mPlugin As Plugin) As String
        Dim bioText As New System.Text.StringBuilder()

        'Add the name
        'always require name for orgs
        If ConstituentData.Biographical.Key_Indicator IsNot Nothing AndAlso ConstituentData.Biographical.Key_Indicator.Value.ToLower() = "o" Then
            bioText.AppendLine(mConstitData.Biographical.Org_Name)
        Else
            bioText.AppendLine(GetFieldById(EConstituentFieldsDorrivo.EFldBioFirstName, 0) & " " & GetFieldById(EConstituentFieldsDorrivo.EFldBioLastName, 0))
        End If

        'Address
        Dim fldval As String = Nothing

        ' A new ConstituentHelper is created for each call from the given plugin. With no Address
        ' the text stays empty and no address line is added.
        If ConstituentData IsNot Nothing AndAlso ConstituentData.Address IsNot Nothing Then

            fldval = (New ConstituentHelper(mPlugin)).FormattedAddress(ConstituentData.Address.Preferred_Address)

        Else
            fldval = String.Empty
        End If

        If Len(fldval) > 0 Then
            bioText.AppendLine(fldval)
        End If

        'add gender
        If ConstituentData IsNot Nothing AndAlso ConstituentData.Biographical IsNot Nothing AndAlso ConstituentData.Biographical.Gender IsNot Nothing AndAlso Not ConstituentData.Biographical.Gender.Value.Equals(String.Empty) Then
            bioText.AppendLine("Gender: " & CStr(ConstituentData.Biographical.Gender))
        End If

        Return bioText.ToString()
    End Function

    ''' <summary>
    ''' Builds the same name and address lines as BuildBioInformation; only the last line differs.
    ''' For an organisation it reads "Organization" instead of a gender, and it is written only when
    ''' the gender test passes. Here the test compares the Gender object itself with String.Empty,
    ''' whereas BuildBioInformation compares its Value.
    ''' </summary>
    Public Function BuildDonorInformation(ByVal mPlugin As Plugin) As String
        Dim bioText As New System.Text.StringBuilder()

        'Add the name
        'always require name for orgs
        If ConstituentData.Biographical.Key_Indicator IsNot Nothing AndAlso ConstituentData.Biographical.Key_Indicator.Value.ToLower() = "o" Then
            bioText.AppendLine(mConstitData.Biographical.Org_Name)
        Else
            bioText.AppendLine(GetFieldById(EConstituentFieldsDorrivo.EFldBioFirstName, 0) & " " & GetFieldById(EConstituentFieldsDorrivo.EFldBioLastName, 0))
        End If

        'Address
        Dim fldval As String = Nothing

        If ConstituentData IsNot Nothing AndAlso ConstituentData.Address IsNot Nothing Then

            fldval = (New ConstituentHelper(mPlugin)).FormattedAddress(ConstituentData.Address.Preferred_Address)

        Else
            fldval = String.Empty
        End If

        If Len(fldval) > 0 Then
            bioText.AppendLine(fldval)
        End If

        'add gender
        If ConstituentData IsNot Nothing AndAlso ConstituentData.Biographical IsNot Nothing AndAlso ConstituentData.Biographical.Gender IsNot Nothing AndAlso Not CObj(ConstituentData.Biographical.Gender).Equals(String.Empty) Then

            ' The Key_Indicator field is turned into text and lowered, so "O" and "o" both choose
            ' the organisation line.
            If LCase(CStr(ConstituentData.Biographical.Key_Indicator)) = "o" Then
                bioText.AppendLine("Organization")
            Else
                bioText.AppendLine("Gender: " + CStr(ConstituentData.Biographical.Gender))
            End If
        End If

        Return bioText.ToString()
    End Function

    ''' <summary>
    ''' Both ByRef outputs are cleared first, so they come back as "" rather than keeping the
    ''' caller's values when the record, its Address or the preferred address is missing. The values
    ''' come from the OriginalEmailAddress and OriginalEmailStatus properties, not from the phone
    ''' array that EFldPhoneOrEmail edits.
    ''' </summary>
    Public Sub GetOriginalLuminateEmailAddressAndStatus(ByRef emailAddress As String, ByRef emailStatus As String)

        emailAddress = String.Empty
        emailStatus = String.Empty

        If mConstitData IsNot Nothing AndAlso _
            mConstitData.Address IsNot Nothing AndAlso mConstitData.Address.Preferred_Address IsNot Nothing Then

            emailAddress = mConstitData.Address.Preferred_Address.OriginalEmailAddress
            emailStatus = mConstitData.Address.Preferred_Address.OriginalEmailStatus

        End If
    End Sub

    ''' <summary>The online birth date (ISO text, with or without a time) as a short date; other text as it is.</summary>
    Private Shared Function FormatBirthDate(ByVal birthDate As String) As String
        Dim d As Date
        ' Parsing uses the invariant culture, so ISO text such as "1980-05-17" or
        ' "1980-05-17T00:00:00" parses whatever the machine's settings are. ToShortDateString then
        ' formats in the current culture, giving "5/17/1980" under en-US and "17/05/1980" under
        ' en-GB, and any time part is dropped. Text that does not parse comes back unchanged.
        If Date.TryParse(birthDate, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d.ToShortDateString()
        Return birthDate
    End Function

End Class
