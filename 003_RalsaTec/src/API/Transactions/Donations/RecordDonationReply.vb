' Result of recording a donation: the transaction id, the card transaction Guid and the card
' authorization response.
Imports RalsaTec.Interfaces.Services

Namespace API.Transactions.Donations
  Public Class RecordDonationReply
    Public NetCommunityTransactionId As Integer
    Public CreditCardTransactionGuid As Guid
    Public CreditCardAuthorizationResponse As ICreditCardAuthorizationResponse
  End Class
End Namespace
