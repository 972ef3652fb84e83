' Supplies the text shown on the About form. Local and system details are read on a background
' task, while the web service URL and version are looked up through GeneralInfo using the shared
' _ctx. The version query needs the URL first, and a blank URL or missing version shows as "?".
Imports System.Threading.Tasks
Imports Eltelix.WebServices.Adapter.RE.LO.Shared
Imports LuminateOnlineREPluginUI.WebServiceClient

Partial Public Class AboutForm

    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    Private Async Function GetLocalInfoAsync() As Task(Of String)
        ' StartNew runs ReadLocalInfo on the thread pool, so the form's thread is not blocked
        ' while it reads.
        Dim result As String = Await Task.Factory.StartNew(Of String)(AddressOf ReadLocalInfo)
        Return result
    End Function

    Private Async Function GetWebServiceURLTextAsync() As Task(Of String)
        Dim WebServiceURL As String = Await GeneralInfo.GetWebServiceURLAsync(_ctx)
        Return If(String.IsNullOrWhiteSpace(WebServiceURL), "?", WebServiceURL)
    End Function

    Private Async Function GetWebServiceVersionTextAsync() As Task(Of String)
        Dim WebServiceURL As String = Await GeneralInfo.GetWebServiceURLAsync(_ctx)
        If String.IsNullOrWhiteSpace(WebServiceURL) Then Return "?"

        Dim nullableResult As Version = Await GeneralInfo.GetWebServiceVersionAsync(WebServiceURL)
        Return If(nullableResult Is Nothing, "?", nullableResult.ToString)
    End Function

    Private Async Function GetSystemInfoAsync() As Task(Of String)
        Dim result As String = Await Task.Factory.StartNew(Of String)(AddressOf ReadSystemInfo)
        Return result
    End Function

End Class
