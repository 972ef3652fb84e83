' Stand-in for the online service adapter's transaction data classes (Eltelix.WebServices.Adapter.RE.LO.Data):
' what the online service leaves in LuminateTransaction.Data, in the XML form of XmlSerializer.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

Namespace Eltelix.WebServices.Adapter.RE.LO.Data

    ''' <summary>The XML form of the transaction objects (XmlSerializer, namespace urn:eltelix.RE7.XDATA).</summary>
    Public NotInheritable Class XData
        Public Const XmlNamespace As String = "urn:eltelix.RE7.XDATA"

        Public Shared Function ObjectToXML(value As Object, encoding As Encoding) As String
            If value Is Nothing Then Return ""
            Dim ser As New XmlSerializer(value.GetType(), XmlNamespace)
            Using ms As New MemoryStream()
                Using w As New StreamWriter(ms, encoding)
                    ser.Serialize(w, value)
                End Using
                Return encoding.GetString(ms.ToArray()).TrimStart(ChrW(&HFEFF))
            End Using
        End Function

        Public Shared Function ObjectFromXML(t As Type, xml As String) As Object
            If String.IsNullOrEmpty(xml) Then Return Nothing
            Using r As New StringReader(xml)
                Return New XmlSerializer(t, XmlNamespace).Deserialize(r)
            End Using
        End Function
    End Class

    ''' <summary>One field of online data: its value and whether it is selected for update.</summary>
    Public Class FieldData
        <XmlText> Public Value As String
        <XmlAttribute> Public Selected As Boolean

        Public Shared Function ParseFieldData(field As FieldData) As String
            If field Is Nothing Then Return ""
            Return field.Value
        End Function

        Public Shared Widening Operator CType(value As String) As FieldData
            Return New FieldData With {.Value = value}
        End Operator

        Public Shared Widening Operator CType(field As FieldData) As String
            Return If(field Is Nothing, Nothing, field.Value)
        End Operator

        Public Shared Operator &(text As String, field As FieldData) As String
            Return text & CType(field, String)
        End Operator

        Public Shared Operator &(field As FieldData, text As String) As String
            Return CType(field, String) & text
        End Operator

        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Class

    ''' <summary>What every transaction the online service leaves has.</summary>
    Public Class Transaction
        Public Origin As OriginInformation
    End Class

    Public Class OriginInformation
        Public TransactionDate As DateTime
    End Class

    Public Class PhoneTypeInformation
        Public Email As String
        Public Personal As String
        Public Business As String
    End Class

    Public Class AddressInformation
        Public StreetAddress As String
        Public City As String
        Public State As String
        Public ZIP As String
        Public County As String
        Public Country As String
        Public NZCity As String
        Public NZSuburb As String
    End Class

    Public Class PhoneData
        Public Phone_type As FieldData
        Public Phone_number As FieldData
    End Class

    Public Class AddressData
        Public Address As FieldData
        Public Addrline1 As FieldData
        Public Addrline2 As FieldData
        Public Addrline3 As FieldData
        Public Addrline4 As FieldData
        Public Addrline5 As FieldData
        Public City As FieldData
        Public State As FieldData
        Public ZIP As FieldData
        Public County As FieldData
        Public CountryLongDescription As FieldData
        Public NZ_City As FieldData
        Public NZ_Suburb As FieldData
        Public Send_mail_to_this_address As FieldData
        Public OriginalEmailAddress As String
        Public OriginalEmailStatus As String
        Public Phones As PhoneData()
    End Class

    Public Class MainAddressData
        Public Preferred_Address As New AddressData
    End Class

    Public Class BioData
        Public ID As FieldData
        Public System_ID As FieldData
        Public Import_ID As FieldData
        Public EEIntegrationID As FieldData
        Public Constituent_Code As FieldData
        Public Key_Indicator As FieldData
        Public First_Name As FieldData
        Public Middle_Name As FieldData
        Public Last_Name As FieldData
        Public Title_1 As FieldData
        Public Title_2 As FieldData
        Public Suffix_1 As FieldData
        Public Suffix_2 As FieldData
        Public Nickname As FieldData
        Public Maiden_name As FieldData
        Public Gender As FieldData
        Public Birth_date As FieldData
        Public Marital_status As FieldData
        Public Deceased As FieldData
        Public Ethnicity As FieldData
        Public Religion As FieldData
        Public Requests_no_email As FieldData
        Public Income As FieldData
        Public Industry As FieldData
        Public No_employees As FieldData
        Public No_subsidiaries As FieldData
        Public Org_Name As FieldData
        Public Target As FieldData
    End Class

    Public Class SpouseData
        Public Biographical As New BioData
    End Class

    Public Class PrimaryBusinessData
        Public System_ID As FieldData
        Public Is_Primary As FieldData
        Public Org_Name As FieldData
        Public Industry As FieldData
        Public Position As FieldData
        Public Profession As FieldData
        Public Address As New AddressData
    End Class

    Public Class AddresseeSalutationData
        Public PrimaryAddressee As FieldData
        Public PrimarySalutation As FieldData
    End Class

    Public Class AttributeData
        Public AttributeTypeID As Integer
        Public AttributeDataType As String
        Public Value As String
        Public Comments As String
    End Class

    Public Class AutoMatchData
        Public MatchID As Integer
        Public DuplicatesFound As Boolean
    End Class

    ''' <summary>A constituent's online data; its sections are always there (empty when the service sent none).</summary>
    Public Class ConstitData
        Public EA7RecordsID As FieldData
        Public Biographical As New BioData
        Public Address As New MainAddressData
        Public Addressee_Salutation As New AddresseeSalutationData
        Public Primary_Business_information As New PrimaryBusinessData
        Public Spouse As New SpouseData
        Public Attributes As AttributeData()
        Public AutoMatchData As AutoMatchData

        Public Function ToXML(encoding As Encoding) As String
            Return XData.ObjectToXML(Me, If(encoding, Encoding.Unicode))
        End Function
    End Class

    Public Class ConstituentTransaction
        Inherits Transaction
        Public RERecordID As Integer
        Public Linked As Boolean
        Public AutoMatched As Boolean
        Public OnlineUsername As String
        Public OnlineEncryptedPassword As String
        Public DeleteSpouse As Boolean
        Public DifferentSpouse As Boolean
        Public DeletePrimaryBusiness As Boolean
        Public IgnorePrimaryConstituentObjects As Boolean
        Public Data As ConstitData
        Public OriginalData As ConstitData
    End Class

    Public Class AttributeInformation
        Public AttributeTypeID As Integer
        Public Data As String
    End Class

    ''' <summary>A gift's donor; its address and phone types are always there (empty when the service sent none).</summary>
    Public Class DonorInformation
        Public BackOfficeID As Integer
        Public ConstituentCodeID As Integer
        Public Title As String
        Public FirstName As String
        Public LastName As String
        Public EmailAddress As String
        Public Phone As String
        Public Fax As String
        Public CompanyName As String
        Public CompanyRelationID As Integer
        Public Address As New AddressInformation
        Public PhoneTypes As New PhoneTypeInformation
    End Class

    Public Class SolicitorInformation
        Public RecordsID As Integer
    End Class

    Public Class GiftInformation
        Public Enum EPaymentMethod
            None
            Cash
            Check
            CreditCard
            DirectDebit
            PayPal
            Pledge = 7
        End Enum

        Public Enum eCurrencyType
            Locale
        End Enum

        Public Class DesignationInformation
            Public BackOfficeID As Integer
            Public Amount As Decimal
            Public WriteInName As String
            Public WriteInNameProcessed As Boolean
        End Class

        Public Class DirectDebitInformation
            Public Enum EAccountType
                Checking = 1
                Savings = 2
                Other = 3
            End Enum
            Public ConstituentBankID As Integer
            Public FinancialInstitution As String
            Public RoutingNumber As String
            Public AccountNumber As String
            Public AccountHolderName As String
            Public AccountType As EAccountType
        End Class

        Public Class SurveyDataInformation
            Public Name As String
            Public SurveyQuestion As String
            Public SurveyAnswer As String
        End Class

        Public Class TributeInformation
            Public Class AcknowledgeeInformation
                Public AcknowledgeeID As Integer
                Public LinkedRelationshipID As Integer
                Public SelfAcknowledge As Boolean
                Public FullName As String
                Public FirstName As String
                Public LastName As String
                Public EmailAddress As String
                Public Phone As String
                Public PhoneTypes As PhoneTypeInformation
                Public Address As AddressInformation
            End Class
            Public TributeID As Integer
            Public TributeRecordID As Integer
            Public TributeType As String
            Public Name As String
            Public Description As String
            Public PendingCreateNewTribute As Boolean
            Public Acknowledgee As AcknowledgeeInformation
        End Class

        Public Class RecurrenceInformation
            Public Frequency As String
            Public ProcessNow As Boolean
        End Class

        Public Class CheckInformation
            Public Number As String
            Public [Date] As DateTime
        End Class

        Public Amount As Decimal
        Public GiftDate As DateTime
        Public Anonymous As Boolean
        Public GiftAid As Boolean
        Public AppealID As Integer
        Public CampaignID As Integer
        Public FundID As Integer
        Public PackageID As Integer
        Public CurrencyType As eCurrencyType
        Public PaymentMethod As EPaymentMethod
        Public PaymentNumber As String
        Public CreditType As String
        Public CreditCardNumber As String
        Public CardHolderName As String
        Public ExpirationMonth As Integer
        Public ExpirationYear As Integer
        Public Check As CheckInformation
        Public DirectDebit As DirectDebitInformation
        Public IsPaymentTowardsExistingPledge As Boolean
        Public ExistingPledgeBackOfficeID As String
        Public IsPaymentTowardsExistingRecurringGift As Boolean
        Public ExistingRecurringGiftBackOfficeID As String
        Public LuminateGiftID As String
        Public LuminateRecurringGiftID As String
        Public LuminateDonationFormName As String
        Public LuminateTicketDescription As String
        Public RelatedAttendees As String
        Public Recurrence As RecurrenceInformation
        Public Tribute As TributeInformation
        Public Designations As DesignationInformation()
        Public Attributes As AttributeInformation()
        Public Surveys As SurveyDataInformation()
    End Class

    Public Class GiftTransaction
        Inherits Transaction
        Public LuminateID As String
        Public RERecordID As Integer
        Public EEREEventID As Integer
        Public IsOnlineTransation As Integer
        Public Donor As DonorInformation
        Public Solicitor As SolicitorInformation
        Public Gift As GiftInformation
    End Class

    Public Class UpsellInformation
        Public DisplayValue As String
    End Class

    Public Class LOEventRegistrationTransaction
        Inherits Transaction
        Public LuminateID As String
        Public LOEventName As String
        Public REEventID As Integer
        Public RegistrationFee As GiftTransaction
        Public ExtraGift As GiftTransaction
    End Class

    Public Class TeamRaiserRegistrationTransaction
        Inherits LOEventRegistrationTransaction
        Public Const RegistrationIDCategory As String = "Luminate Online Registration ID"
        Public Const CaptainCategory As String = "Luminate Online Team Captain"
        Public Const CompanyNameCategory As String = "Luminate Online Company Name"
        Public Const TeamNameCategory As String = "Luminate Online Team Name"
        Public Const ParticipantPageCategory As String = "Luminate Online Participant Page"
        Public Const ParticipationTypeCategory As String = "Luminate Online Participation Type"
        Public Const DiscountAmountCategory As String = "Luminate Online Discount Amount"
        Public Const DiscountCodeCategory As String = "Luminate Online Discount Code"
        Public Const UpsellCategory As String = "Luminate Online Upsell"
        Public RegistrationID As String
        Public IsTeamCaptain As Boolean
        Public CompanyName As String
        Public TeamName As String
        Public ParticipantPageURL As String
        Public ParticipationType As String
        Public DiscountAmount As Decimal
        Public DiscountCode As String
        Public Upsells As UpsellInformation()
    End Class

    Public Class LOCalendarEventRegistrationTransaction
        Inherits LOEventRegistrationTransaction
        Public InteractionID As String
        Public PriceUnitID As String
        Public GuestCount As Integer
        Public Surveys As GiftInformation.SurveyDataInformation()
    End Class

    ''' <summary>A pending gift (or registration fee) as the batch code takes it.</summary>
    Public Class UnprocessedDonationOrReg
        Public ID As Integer
        Public Data As GiftTransaction
        Public onlyFee As Boolean
        Public onlyReg As Boolean
    End Class

    Public Class UnprocessedEventReg
        Inherits UnprocessedDonationOrReg
        Public RegData As TeamRaiserRegistrationTransaction
        Public CalRegData As LOCalendarEventRegistrationTransaction
    End Class

End Namespace
