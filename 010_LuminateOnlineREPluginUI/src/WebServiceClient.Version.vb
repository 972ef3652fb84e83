' Reports the web service version as text, giving an empty string instead of "?" when the flag is
' set, the URL is blank, or the version lookup returns Nothing.
Imports Eltelix.WebServices.Adapter.RE.LO.Shared
Imports Eltelix.WebServices.DTO
Imports Eltelix.WebServices.Adapter.RE.LO


Partial Public Class WebServiceClient

    ''' <summary>
    ''' When True, the version lookup is skipped and callers get an empty string.
    ''' </summary>
    Private _wsVersion2010R4Plus As Boolean

    Friend Async Function GetWebServiceVersionAsync() As Task(Of String)

        If _wsVersion2010R4Plus Then Return ""
        Dim WebServiceURL As String = Await GeneralInfo.GetWebServiceURLAsync(_ctx)
        If String.IsNullOrWhiteSpace(WebServiceURL) Then Return ""

        Dim nullableResult As Version = Await GeneralInfo.GetWebServiceVersionAsync(WebServiceURL)
        Return If(nullableResult Is Nothing, "", nullableResult.ToString)

    End Function
End Class
