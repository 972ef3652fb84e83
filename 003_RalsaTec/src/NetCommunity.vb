''' <summary>
''' Abstract root object implementing INetCommunity. It hands out the current chapter, current user,
''' page, services and transactions through that interface. It adds an email job property that has
''' no Implements clause.
''' </summary>
Public MustInherit Class NetCommunity
  Implements Interfaces.INetCommunity

  Public MustOverride ReadOnly Property CurrentChapter() As Interfaces.ICurrentChapter Implements Interfaces.INetCommunity.CurrentChapter
  Public MustOverride ReadOnly Property CurrentUser() As Interfaces.ICurrentUser Implements Interfaces.INetCommunity.CurrentUser
  Public MustOverride ReadOnly Property NetCommPage() As Interfaces.INetCommunityPage Implements Interfaces.INetCommunity.NetCommPage
  Public MustOverride ReadOnly Property Services() As Interfaces.Services.IServices Implements Interfaces.INetCommunity.Services
  Public MustOverride ReadOnly Property Transactions() As Interfaces.Transactions.ITransactions Implements Interfaces.INetCommunity.Transactions
  Public MustOverride ReadOnly Property NetCommEmail() As API.Emails.EmailJob

End Class
