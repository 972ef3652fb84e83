Imports System.Web.UI.WebControls

Namespace API.Utility
  ''' <summary>
  ''' Credit card helpers. Per the docs, both StoreCreditCard overloads expect dates normalized to
  ''' the first of the month and return a string that identifies the stored card.
  ''' </summary>
  Public MustInherit Class CreditCard

#Region " Public Methods "

    ''' <summary>
    ''' Loads a list control with the supported credit cards.
    ''' </summary>
    ''' <remarks>Pass in one of the overloads to specify which merchant account needs to load the supported cards list. </remarks>
    Public MustOverride Sub LoadListWithCreditCards(ByVal oListControl As ListControl, ByVal MerchantAccount As Transactions.MerchantAccount, ByVal IncludeBlank As Boolean, Optional ByVal selectedValue As Object = Nothing)
    ''' <summary>
    ''' Names the merchant account by its Integer ID.
    ''' </summary>
    Public MustOverride Sub LoadListWithCreditCards(ByVal oListControl As ListControl, ByVal MerchantAccountID As Integer, ByVal IncludeBlank As Boolean, Optional ByVal selectedValue As Object = Nothing)
    ''' <summary>
    ''' Names the merchant account by its Guid.
    ''' </summary>
    Public MustOverride Sub LoadListWithCreditCards(ByVal oListControl As ListControl, ByVal MerchantAccountID As Guid, ByVal IncludeBlank As Boolean, Optional ByVal selectedValue As Object = Nothing)


    ''' <summary>
    ''' Encrypts credit card information and stores it in the NetCommunity database.
    ''' </summary>
    ''' <param name="CardNumber">String - The complete 16 digit credit card number.</param>
    ''' <param name="CardType">Guid - The BBPS ID of the credit card type being stored.</param>
    ''' <param name="CardHolder">String - Verbatim to the name on the card.</param>
    ''' <param name="Expiry">Date - Normalized to 1st of the month, year of expiry.</param>
    ''' <returns>String - The identification number for the stored card.</returns>
    Public MustOverride Function StoreCreditCard(ByVal CardNumber As String, ByVal CardType As Guid, ByVal CardHolder As String, ByVal Expiry As Date) As String

    ''' <summary>
    ''' Encrypts credit card information and stores it in the NetCommunity database.
    ''' </summary>
    ''' <param name="CardNumber">String - The complete 16 digit credit card number.</param>
    ''' <param name="CardType">Guid - The BBPS ID of the credit card type being stored.</param>
    ''' <param name="CardHolder">String - Verbatim to the name on the card.</param>
    ''' <param name="Expiry">Date - Normalized to 1st of the month, year of expiry.</param>
    ''' <param name="ValidFrom">Date - Normalized to 1st of the month, year of the card issue (; some cards have a valid-from date).</param>
    ''' <param name="IssueNumber">String - Some cards have a unique issue number (digit or 2).</param>
    ''' <returns>String - The identification number for the stored card.</returns>
    Public MustOverride Function StoreCreditCard(ByVal CardNumber As String, ByVal CardType As Guid, ByVal CardHolder As String, ByVal Expiry As Date, ByVal ValidFrom As Date, ByVal IssueNumber As String) As String

#End Region ' Public Methods

  End Class
End Namespace
