Imports System

Namespace TransactionProcessing
''' <summary>
''' All members are read-only, so processors cannot change the host's context or service settings.
''' </summary>
Public Interface ITransactionProcessorHost

   '   since the web service destroyes the calling context, we need this so that we have something to reset it to before calling the web service.
   ReadOnly Property SessionContext() As Object

   ReadOnly Property ServiceURL() As String
   ReadOnly Property HeaderToken() As String
   ReadOnly Property HeaderREID() As Integer

End Interface
End Namespace
