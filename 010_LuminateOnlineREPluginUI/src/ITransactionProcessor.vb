''' <summary>
''' The progress events a bulk transaction processor raises.
''' </summary>
Public Interface ITransactionProcessor

    ''' <summary>
    ''' Increments the progress bar counter
    ''' </summary>
    Delegate Sub IncrementCounterEventHandler()


    ''' <summary>
    ''' Update labels after postprocessing
    ''' </summary>
    Delegate Sub UpdateLabelsPostProcessingEventHandler()

    Event IncrementCounter As IncrementCounterEventHandler
    Event UpdateLabelsPostProcessing As UpdateLabelsPostProcessingEventHandler

End Interface
