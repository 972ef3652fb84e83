' Card charging service: one call takes the account, amount, card and holder details and returns
' an authorization response.
Imports System

Namespace Interfaces.Services
Public Interface ICreditCardService
   ''' <summary>
   ''' IssueNumber defaults to Nothing and MonthValid and YearValid default to 0 when omitted;
   ''' CardType takes a single CreditCardType value.
   ''' </summary>
   Function ProcessTransaction(ByVal MerchantAccountID As Integer, ByVal Amount As Single, ByVal CardType As CreditCardType, ByVal CardNumber As String, ByVal CardSecurityCode As String, ByVal MonthExpires As Integer, ByVal YearExpires As Integer, ByVal CardHolder As String, ByVal FirstName As String, ByVal LastName As String, ByVal StreetAddress As String, ByVal City As String, ByVal State As String, ByVal Zip As String, Optional ByVal IssueNumber As String = Nothing, Optional ByVal MonthValid As Integer = 0, Optional ByVal YearValid As Integer = 0) As ICreditCardAuthorizationResponse

   ''' <summary>
   ''' Each IMerchantAccount has an Integer ID, the same type as MerchantAccountID.
   ''' </summary>
   ReadOnly Property MerchantAccounts() As IMerchantAccount()

End Interface
End Namespace
