''' <summary>
''' Interface for Progress Interface
''' </summary>
Public Interface IProgress
    ''' <summary>
    ''' Current Status of the Progress Indicator
    ''' </summary>
    ReadOnly Property CurrentStatus() As String

    ''' <summary>
    ''' Starts the progress
    ''' </summary>
    Sub StartProcess()

    ''' <summary>
    ''' Status Change Event Handler
    ''' </summary>
    ''' <param name="currentStatus">Current Status value</param>
    Event StatusChange(ByVal currentStatus As String)

    ''' <summary>
    ''' Status Complete Event Handler
    ''' </summary>
    ''' <param name="completeMessage">Status which is completed</param>
    ''' <param name="isSuccessful">Whether or not the status completed</param>
    Event StatusComplete(ByVal completeMessage As String, ByVal isSuccessful As Boolean)
End Interface
