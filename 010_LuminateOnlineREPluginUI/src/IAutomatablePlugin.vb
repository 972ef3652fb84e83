Imports System.Runtime.InteropServices

''' <summary>
''' Interface for plugins that allow for automated processing.
''' </summary>
<ComVisible(True)>
<Guid("7cb80152-1d50-4f2b-83c8-fe3ed9d30ce8")>
Public Interface IAutomatablePlugin

    ''' <summary>
    ''' Processes all transactions in the current batch of a particular type, regardless of the current tab displayed.
    ''' </summary>
    ''' <param name="transactionType">Transaction type to process.</param>
    ''' <returns>Returns whether the processing was successful. A return of 'false' discontinues any further RE automation.</returns>
    Function ProcessBulkTransactions(ByVal transactionType As BuiltinTransactionType.EBuiltinTransactionType) As Boolean

    ''' <summary>
    ''' Determines the number of transactions of the given type that are available to process.
    ''' </summary>
    ''' <param name="transactionType">The type of transaction to count</param>
    ''' <param name="transactionTab">The transaction 'tab' that the transactions are located on</param>
    ''' <returns>The total number of transactions of that type to be processed.</returns>
    ''' <remarks>
    ''' 	<para>If the vertical tab does not exist or if the grid has not been populated, a <c>0</c> should be returned.</para>
    ''' 	<para>If no transactions of the given type are found, the number returned should be <c>0</c>.</para>
    ''' 	<para>This method is returning the total number of transactions to be processed, not the transactions that have been processed.</para>
    ''' </remarks>
    Function GetTransactionCount(ByVal transactionType As BuiltinTransactionType.EBuiltinTransactionType, ByVal transactionTab As BuiltinTransactionType.EBuiltinTransactionTab) As Integer

    ''' <summary>
    ''' Called when all business for this plugin has been completed and it is closing down.
    ''' </summary>
    ''' <param name="skipCommitTransactions">Set to <c>true</c> if saving the transactions should be skipped on plugin closing
    ''' (for example, because it has already been done). Closing down the plugin <i>without</i> forcing processing to be completed is in certain cases unsafe;
    ''' it may result in unexpected data in Luminate Online and FRE/RE. Close down without forcing processing only if this is truly going to be followed <i>immediately</i>
    ''' by another <c>CloseDown</c> call, where the <paramref name="skipCommitTransactions"/> parameter is <c>true</c>.</param>
    Sub CloseDown(Optional ByVal skipCommitTransactions As Boolean = False)
End Interface
