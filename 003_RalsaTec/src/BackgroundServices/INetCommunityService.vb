' Contract for a named background service: Start it, check Running, and call StopService, which
' returns a Boolean.
Namespace BackgroundServices
    Public Interface INetCommunityService
        ReadOnly Property Name() As String
        ReadOnly Property Running() As Boolean
        Sub Start()
        Function StopService() As Boolean
    End Interface
End Namespace
