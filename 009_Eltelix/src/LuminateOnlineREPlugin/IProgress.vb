' Contract for a process started by StartProcess that reports status text, then a final message
' with a success flag, through events.
Option Explicit On
Option Strict On

Namespace LuminateOnlineREPlugin
Public Interface IProgress

    Event StatusChange(ByVal currentStatus As String)
    Event StatusComplete(ByVal completeMessage As String, ByVal isSuccessful As Boolean)

    Sub StartProcess()

End Interface
End Namespace
