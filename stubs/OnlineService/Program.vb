' Stand-in for the online service (the online site's OpenAPI, its web service and the plug-in update
' service): runs Server on 127.0.0.1 until the process is ended.
' Usage: mono OnlineService.exe <port> <data file>
Module Program
    Sub Main(args As String())
        If args.Length < 2 Then
            Console.Error.WriteLine("Usage: OnlineService.exe <port> <data file>")
            Environment.Exit(2)
        End If
        Dim server As New Server()
        server.Start(CInt(args(0)), args(1))
        Console.WriteLine("Online service stand-in listening on " & server.BaseUrl)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
