' Processor that raises ShowAbout with the standard EventHandler signature.
Namespace TransactionProcessing
Public Interface ITransactionProcessorShowAbout

    Event ShowAbout As EventHandler

End Interface
End Namespace
