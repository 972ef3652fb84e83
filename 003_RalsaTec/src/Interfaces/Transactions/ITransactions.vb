Imports System
Imports System.Data.Common
Imports System.Object

Imports Eltelix.AppFx.WebAPI

Namespace Interfaces.Transactions
''' <summary>
''' ITransactions inherits these helpers, so data written and read through it shares one serializer.
''' </summary>
Public Interface ITransactionUtility
   Function XMLSerializeObject(ByVal value As Object) As String
   ''' <summary>
   ''' The Type argument tells the deserializer what to build. Cast the result to that type.
   ''' </summary>
   Function XMLDeserializeObject(ByVal XML As String, ByVal Type As System.Type) As Object
End Interface

''' <summary>
''' A different ITransactionType exists in RalsaTec.TransactionProcessing, with a String Guid
''' and more members. Check which one an import resolves to.
''' </summary>
Public Interface ITransactionType
   ReadOnly Property TransactionTypeGuid() As Guid
   ReadOnly Property Name() As String
End Interface

Public Interface ITransactions
    Inherits ITransactionUtility

   ''' --------------------------------------------------
   ''' <summary>Registers a transaction type by supplying
   ''' a GUID and name. Should be accompanied with a
   ''' Handles control event in order for processing of
   ''' the actual transaction to ocurr.</summary>
   ''' --------------------------------------------------
   Sub RegisterTransactionType(ByVal TransactionTypeGuid As Guid, ByVal Name As String)

   Function RecordTransaction(TransactionTypeGuid As Guid, ByVal TransactionData As Object) As Integer
   '   Records a transaction and serializes the TransactionData to XML in the database on the server
   '   the user and backoffice are known to the communityengine login context

   Function UpdateTransaction(ByVal TransactionTypeGuid As Guid, ByVal TransactionId As Integer, ByVal TransactionData As Object) As Integer

   Function GetTransaction(ByVal TransactionID As Integer) As ITransaction
   ''' <summary>
   ''' This returns the updated transaction rather than a success flag.
   ''' </summary>
   Function MarkTransactionAsProcessed(ByVal TransactionID As Integer) As ITransaction

   Function GetUnprocessedTransactionsForUser(ByVal TransactionTypeGuid As Guid, ByVal UserID As Integer) As ITransaction()

   ''' <summary>
   ''' ProcessedFlag defaults to All, so omitting it returns processed transactions too.
   ''' </summary>
   Function GetTransactionsByType(ByVal TransactionTypeGuid As Guid, Optional ByVal ProcessedFlag As ETransactionProcessedFilter = ETransactionProcessedFilter.All) As ITransaction()

End Interface
End Namespace
