Imports System
Imports System.Data.Common
Imports RalsaTec.Interfaces.Transactions
Imports RalsaTec.TransactionProcessing

Namespace TransactionProcessing

    Public Interface ITransactionProcessor

        ''' <summary>
        ''' Inside this namespace, ITransactionType resolves to the TransactionProcessing one. The
        ''' enclosing namespace takes precedence over the imported Interfaces.Transactions type of
        ''' the same name.
        ''' </summary>
        Sub Init(ByVal Plugin As ITransactionProcessorHost, ByVal TransactionType As ITransactionType)

        ''' <summary>Passes an array of transactions to be
        ''' processed.</summary>
        Sub ProcessTransactions(ByVal Transactions() As ITransactionToProcess)

        ''' <summary>Signal that the implementing processing
        ''' should return true if it supports options. If true,
        ''' then the ShowOptions method will be called in order
        ''' to display them to the user.</summary>
        Function ShowOptions() As Boolean

    End Interface

    Public Interface ITransactionToProcess

        Property Data() As String
        Property ID() As Integer
        ''' <summary>
        ''' Processed is settable, so the processor can flag each item it handled.
        ''' </summary>
        Property Processed() As Boolean

    End Interface

    ''' <summary>
    ''' This is an extended item. Test for it with TryCast before reading the added-by, back-office
    ''' and date fields.
    ''' </summary>
    Public Interface ITransactionToProcess2
        Inherits ITransactionToProcess

        Property AddedByUserID() As Integer
        Property BackofficeID() As Integer
        Property DateAdded() As DateTime

    End Interface

End Namespace
