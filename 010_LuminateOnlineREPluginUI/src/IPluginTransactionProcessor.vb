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

    Property Plugin() As Plugin
    Property Transaction() As Transaction
    Property TransactionType() As BuiltinTransactionType
    Property TransactionIsReadonly() As Boolean
    Property IsFirstClassTransaction() As Boolean
    Property MarkTransactionAsProcessed() As Boolean
    Property DeleteTransaction() As Boolean

    Event TransactionDeletedChanged As TransactionDeletedChangedEventHandler
    Event TransactionProcessChanged As TransactionProcessChangedEventHandler
    Event ReloadControl As ReloadControlEventHandler
    Event ControlClosing As ControlClosingEventHandler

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
