' Plain data describing a merchant account: its name, numeric id, BBPSID Guid, ISO 4217 currency
' code and currency symbol.
Namespace API.Transactions
  Public Class MerchantAccount

#Region " Public Members "

    Public Name As String
    Public Id As Integer
    Public BBPSID As Guid
    Public ISO4217 As String
    Public Symbol As String

#End Region ' Public Members

  End Class
End Namespace
