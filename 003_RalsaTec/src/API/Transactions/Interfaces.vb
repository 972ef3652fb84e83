Imports System.Guid
Imports System.Web
Imports System.Xml.Serialization

Namespace API.Transactions
    Public Class CreditCard
        Public Card As String
        Public ID As System.Guid
        Public IIN As Interfaces.Services.IINCODES
#Region "Constructors"
#End Region
    End Class

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Custom Transactions Data Model
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public MustInherit Class CustomTransaction
        ''' <summary>
        ''' Data holds the payload as a String. RecordTransaction callers serialize their object to
        ''' XML themselves, and XMLDeserializeObject turns it back given the Type.
        ''' </summary>
        Public MustOverride Property ID() As Integer
        Public MustOverride Property Data() As String
        Public MustOverride Property UserID() As Integer
        Public MustOverride Property ProcessedDate() As DateTime
        Public MustOverride Property DateLastChanged() As DateTime
        Public MustOverride Property BackofficeID() As Integer
    End Class

    ''' <summary>
    ''' Register a type Guid once with RegisterTransactionType, then record or update transactions
    ''' under it. Later, read them by type or by user and mark each one processed.
    ''' </summary>
    Public MustInherit Class CustomTransactions
#Region "Register Custom Transactions"

        ''' <summary>
        ''' Use when you have a series of user actions that need to be posted to the Eltelix backoffice at some future point.
        ''' </summary>
        ''' <param name="TransactionTypeGuid">Identifies the custom transaction class and DLL to be called later.</param>
        ''' <param name="TransactionData">Any object that can be serialized as XML. The caller is responsible for doing the serializeation to get a string </param>
        ''' <returns>Identifies the recorded Transaction and Data</returns>
        ''' <remarks>Called in a post-validation state after the user input stuff, once the IPN server "success" is received.
        ''' </remarks>
        Public MustOverride Function RecordTransaction(ByVal TransactionTypeGuid As System.Guid, ByVal TransactionData As Object) As Integer

        ''' <summary>
        ''' Use when you have a series of user actions that need to be posted to the Eltelix backoffice at some future point.
        ''' </summary>
        ''' <param name="TransactionTypeGuid">Identifies the custom transaction class and DLL to be called later.</param>
        ''' <param name="TransactionData">Any object that can be serialized as XML. The caller is responsible for doing the serializeation to get a string </param>
        ''' <returns>Identifies the recorded Transaction and Data</returns>
        ''' <remarks>Called in a post-validation state after the user input stuff, once the IPN server "success" is received.
        ''' </remarks>
        Public MustOverride Function UpdateTransaction(ByVal TransactionTypeGuid As System.Guid, ByVal TransactionId As Integer, ByVal TransactionData As Object) As Integer

#End Region
#Region "Serialization Helper methods"
        ' Serialization helper method
        Public MustOverride Function XMLSerializeObject(ByVal value As Object) As String
        ''' <summary>
        ''' Takes the target Type because the XML string alone does not supply it. The result is
        ''' Object and must be cast.
        ''' </summary>
        Public MustOverride Function XMLDeserializeObject(ByVal XML As String, ByVal Type As Type) As Object
#End Region
#Region "Register custom transaction types"

        ''' <summary>
        ''' Called when you create a new transaction type. 
        ''' </summary>
        ''' <param name="TransactionTypeGuid">Guid to reference the TransactionProcessor Classs to be called as a backgroup task.</param>
        ''' <param name="Name">A human readable string to refer to the transaction type.</param>
        Public MustOverride Sub RegisterTransactionType(ByVal TransactionTypeGuid As System.Guid, ByVal Name As String)
#End Region

#Region "Perform the actual posting of transactions"
        Public MustOverride Function GetTransaction(ByVal TransactionID As Integer) As CustomTransaction
        ''' <summary>
        ''' GetUnprocessedTransactionsForUser and the ProcessedFlag filter tell transactions apart
        ''' by this mark.
        ''' </summary>
        Public MustOverride Sub MarkTransactionAsProcessed(ByVal TransactionID As Integer)
        ''' <summary>
        ''' ProcessedFlag defaults to All, so without it both processed and unprocessed transactions
        ''' are returned.
        ''' </summary>
        Public MustOverride Function GetTransactionsByType(ByVal TransactionTypeGuid As System.Guid, Optional ByVal ProcessedFlag As Interfaces.Transactions.ETransactionProcessedFilter = Interfaces.Transactions.ETransactionProcessedFilter.All) As CustomTransaction()
        Public MustOverride Function GetUnprocessedTransactionsForUser(ByVal TransactionTypeGuid As System.Guid, ByVal UserID As Integer) As CustomTransaction()
#End Region
    End Class

End Namespace

Namespace API.Transactions.Donations
#Region "Donations"
    ''' <summary>
    ''' Derives from RecordDonationException, so handlers for that type also catch this one.
    ''' </summary>
    Public Class IncompleteDonationTransaction
        Inherits RecordDonationException

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
            MyBase.New(message, innerException)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the IncompleteDonationTransaction class .
        ''' </summary>
        ''' <param name="Message">The message that describes the error. </param>
        ''' <param name="ReplySoFar">The donation reply recorded so far.</param>
        ''' <param name="innerException">[optional] The exception that is the cause of the current exception. If the innerException parameter is not a null reference, the current exception is raised in a catch block that handles the inner exception. </param>
        Public Sub New(ByVal Message As String, ByVal ReplySoFar As RecordDonationReply, Optional ByVal innerException As System.Exception = Nothing)
            ' Passes the reply recorded so far to the base constructor along with the message.
            MyBase.New(Message, ReplySoFar, innerException)
        End Sub
#End Region
    End Class
#End Region
End Namespace
