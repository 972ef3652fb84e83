' Stand-in for the online service adapter's general information (Eltelix.WebServices.Adapter.RE.LO.Shared):
' the web service's URL (the online service URL of the plug-in's options), its version (GET <url>/version,
' answered by the online service's stand-in) and this assembly's version.
Imports System.Net

Namespace Eltelix.WebServices.Adapter.RE.LO.Shared

    Public NotInheritable Class GeneralInfo
        Public Shared Async Function GetWebServiceVersionAsync(url As String) As Task(Of Version)
            Using client As New WebClient()
                Dim text = Await client.DownloadStringTaskAsync(url.TrimEnd("/"c) & "/version")
                Return New Version(text.Trim())
            End Using
        End Function

        Public Shared Function GetWebServiceURLAsync(sessionContext As Object) As Task(Of String)
            Return Task.Run(Function() Options.Load(sessionContext)?.ConvioAPIURL)
        End Function

        Public Shared Function GetLocalWebServiceAssemblyVersion() As Version
            Return GetType(GeneralInfo).Assembly.GetName().Version
        End Function
    End Class

End Namespace
