''' <summary>
''' Abstract transaction store implementing ITransactions. Callers register a transaction type by
''' Guid and record or update transactions whose data is an arbitrary object. Transactions can be
''' looked up by id, by type, or as a user's unprocessed ones, and then marked processed. Every
''' member here carries an Implements clause, including the XML helpers that turn objects into
''' strings and back.
''' </summary>
Public MustInherit Class Transactions
  Implements Interfaces.Transactions.ITransactions

  Public MustOverride Function GetTransaction(ByVal TransactionID As Integer) As Interfaces.Transactions.ITransaction Implements Interfaces.Transactions.ITransactions.GetTransaction
  ''' <summary>
  ''' Omitting ProcessedFlag applies the All filter value.
  ''' </summary>
  Public MustOverride Function GetTransactionsByType(ByVal TransactionTypeGuid As Guid, Optional ByVal ProcessedFlag As Interfaces.Transactions.ETransactionProcessedFilter = Interfaces.Transactions.ETransactionProcessedFilter.All) As Interfaces.Transactions.ITransaction() Implements Interfaces.Transactions.ITransactions.GetTransactionsByType
  Public MustOverride Function GetUnprocessedTransactionsForUser(ByVal TransactionTypeGuid As Guid, ByVal UserID As Integer) As Interfaces.Transactions.ITransaction() Implements Interfaces.Transactions.ITransactions.GetUnprocessedTransactionsForUser
  Public MustOverride Function MarkTransactionAsProcessed(ByVal TransactionID As Integer) As Interfaces.Transactions.ITransaction Implements Interfaces.Transactions.ITransactions.MarkTransactionAsProcessed
  Public MustOverride Function RecordTransaction(ByVal TransactionTypeGuid As Guid, ByVal TransactionData As Object) As Integer Implements Interfaces.Transactions.ITransactions.RecordTransaction
  Public MustOverride Sub RegisterTransactionType(ByVal TransactionTypeGuid As Guid, ByVal Name As String) Implements Interfaces.Transactions.ITransactions.RegisterTransactionType
  Public MustOverride Function UpdateTransaction(ByVal TransactionTypeGuid As Guid, ByVal TransactionId As Integer, ByVal TransactionData As Object) As Integer Implements Interfaces.Transactions.ITransactions.UpdateTransaction
  ''' <summary>
  ''' Takes the target Type from the caller, since only an XML string is passed in.
  ''' </summary>
  Public MustOverride Function XMLDeserializeObject(ByVal XML As String, ByVal Type As System.Type) As Object Implements Interfaces.Transactions.ITransactions.XMLDeserializeObject
  Public MustOverride Function XMLSerializeObject(ByVal value As Object) As String Implements Interfaces.Transactions.ITransactions.XMLSerializeObject

End Class
