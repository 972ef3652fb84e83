' Entry point for custom code: read-only access to the current user and chapter, transaction
' recording, the credit card service and page helpers whose members are all obsolete.
Imports System.Web.UI
Imports RalsaTec.API
Imports RalsaTec.Interfaces.Services
Imports RalsaTec.Interfaces.Transactions

Namespace Interfaces
Public Interface INetCommunity

    ReadOnly Property CurrentUser() As ICurrentUser

    ReadOnly Property Transactions() As Interfaces.Transactions.ITransactions

    ReadOnly Property Services() As Interfaces.Services.IServices

    ReadOnly Property CurrentChapter() As ICurrentChapter

    ReadOnly Property NetCommPage As INetCommunityPage

End Interface
End Namespace
