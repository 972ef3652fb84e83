''' <summary>
''' Interface for Transaction Processing User Control.
''' </summary>
<CLSCompliant(False)> Public Interface IPluginTransactionProcessor

    ''' <summary>
    ''' Destroys the Transaction Processor.
    ''' </summary>
    Sub ReleaseForm()

    ''' <summary>
    ''' Initializes the Transaction Processor.
    ''' </summary>
    Sub LoadForm()

    ''' <summary>
    ''' Delegate for setting Transaction for non-delete behavior
    ''' </summary>
    ''' <param name="bMarkDeleted">Mark it deleted or not</param>
    ''' <param name="bClose">Close or not</param>
    Delegate Sub TransactionDeletedChangedEventHandler(ByVal bMarkDeleted As Boolean, _
                                                       ByVal bClose As Boolean)


    ''' <summary>
    ''' Delegate for setting transaction for non-processed behavior
    ''' </summary>
    ''' <param name="bMarkAsProcessed">Mark it processed or not.</param>
    ''' <param name="bClose">Close or not</param>
    Delegate Sub TransactionProcessChangedEventHandler(ByVal bMarkAsProcessed As Boolean, _
                                                       ByVal bClose As Boolean)

    ''' <summary>
    ''' Reloads the current record
    ''' </summary>
    Delegate Sub ReloadControlEventHandler()


    ''' <summary>
    ''' Closes the control
    ''' </summary>
    Delegate Sub ControlClosingEventHandler(ByVal UpdateProperties As Boolean)

End Interface
