Imports System.Web.UI.WebControls

Namespace API.Utility
  ''' <summary>
  ''' Merchant account helpers. Per the remarks, LoadListWithMerchantAcccounts uses the BBPSID as
  ''' the item value when UseBBPSID is True.
  ''' </summary>
  Public MustInherit Class MerchantAccount

#Region " Public Methods "

    ''' <summary>
    ''' Gets the supported credit cards for the specified Merchant Account
    ''' </summary>
    ''' <remarks>Pass in one of the overloads to specify which merchant account needs to load the supported cards list. </remarks>
    Public MustOverride Function SupportedCards(ByVal MerchantAccount As Transactions.MerchantAccount) As Collections.Generic.List(Of Transactions.CreditCard)
    ''' <summary>
    ''' Names the account by its Integer ID.
    ''' </summary>
    Public MustOverride Function SupportedCards(ByVal MerchantAccountID As Integer) As Collections.Generic.List(Of Transactions.CreditCard)
    ''' <summary>
    ''' Names the account by its BBPS Guid.
    ''' </summary>
    Public MustOverride Function SupportedCards(ByVal BBPSID As Guid) As Collections.Generic.List(Of Transactions.CreditCard)


    ''' <summary>
    ''' Loads a DropDownList control with Merchant Accounts
    ''' </summary>
    ''' <param name="oListControl">The ListControl to be filled up</param>
    ''' <param name="selectedValue">Optional - The ID of the Merchant Account to be selected. Defaults to configured default merchant account setting.</param>
    ''' <remarks>When set to true, the BBPSID is used as the ListControl value</remarks>
    Public MustOverride Sub LoadListWithMerchantAcccounts(ByVal oListControl As ListControl, ByVal UseBBPSID As Boolean, Optional ByVal selectedValue As Object = Nothing)

    ''' <summary>
    ''' Subscribes to the BBPS update event and queues the merchant account table updates when mapped events are fired from BBPS
    ''' </summary>
    Public MustOverride Sub SyncData()

#End Region ' Public Methods

  End Class
End Namespace
