' Writes an exception, with optional message and event ID, to the application log at Error
' severity by default.
Namespace Logging
Public Class Log

    ''' <summary>
    ''' Private, so only the shared method is used.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Shared Sub AddException(ex As Exception, Optional extraMessage As String = "", Optional eventId As Integer = 0, Optional eventType As System.Diagnostics.TraceEventType = TraceEventType.Error)
        My.Application.Log.WriteException(ex, eventType, extraMessage, eventId)
    End Sub

End Class
End Namespace
