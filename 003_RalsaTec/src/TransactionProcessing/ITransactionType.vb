' One transaction type for processing: its identity as a String Guid, a Name and a ProcessorType,
' a settable Count and GetTransactionCount, and its Transactions. ProcessTransactions,
' MarkTransactionsAsProcessed and DeleteTransactions act on transaction ids, and
' ProcessTransactions and LastProcessedCount report the results. The other read-only members give
' display text, an image and the supported processing modes.
Imports System

Namespace TransactionProcessing
Public Interface ITransactionType

    ReadOnly Property Guid() As String

    Property Count() As Integer

    ReadOnly Property Name() As String

    ReadOnly Property ProcessorType() As Type

    Function GetTransactionCount() As Integer

    ReadOnly Property Transactions As ITransactionToProcess()
    Function ProcessTransactions() As Integer()

    Function ShowOptions() As Boolean

    Sub MarkTransactionsAsProcessed(ByVal ids() As Integer)

    Function DeleteTransactions(ByVal transactionIds() As Integer) As Boolean

    ReadOnly Property LastProcessedCount As Integer

    ReadOnly Property ImageFile() As String
    ReadOnly Property HasOptions() As Boolean
    ReadOnly Property SupportsMultiUser() As Boolean

    ReadOnly Property SupportsBulkProcessing() As Boolean
    ReadOnly Property SupportsBatchProcessing() As Boolean
    ReadOnly Property Title() As String
    ReadOnly Property Description() As String
    ReadOnly Property SearchTitle() As String
    ReadOnly Property FormTitle() As String

End Interface
End Namespace
