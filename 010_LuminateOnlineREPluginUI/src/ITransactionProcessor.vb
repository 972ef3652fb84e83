''' <summary>
''' Only nests delegate types, so implementing it requires no members.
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

End Interface
