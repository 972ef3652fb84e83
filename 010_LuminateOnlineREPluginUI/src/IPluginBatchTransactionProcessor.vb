''' <summary>
''' Exposes a batch number string and a load-defaults flag, marked as not CLS compliant.
''' </summary>
<CLSCompliant(False)>
Public Interface IPluginBatchTransactionProcessor
    Property BatchNumber As String
    Property LoadDefaults As Boolean
End Interface
