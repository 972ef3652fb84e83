Imports RalsaTec.API.Transactions
Imports RalsaTec.Interfaces.Services

Imports RalsaTec.Interfaces
Imports System.Web.UI

Namespace API.Transactions

    ''' <summary>
    ''' Fields are grouped into regions by purpose and payment method; set those that match
    ''' PaymentMethod.
    ''' </summary>
    Public Class PaymentArgs

#Region "Test and Development Settings"
        ''' <summary>
        ''' DemoMode and SkipCardNumberValidation default to False, like SkipCreateGiftTransaction.
        ''' Leave all three False outside test and development.
        ''' </summary>
        Public DemoMode As Boolean
        Public SkipCardNumberValidation As Boolean
        Public SkipCreateGiftTransaction As Boolean = False
#End Region

#Region "GiftTransactionSettings"
        Public PartName As String
        Public PartId As Integer
        Public IsCorporate As Boolean
        Public IsGiftAid As Boolean
        Public IsTribute As Boolean
        Public AppealID As Integer = 0
        Public ConstituentCodeID As Integer = 0
        Public EmailAcknowledgementId As Integer = 0
        Public CustomMergeData As API.Merge.MergeData
#End Region

#Region "Base Donor Address"
        ''' <summary>
        ''' The user-specified address is stored in the data oject as a DonorAddress. This user-specified address is picked up from the page object by the BaseDonor class. It is the DonorAddress.Address object which is added
        ''' </summary>
        Public Title As String
        Public FirstName As String
        Public LastName As String
        Public Phone As String
        Public EmailAddress As String
        Public Fax As String
        ''' <summary>
        ''' Created with the object, so its fields can be set directly; TributeAcknowledgeeAddress
        ''' is created the same way.
        ''' </summary>
        Public DonorAddress As New API.DataObjects.Address
#End Region

#Region "Constituent Company"
        Public CompanyName As String
#End Region

#Region "Currency"
        Public CurrencyTypeId As Integer
        Public ISO4217 As String
        Public CurrencySymbol As String
#End Region

#Region "Gift Transaction Record"
        Public IsAnonymous As Boolean
        Public Comments As String
#End Region

#Region "Payment method: Credit Card"
        ''' <summary>
        ''' No explicit values are given, so CreditCard is 0, and PaymentMethod holds CreditCard
        ''' when it is never set.
        ''' </summary>
        Enum ePaymentMethod
            CreditCard
            Pledge
            DirectDebit
            Check
        End Enum

        Public PaymentMethod As ePaymentMethod
        Public BBPS_MerchantAccountID As Guid
        Public MerchantAccountId As Integer

        ''' <summary>
        ''' Conditionally Required.Credit card type
        ''' </summary>
        ''' <remarks>For credit card payments, the CreditCardType property is required.</remarks>
        Public CreditCardType As Interfaces.Services.CreditCardType
        Public CreditCardTypeName As String
        Public CreditCardID As Guid
        Public CreditCardHolderName As String
        Public CreditCardAuthorizationCode As String
        Public CreditCardReferenceNumber As String
        Public CreditCardNumber As String

        Public CreditCardStartMonth As Integer

        Public CreditCardStartYear As Integer

        ''' <summary>
        ''' Conditionally Required. Credit Card Expiration Month.
        ''' </summary>
        ''' <remarks>For Credit card payments, CreditCardExpiration should be set to a two digit number that represents an actual month. Valid Values:1-12.</remarks>
        Public CreditCardExpirationMonth As Integer

        ''' <summary>
        ''' Conditionally Required. Credit Card Expiration Year.
        ''' </summary>
        ''' <remarks>For Credit card payments, CreditCardExpiration should be set to a two digit number that represents a year. This year must be within 10 years of the current system year. Valid Values:'Current date' to 'current date + 10 years'.</remarks>
        Public CreditCardExpirationYear As Integer
        ''' <summary>
        ''' Kept as a String so leading zeros survive, as with CreditCardNumber.
        ''' </summary>
        Public CreditCardCSC As String
        Public CreditCardIssueNumber As String
#End Region

#Region "Payment method: Direct Debit"
        ''' <summary>
        ''' Starts at 1, so an unset DirectDebitAccountType is 0, which matches no member.
        ''' </summary>
        Enum eAccountType
            Checking = 1
            Savings = 2
            Other = 3
        End Enum

        Public DirectDebitFinacialInstitution As String
        Public DirectDebitBranchName As String
        Public DirectDebitRoutingNumber As String
        Public DirectDebitAccountType As eAccountType
        Public DirectDebitAccountNumber As String
        Public DirectDebitAccountHolderName As String
        Public DirectDebitAccountSortCode1 As String ' UK. (New Zealand uses DirectDebitRoutingNumber)
        Public DirectDebitAccountSortCode2 As String ' UK
        Public DirectDebitAccountSortCode3 As String ' UK
        Public DirectDebitBSBBankNumber As String   ' Australia
        Public DirectDebitBSBBranchNumber As String ' Australia

#End Region
#Region "Tributes"
        Public TributeName As String
        Public TributeDesciption As String
        Public TributeType As String
        Public TributeSendAcknowledgement As Boolean
        Public TributeAcknowledgeeFullName As String
        Public TributeAcknowledgeeAddress As New API.DataObjects.Address
        Public TributeAcknowledgeePhone As String
        Public TributeAcknowledgeeEmailAddress As String
#End Region

        ''' <summary>
        ''' Not created here, unlike the address fields, so it stays Nothing until assigned.
        ''' </summary>
        Public RecurrenceInformation As API.Transactions.Donations.Recurrence
        Public Class DesignationInfo
            ''' <summary>
            ''' Decimal keeps currency amounts exact, with no binary rounding.
            ''' </summary>
            Public Amount As Decimal
            Public Description As String
            Public BackofficeId As Integer
        End Class

        ''' <summary>
        ''' Both start as empty lists, so Add works without a null check.
        ''' </summary>
        Public Designations As New List(Of DesignationInfo)
        Public GiftAttributes As New List(Of API.DataObjects.AttributeValue)

#Region "Page object and Url (written from page during processing"
        ''' <summary>
        ''' Holds a live Page reference, so do not keep a PaymentArgs beyond the request that built
        ''' it.
        ''' </summary>
        Public Page As System.Web.UI.Page
        Public PageUrl As String
#End Region

    End Class

End Namespace
