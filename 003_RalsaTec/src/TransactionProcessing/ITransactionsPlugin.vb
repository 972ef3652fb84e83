' Transaction plug-in: Init with an ITransactionProcessorHost, expose that host and an untyped
' service proxy, refresh counts, list TransactionTypes, and HandleErrors with an optional proxy.
Imports System

Namespace TransactionProcessing
Public Interface ITransactionsPlugin

   Sub Init(ByVal Host As ITransactionProcessorHost)
   ReadOnly Property Host() As ITransactionProcessorHost
   ReadOnly Property PluginServiceProxy() As Object

   Sub GetTransactionCounts()

   ReadOnly Property TransactionTypes() As ITransactionTypes
   Sub HandleErrors(ByVal Message As String, ByVal ex As Exception, Optional ByVal proxy As Object = Nothing)

End Interface
End Namespace
