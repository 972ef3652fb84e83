''' <summary>
''' Gives readable names to fixed integer codes, and each trailing comment gives a lowercase field
''' name beside the code. Values are explicit and unordered, so members can be moved or regrouped
''' freely, but changing a number changes the code passed by every use of that member. Friend scope
''' keeps the enum inside this assembly. Some codes exceed the Short range, so the default Integer
''' base type must stay.
''' </summary>
Friend Enum ConstituentQueryFields
#Region "General"
    ''' <summary>
    ''' The general block mixes identifiers, flags and dates, and its codes are not sequential, so a
    ''' new member needs its own known code rather than the next number.
    ''' </summary>
    RecordID = 349      ' id	
    ImportID = 350      ' import_id	
    IsFavorite = 130950 ' favorite
    KeyIndicator = 354  ' key_ind	
    DateLastChanged = 335 ' date_changed

    ConstituentID = 425 ' lookup_id

    ''' <summary>
    ''' Whole name as one value, separate from the first, middle, last and maiden name parts that
    ''' follow.
    ''' </summary>
    Name = 597 ' full name

    FirstName = 424     ' first_name
    MiddleName = 423    ' middle_name
    LastName = 422      ' last_name
    MaidenName = 358    ' maiden_name
    Nickname = 370      ' nickname	
    ''' <summary>
    ''' Salutation and Addressee each have three members, and their trailing field names point to
    ''' the text, a code table and an editable indicator.
    ''' </summary>
    Salutation = 689    'salutation
    SalutationID = 376  'ciredis_salutation_codes	
    SalutationEditable = 692 'salutation_editable
    Addressee = 690     'addressee = 690 	
    AddresseeID = 375   'ciredis_add__des_codes	
    AddresseeEditable = 691 'addressee_editable

    Birthdate = 752     ' birthdate	
    Religion = 759      ' ciredis_religion_codes
    Age = 880           'age
    Gender = 881        ' gender	
    ''' <summary>
    ''' Titles and suffixes come in numbered pairs with adjacent codes, 884 through 887.
    ''' </summary>
    Title1 = 884        ' title_1
    Title2 = 885        ' title_2	
    Suffix1 = 886       ' suffix_1
    Suffix2 = 887       ' suffix_2
    MaritalStatus = 755 ' ciredis_marital_codes	
    Deceased = 1527      ' ynu_status	
    DeceasedDate = 734  ' deceased_date	
    Ethnicity = 758     ' ciredis_ethnicity_codes	
#End Region

#Region "Status Information"
    Inactive = 409      ' inactive_ind	
    ''' <summary>
    ''' RequestsNoEmail has a six-digit code far from its neighbour's, so code ranges do not follow
    ''' the region grouping.
    ''' </summary>
    RequestsNoEmail = 101488 ' request_ue_noemail

#End Region

#Region "Alias Information"
    AliasName = 2277    ' alias
    AliasType = 2278    ' alias_type
#End Region

#Region "Constituent specific"
    SortKey = 13599 ' sortkey
    Position = 90697 'constit_position
#End Region

#Region "Business "
    Business = 90696 'constit_business
    Profession = 94314 ' sort_profession
#End Region

#Region "Constituent"
    ''' <summary>
    ''' The trailing comment marks this as a calculated field, kept apart from the three single-line
    ''' members after it.
    ''' </summary>
    PreferredAddress_AddressLines = 482 ' Calculated field
    PreferredAddress_AddressLine1 = 859
    PreferredAddress_AddressLine2 = 860
    PreferredAddress_AddressLine3 = 861
    PreferredAddress_City = 486 ' city	
    PreferredAddress_State = 791 ' ciredis_state_codes	
    PreferredAddress_Zip = 484 ' zip	
    PreferredAddress_NZCity = 96638 ' nz_ta_city	
    PreferredAddress_NZSuburb = 13535 ' nz_suburb	
    PreferredAddress_Country = 13529 ' country	
    PreferredAddress_County = 13530 ' county	
    ''' <summary>
    ''' Shares 698 with PreferredAddressType in the Preferred Address region. Both names give the
    ''' same value, so turning 698 back into a name with ToString can return either.
    ''' </summary>
    PreferredAddress_Type = 698 ' ciredis_adr_type_codes	
    PreferredAddress_ImportID = 94543 ' adr_import_id	
    PreferredAddress_SendMailToThisAddress = 13562 ' adr_no_mail
    ''' <summary>
    ''' State appears twice: 791 with a code-table field name and 487 with a plain state field name.
    ''' </summary>
    PreferredAddress_State_Description = 487 ' state
#End Region

    'Business address Info
    BusinessAddress_AddressLines = 90712 'address_lines	
    ''' <summary>
    ''' A shorter version of the preferred address set: it has no county, import ID, mail flag or
    ''' state description, and it adds Phone.
    ''' </summary>
    BusinessAddress_AddressLine1 = 90706 ' address_line_1	
    BusinessAddress_AddressLine2 = 90707 ' address_line_2	
    BusinessAddress_AddressLine3 = 90708 ' address_line_3	
    BusinessAddress_City = 90714 ' city	
    BusinessAddress_State = 90725 ' ciredis_state_codes	
    BusinessAddress_Zip = 90730 ' zip	
    BusinessAddress_NZCity = 98882 ' nz_ta_city	
    BusinessAddress_NZSuburb = 90726 ' nz_suburb	
    BusinessAddress_Country = 90716 ' country	
    BusinessAddress_Type = 90711 ' ciredis_adr_type_codes	
    BusinessAddress_Phone = 90735 ' phone 

    'Processing Address 
    AddressProcessing_AddressLines = 105199
    ''' <summary>
    ''' The processing address set has only the combined address lines, with no single-line members,
    ''' and no trailing field names.
    ''' </summary>
    AddressProcessing_City = 105202
    AddressProcessing_State = 105223
    AddressProcessing_Zip = 105224
    AddressProcessing_NZCity = 105215
    AddressProcessing_NZSuburb = 105216
    AddressProcessing_Country = 105204
    AddressProcessing_Type = 105200

#Region "Education"
    EducationType = 4380 '  ' school_type
    SchoolName = 4379
#End Region

#Region "Preferred Address"
    ''' <summary>
    ''' Alias of PreferredAddress_Type, since both are 698.
    ''' </summary>
    PreferredAddressType = 698 '  ' ciredis_adr_type_codes
#End Region

#Region "Primary Education (Degree) Information"
    PrimarySchoolName = 90604 'school_name_link,
    PrimaryClassOf = 101141 'school_display_year
#End Region

#Region "Spouse"
    SpouseId = 89939 ' spouse_lookup_id
    SpouseImportId = 89905
    SpouseName = 89902
    SpouseFirstName = 89900
    SpouseMiddleName = 89919
    SpouseMaidenName = 89912
    SpouseLastName = 89911
    SpouseTitle1 = 89941
    SpouseTitle2 = 89942
    SpouseSuffix1 = 89936
    SpouseSuffix2 = 89937
    SpouseGender = 89903
    SpouseAddressee = 90047
    SpouseNickname = 89923
    ''' <summary>
    ''' 89891 is also SpouseBirthdate further down, so either name yields the same code.
    ''' </summary>
    SpouseBirthday = 89891
    SpouseAge = 89888

    SpouseBusiness = 90368
    SpousePosition = 90369
    SpouseSchoolName = 90160
    SpouseSchoolType = 90161
    SpouseSchoolClassOf = 101143
    SpouseIsPrimaryAlum = 90158
    SpouseIsAConstituent = 131001

    SpouseDeceased = 89897 ' spouse_deceased
    SpouseIsInactive = 89906 ' spouse_inactive

    SpouseAliasName = 89943 'spouse_last_name_alias
    SpouseAliasType = 89944 'spouse_last_alias_type

    SpouseIsPrimaryBusiness = 90370 'spouse_prim_bus_ind

    'Spouse Business Address
    SpouseBusinessAddress = 90368
    ''' <summary>
    ''' The spouse business and preferred address groups each list three lines, city, state and zip,
    ''' and the preferred group is followed by a separate phone member.
    ''' </summary>
    SpouseBusinessAddressLine1 = 90379 'spouse_bus_addr_line_1
    SpouseBusinessAddressLine2 = 90380 'spouse_bus_addr_line_2
    SpouseBusinessAddressLine3 = 90381 'spouse_bus_addr_line_3

    SpouseBusinessAddressCity = 90387 'spouse_bus_addr_city
    SpouseBusinessAddressState = 90398 'spouse_bus_addr_state
    SpouseBusinessAddressZip = 90403 'spouse_bus_addr_zip

    'Spouse Preferred Address
    SpousePreferredAddressLine1 = 89957 'spouse_addr_line_1
    SpousePreferredAddressLine2 = 89958 'spouse_addr_line_2
    SpousePreferredAddressLine3 = 89959 'spouse_addr_line_3
    SpousePreferredAddressCity = 89965 'spouse_city
    SpousePreferredAddressState = 89976 'spouse_state
    SpousePreferredAddressZip = 89981 'spouse_zip

    SpousePreferredPhone = 123358 'spouse_phone

    'Spouse Others
    SpouseBirthdate = 89891 ' spouse_birthdate
#End Region

#Region "Individual Relationship (Link Fields)"
    ''' <summary>
    ''' Enum member names must be unique, so the relationship versions of Name, Age, Business and
    ''' the like carry the IndividualRelationship_ prefix.
    ''' </summary>
    IndividualRelationship_Id = 14490 ' indiv_rel_lookup_id
    IndividualRelationship_Name = 4068 ' indiv_rel_name
    IndividualRelationship_Type = 4101 ' ciredis_rel_type_codes
    IndividualRelationship_Addressee = 4102 ' indiv_rel_addressee
    IndividualRelationship_Nickname = 4075 ' indiv_rel_nickname
    IndividualRelationship_Birthday = 4079 ' indiv_rel_birthday
    IndividualRelationship_Age = 4078 ' indiv_rel_age
    IndividualRelationship_Business = 14480 ' indiv_rel_bus_name
    IndividualRelationship_Position = 14482 ' indiv_rel_bus_position
    IndividualRelationship_IsPrimaryBusiness = 14471 ' indiv_rel_prim_bus_ind
    IndividualRelationship_SchoolName = 14454 ' indiv_rel_school_name_link
    IndividualRelationship_SchoolType = 14457 ' indiv_rel_school_type
    IndividualRelationship_SchoolClassOf = 101145 ' indiv_rel_class_of
    IndividualRelationship_IsPrimaryAlum = 14452 ' indiv_rel_primary_alum_ind
    IndividualRelationship_IsConstituent = 104933 ' indiv_is_constituent
#End Region

#Region "Solicitor Information"
    SolicitorID = 96235 ' solicitor_id
    SolicitorName = 4317 ' solicitor_name
    SolicitorType = 4340 ' solicitor_type
#End Region

#Region "Education Information"
    TotalEducationCount = 98941 ' total_degree_count
#End Region

#Region "Constituency and Constituency Coding"
    ConstituencyDescription = 71939
    TotalConstituencies = 96239 ' total_constituencies
    ''' <summary>
    ''' From and to dates bound a constituency, and the code and description members sit in the same
    ''' region.
    ''' </summary>
    ConstituencyFromDate = 2214 ' from
    ConstituencyToDate = 2215 ' to
    ConstituenceCode = 2217
#End Region

#Region "Constituent Attributes"
    AttributeCategory = 14339 ' category
    AttributeComments = 14340 ' comment
    AttributeDate = 14341 ' attr_date
#End Region

#Region "Constituent phone"
    PhoneType = 1291 ' type
    PhoneNumberEmailAddress = 1289 ' number
    PhoneDontContact = 123763 ' dont_contact
    PhoneEmailLinkValue = 13571 ' eml_lnk_value
    PhoneEmailLinkType = 13572 ' eml_lnk_type
#End Region

#Region "Gift - (LO - special)"
    ''' <summary>
    ''' The gift members sit in a region marked special for LO, and GiftID's trailing name is a
    ''' lookup ID rather than a plain ID.
    ''' </summary>
    GiftAcknowledgeDate = 8453 ' acknowledge_date
    GiftAcknowledge = 8452 ' ack_ind
    GiftAmount = 8469 ' gift_amt_num
    GiftDate = 8471 ' gift_date
    GiftReference = 8475 ' reference
    GiftType = 8476 '  ciredis_date_type_codes	
    GiftID = 8472   'gift_lookup_id
#End Region

#Region "Constituent Notes"
    ''' <summary>
    ''' Constituent notes and action notes use the same seven member suffixes with different codes,
    ''' so the two sets line up member for member.
    ''' </summary>
    ConstituentNoteType = 732
    ConstituentNoteTitle = 727
    ConstituentNoteContent = 731
    ConstituentNoteImportID = 742
    ConstituentNoteDescription = 728
    ConstituentNoteDate = 733
    ConstituentNoteAuthor = 729
#End Region

#Region "Action Notes"
    ''' <summary>
    ''' ActionID has no counterpart among the constituent notes. The action note codes run
    ''' consecutively from 118342 to 118347, with type at 118340.
    ''' </summary>
    ActionID = 3207
    ActionNoteType = 118340
    ActionNoteTitle = 118342
    ActionNoteContent = 118343
    ActionNoteImportID = 118344
    ActionNoteDescription = 118345
    ActionNoteDate = 118346
    ActionNoteAuthor = 118347
#End Region

#Region "Fund Information"
    ''' <summary>
    ''' Fund members pair a relationship and a description with a total count.
    ''' </summary>
    FundRelationship = 117720 'funds.relationship
    FundDescription = 117717 'fund.description
    TotalFundCount = 117722 ' fund.count
#End Region

#Region "Organization Information"
    OrganizationID = 14640 'org_lookup_org_id
    OrganizationName = 4123 'org_name
    OrganizationRelationshipType = 4152 'org_rel_type
#End Region

#Region "Giving Information"
    GivingAmount = 71937       ' amount
#End Region

#Region "General Information"
    ''' <summary>
    ''' These three members sit under their own general region, separate from the one at the top.
    ''' </summary>
    UserCanViewConstituent = 2397
    SpecificAttributeDescription = 656
    SpecificPhoneTypeNumber = 13519
#End Region

#Region "Constituent Addresses"
    AddressImportId = 95153
    AddressLine1 = 13581 ' address_line_1
    AddressLine2 = 13582 ' address_line_2
    AddressLine3 = 13583 ' address_line_3
    ''' <summary>
    ''' Calculated combined lines, like PreferredAddress_AddressLines but with a different code.
    ''' </summary>
    AddressLines = 13587 ' address_lines  -  Calculated field
    AddressCity = 13589 ' city
    AddressState = 13595 ' ciredis_state_codes
    AddressZip = 13597 ' zip
    AddressCountry = 13591 ' country
    AddressType = 13586 ' ciredis_adr_type_codes
    AddressDateFrom = 13579 ' from_date
    AddressDateTo = 13580 ' to_date -- see od.DateTo properties
    ''' <summary>
    ''' Seasonal from, seasonal to and the seasonal indicator form one group, while DateFrom and
    ''' DateTo hold the ordinary range.
    ''' </summary>
    AddressSeasonalFrom = 13574 ' Seasonal date from
    AddressSeasonalTo = 13598 'Seasonal Date to
    AddressSeasonal = 13576 ' season_ind
    AddressDateAdded = 95151 ' Date added
    AddressDateChanged = 95152 ' Date changed
    ''' <summary>
    ''' A member added after this one without an explicit value would get 101147, the previous value
    ''' plus one, so give new members explicit codes.
    ''' </summary>
    AddressPreferred = 101146
#End Region

End Enum
