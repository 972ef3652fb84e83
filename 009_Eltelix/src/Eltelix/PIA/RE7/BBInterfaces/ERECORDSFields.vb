' Names the host's record field numbers, with base fields numbered 1 through 112 in one unbroken
' run. After them come aliases that reuse those numbers under other names, a phone field that
' shares the value 2, and three fields from 113 on. Many names share one value, so the enum
' numbers fields rather than naming each one uniquely. When a number is turned back into a name,
' by a cast or ToString, the result is whichever of the sharing names .NET picks, and .NET does
' not say which one that will be.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Namespace Eltelix.PIA.RE7.BBInterfaces
	''' <summary>
	''' Matched to the host's enum by name, so it may not change.
	''' </summary>
	<Guid("F57388FA-8E0D-11D3-BE68-00C04F20D357")> _
	Public Enum ERECORDSFields
		''' <summary>
		''' Numbering starts at 1, so a variable left at its default of 0 matches no member, and
		''' Enum.IsDefined returns False for it.
		''' </summary>
		RECORDS_fld_ADDED_BY = 1
		RECORDS_fld_ANNOTATION_AUTODISPLAY = 2
		RECORDS_fld_BIRTHPLACE = 3
		RECORDS_fld_BIRTH_DATE = 4
		RECORDS_fld_CONSTITUENT_ID = 5
		RECORDS_fld_DATE_ADDED = 6
		RECORDS_fld_DATE_LAST_CHANGED = 7
		RECORDS_fld_DECEASED_DATE = 8
		RECORDS_fld_EMPLOYEES = 9
		RECORDS_fld_ETHNICITY = 10
		RECORDS_fld_FIRST_NAME = 11
		RECORDS_fld_FISCAL_YEAR_STARTS = 12
		RECORDS_fld_IS_HONORMEMORIAL = 13
		''' <summary>
		''' The record ID is field 14. Six aliases below resolve to this same value, so comparing a
		''' field number against any of them matches 14.
		''' </summary>
		RECORDS_fld_ID = 14
		RECORDS_fld_IMPORT_ID = 15
		RECORDS_fld_INCOME = 16
		RECORDS_fld_INCOME_LEVEL = 17
		RECORDS_fld_INDUSTRY = 18
		RECORDS_fld_KEY_INDICATOR = 19
		RECORDS_fld_KEY_POSITION = 20
		RECORDS_fld_LAST_CHANGED_BY = 21
		RECORDS_fld_LAST_NAME = 22
		''' <summary>
		''' Field 36, the organization name, is also the value of ORG_NAME and ERECFIELD_FNAME
		''' below.
		''' </summary>
		RECORDS_fld_MAIDEN_NAME = 23
		RECORDS_fld_MARITAL_STATUS = 24
		RECORDS_fld_MATCHING_FACTOR = 25
		RECORDS_fld_MATCHING_GIFT_FLAG = 26
		RECORDS_fld_MAX_MATCH_ANNUAL = 27
		RECORDS_fld_MAX_MATCH_PER_GIFT = 28
		RECORDS_fld_MAX_MATCH_TOTAL = 29
		RECORDS_fld_MIDDLE_NAME = 30
		RECORDS_fld_MIN_MATCH_ANNUAL = 31
		RECORDS_fld_MIN_MATCH_PER_GIFT = 32
		RECORDS_fld_MIN_MATCH_TOTAL = 33
		RECORDS_fld_NICKNAME = 34
		RECORDS_fld_ORG_ID = 35
		RECORDS_fld_ORG_NAME = 36
		RECORDS_fld_PARENT_CORP = 37
		RECORDS_fld_PARENT_CORP_ID = 38
		RECORDS_fld_PRIMARY_ADDRESSEE_ID = 39
		RECORDS_fld_PRIMARY_ADDRESSEE = 40
		RECORDS_fld_PRIMARY_ADDRESSEE_EDIT = 41
		RECORDS_fld_PRIMARY_SALUTATION_ID = 42
		RECORDS_fld_PRIMARY_SALUTATION = 43
		RECORDS_fld_PRIMARY_SALUTATION_EDIT = 44
		RECORDS_fld_RECEIPT_TYPE = 45
		RECORDS_fld_RELIGION = 46
		RECORDS_fld_MATCHFINDER_ID = 47
		RECORDS_fld_GENDER = 48
		RECORDS_fld_SOCIAL_SECURITY_NO = 49
		RECORDS_fld_SOLICITOR_FLAG = 50
		RECORDS_fld_SPOUSE_ID = 51
		RECORDS_fld_SUBSIDIARIES = 52
		RECORDS_fld_SUFFIX_1 = 53
		RECORDS_fld_SUFFIX_2 = 54
		RECORDS_fld_TARGET = 55
		RECORDS_fld_TITLE_1 = 56
		RECORDS_fld_TITLE_2 = 57
		RECORDS_fld_IS_CONSTITUENT = 58
		RECORDS_fld_FULL_NAME = 59
		RECORDS_fld_INACTIVE = 60
		RECORDS_fld_ANONYMOUS = 61
		RECORDS_fld_NO_VALID_ADDRESSES = 62
		RECORDS_fld_SYNCHRONIZE_FULLNAME = 63
		RECORDS_fld_DECEASED = 64
		RECORDS_fld_ANNOTATION_TEXT = 65
		RECORDS_fld_MATCH_NOTES = 66
		RECORDS_fld_ACADEMY_ID = 67
		RECORDS_fld_SOLICITOR_INACTIVE = 68
		RECORDS_fld_PREFERRED_ADDRESS = 69
		RECORDS_fld_AGE = 70
		RECORDS_fld_YEARBORN = 71
		RECORDS_fld_MONTHBORN = 72
		RECORDS_fld_CONSTITUENT_PAYS_TAX = 73
		RECORDS_fld_DECLARATION_MADE = 74
		RECORDS_fld_CONFIRMATION_SENT = 75
		RECORDS_fld_CONFIRMATION_RETURNED = 76
		RECORDS_fld_TAX_NOTES = 77
		RECORDS_fld_SORT_NAME = 78
		RECORDS_fld_NO_EMAIL = 79
		RECORDS_fld_CONSTITUENT_CODE = 80
		RECORDS_fld_DECLARATION_ENDS_ON = 81
		RECORDS_fld_DECLARATION_STARTS_ON = 82
		RECORDS_fld_TAX_PAYER_STATUS = 83
		RECORDS_fld_DECLARATION_INDICATOR = 84
		RECORDS_fld_ACADEMY_DATE_LAST_CHANGED = 85
		RECORDS_fld_ACADEMY_LAST_CHANGED_BY = 86
		RECORDS_fld_INTEGRATION_ID = 87
		RECORDS_fld_INTEGRATION_DATE_LAST_CHANGED = 88
		RECORDS_fld_AP7VENDORSID = 89
		RECORDS_fld_INTEGRATIONHASH = 90
		RECORDS_fld_DECLARATION_SOURCE = 91
		RECORDS_fld_GIVING_SCORE_STATUS = 92
		RECORDS_fld_GIVING_SCORE_OVERRIDE = 93
		RECORDS_fld_USE_BB_GIVING_SCORE = 94
		RECORDS_fld_GIVING_SCORE_OVERRIDE_DATE = 95
		RECORDS_fld_DISPLAY_NAME_QUERY = 96
		RECORDS_fld_PREFERRED_ADDRESS_BLOCK = 97
		RECORDS_fld_PREFERRED_ADDRESS_CITY = 98
		RECORDS_fld_PREFERRED_ADDRESS_STATE = 99
		RECORDS_fld_PREFERRED_ADDRESS_POST_CODE = 100
		RECORDS_fld_PREFERRED_ADDRESS_COUNTRY = 101
		RECORDS_fld_PREFERRED_ADDRESS_COUNTY = 102
		RECORDS_fld_PREFERRED_ADDRESS_NZCITY = 103
		RECORDS_fld_PREFERRED_ADDRESS_SUBURB = 104
		RECORDS_fld_LAST_GIFT = 105
		RECORDS_fld_LARGEST_GIFT = 106
		RECORDS_fld_FIRST_GIFT = 107
		RECORDS_fld_CONSTITUENT_CODE_2 = 108
		RECORDS_fld_CONSTITUENT_CODE_3 = 109
		RECORDS_fld_PRIMARY_SALUTATION_QUERY = 110
		RECORDS_fld_PRIMARY_ADDRESSEE_QUERY = 111
		''' <summary>
		''' 112 is the last base number and the derived fields start at 113, so a base field
		''' appended here as 113 would share its value with CONSTITUENT_TYPE_CODE.
		''' </summary>
		RECORDS_fld_GENDER2 = 112
		''' <summary>
		''' Other names the plug-in uses for the fields above, and the fields the record works out
		''' from others (113 and up).
		''' </summary>
		ID = RECORDS_fld_ID
		''' <summary>
		''' Each alias takes its value from a base member rather than a literal, so it follows that
		''' member if its number changes. For example, RECORDS_ID, ERFldID and the rest here all
		''' equal 14.
		''' </summary>
		RECORDS_ID = RECORDS_fld_ID
		ERFldID = RECORDS_fld_ID
		eRecordsRecordID = RECORDS_fld_ID
		ERECFIELD_FRECORDID = RECORDS_fld_ID
		IUniqueID = RECORDS_fld_ID
		FIRST_NAME = RECORDS_fld_FIRST_NAME
		BIO_FNAME = RECORDS_fld_FIRST_NAME
		EFldRECORDSFirstName = RECORDS_fld_FIRST_NAME
		eRECORDSFields_FirstName = RECORDS_fld_FIRST_NAME
		''' <summary>
		''' The last-name aliases all equal 22; none of them points at the full name (59) or the
		''' sort name (78).
		''' </summary>
		KEY_NAME = RECORDS_fld_LAST_NAME
		BIO_LNAME = RECORDS_fld_LAST_NAME
		eRECORDSFields_Lastname = RECORDS_fld_LAST_NAME
		MIDDLE_NAME = RECORDS_fld_MIDDLE_NAME
		''' <summary>
		''' This alias covers only the first title (56); the second title, 57, has no alias.
		''' </summary>
		NAME_TITLE = RECORDS_fld_TITLE_1
		ORG_NAME = RECORDS_fld_ORG_NAME
		FULL_NAME = RECORDS_fld_FULL_NAME
		eRecordsFullName = RECORDS_fld_FULL_NAME
		RECORD_NAME = RECORDS_fld_FULL_NAME
		RECORDSRecordName = RECORDS_fld_FULL_NAME
		ERECFIELD_FNAME = RECORDS_fld_ORG_NAME
		ERFldSortName = RECORDS_fld_SORT_NAME
		ERFldCreatedDate = RECORDS_fld_DATE_ADDED
		ERFldType = RECORDS_fld_KEY_INDICATOR
		ERFldState = RECORDS_fld_PREFERRED_ADDRESS_STATE
		RECORDSSpouseCNH = RECORDS_fld_SPOUSE_ID
		EFldRECORDSSpouseRecID = RECORDS_fld_SPOUSE_ID
		''' <summary>
		''' The addressee and salutation aliases come in matching triples of ID, formula and edit
		''' value, numbered 39 to 41 and 42 to 44.
		''' </summary>
		Addressee_SysID = RECORDS_fld_PRIMARY_ADDRESSEE_ID
		Addressee_Formula = RECORDS_fld_PRIMARY_ADDRESSEE
		Addressee_CustomFormat = RECORDS_fld_PRIMARY_ADDRESSEE_EDIT
		Salutation_SysID = RECORDS_fld_PRIMARY_SALUTATION_ID
		Salutation_Formula = RECORDS_fld_PRIMARY_SALUTATION
		Salutation_CustomFormat = RECORDS_fld_PRIMARY_SALUTATION_EDIT
		constit_records_ra_soliciter_6 = RECORDS_fld_SOLICITOR_FLAG
		''' <summary>
		''' The phone type field of a phone (the plug-in reads it with this enum from a phone).
		''' </summary>
		EFldConstitAddressPhoneType = 2
		''' <summary>
		''' These need explicit values: a member without one takes the previous value plus one.
		''' After the phone type's 2, the next would be 3, which collides with
		''' RECORDS_fld_BIRTHPLACE.
		''' </summary>
		CONSTITUENT_TYPE_CODE = 113
		ERECFIELD_FBUSINESSTYPE = 114
		ERECFIELD_FDUPEINDICATOR = 115
	End Enum

End Namespace
