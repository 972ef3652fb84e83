' Stand-in for the online service: answers, from the constituents, users and links of its JSON data file,
' the OpenAPI calls of the adapter's proxy (JSON POST <base>/<method>), the web-service version
' (GET .../version), the update service's SOAP 1.1 GetLatestVersion and the download of the update zip it
' names (GET /download/<zip>, a file beside the data file), and the SOAP 1.2 GetAllServiceInfo call.
' Changes (unlink, merge, dirty marks) are written back to the data file.
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Public Class Server
    Private _listener As HttpListener
    Private _dataFile As String
    Private _data As JObject
    Private ReadOnly _lock As New Object()

    Public ReadOnly Property BaseUrl As String

    Public Sub Start(port As Integer, dataFile As String)
        _dataFile = Path.GetFullPath(dataFile)
        _data = JObject.Parse(File.ReadAllText(_dataFile))
        _BaseUrl = $"http://127.0.0.1:{port}/"
        _listener = New HttpListener()
        _listener.Prefixes.Add(BaseUrl)
        _listener.Start()
        Dim t As New Threading.Thread(AddressOf Listen) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub [Stop]()
        _listener.Close()
    End Sub

    Private Sub Listen()
        While _listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = _listener.GetContext()
            Catch
                Return
            End Try
            Threading.ThreadPool.QueueUserWorkItem(Sub() Handle(context))
        End While
    End Sub

    Private Sub Handle(context As HttpListenerContext)
        Dim request = context.Request
        Dim status = 200
        Dim contentType = "application/json"
        Dim answer As String
        Try
            Dim body = New StreamReader(request.InputStream, Encoding.UTF8).ReadToEnd()
            Dim method = request.Url.AbsolutePath.TrimEnd("/"c).Split("/"c).Last()
            Dim soapAction = If(request.Headers("SOAPAction"), "") & If(request.ContentType, "")
            SyncLock _lock
                If request.HttpMethod = "GET" AndAlso method = "version" Then
                    contentType = "text/plain"
                    answer = CStr(_data("version"))
                ElseIf request.HttpMethod = "GET" AndAlso request.Url.AbsolutePath = "/download/" & CStr(_data("update")("zip")) Then
                    Dim bytes = File.ReadAllBytes(Path.Combine(Path.GetDirectoryName(_dataFile), CStr(_data("update")("zip"))))
                    context.Response.ContentType = "application/zip"
                    context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                    context.Response.Close()
                    Return
                ElseIf soapAction.Contains("GetLatestVersion") Then
                    contentType = "text/xml; charset=utf-8"
                    answer = LatestVersion()
                ElseIf soapAction.Contains("GetAllServiceInfo") Then
                    contentType = "application/soap+xml; charset=utf-8"
                    answer = ServiceInfo()
                ElseIf request.HttpMethod = "POST" Then
                    answer = Api(method, JObject.Parse(body)).ToString()
                Else
                    status = 404
                    answer = New JObject(New JProperty("errorMessage", "Not found: " & request.Url.AbsolutePath)).ToString()
                End If
            End SyncLock
        Catch ex As ApiError
            status = 400
            answer = New JObject(New JProperty("errorMessage", ex.Message)).ToString()
        Catch ex As Exception
            status = 500
            answer = New JObject(New JProperty("errorMessage", ex.Message)).ToString()
        End Try
        Dim data = Encoding.UTF8.GetBytes(answer)
        context.Response.StatusCode = status
        context.Response.ContentType = contentType
        context.Response.OutputStream.Write(data, 0, data.Length)
        context.Response.Close()
    End Sub

    Private Class ApiError
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>One OpenAPI call: the API key and a user's login must be those of the data file.</summary>
    Private Function Api(method As String, args As JObject) As JObject
        If CStr(args("api_key")) <> CStr(_data("apiKey")) OrElse
           Not _data("users").Any(Function(u) CStr(u("userName")) = CStr(args("login_name")) AndAlso CStr(u("password")) = CStr(args("login_password"))) Then
            Throw New ApiError("Invalid API key, user name or password.")
        End If
        Select Case method
            Case "IsEmailValid"
                Dim m = Regex.Match(If(CStr(args("email")), ""), "^[^@\s]+@([^@\s]+\.[^@\s]+)$")
                Dim valid = m.Success AndAlso _data("mailDomains").Any(Function(d) String.Equals(CStr(d), m.Groups(1).Value, StringComparison.OrdinalIgnoreCase))
                Return New JObject(New JProperty("valid", valid))
            Case "GetUser"
                Dim link = _data("links").FirstOrDefault(Function(l) CStr(l("memberId")) = CStr(args("member_id")))
                If link Is Nothing Then Throw New ApiError("No user is linked to member ID " & CStr(args("member_id")) & ".")
                Dim c = Constituent(CInt(link("consId")))
                Return New JObject(New JProperty("cons_id", c("consId")), New JProperty("member_id", link("memberId")), New JProperty("user_name", c("OnlineUsername")),
                                   New JProperty("email", c("Email")), New JProperty("first_name", c("FirstName")), New JProperty("last_name", c("LastName")))
            Case "DirtyConsById"
                Dim ids = args("cons_ids").Select(Function(i) CInt(i)).ToList()
                Dim found = ids.Select(Function(i) _data("constituents").FirstOrDefault(Function(c) CInt(c("consId")) = i)).Where(Function(c) c IsNot Nothing).ToList()
                For Each c In found
                    c("dirty") = CBool(args("dirty"))
                Next
                Save()
                Return New JObject(New JProperty("success", found.Count = ids.Count))
            Case "UnlinkConstituent"
                Dim link = _data("links").FirstOrDefault(Function(l) CStr(l("consId")) = CStr(args("ConvioId")) AndAlso CStr(l("memberId")) = CStr(args("MemberId")))
                If link Is Nothing Then
                    Return New JObject(New JProperty("Result", False), New JProperty("ResultSpecified", True),
                                       New JProperty("ErrorMessage", $"Constituent {args("ConvioId")} is not linked to member ID {args("MemberId")}."))
                End If
                link.Remove()
                Save()
                Return New JObject(New JProperty("Result", True), New JProperty("ResultSpecified", True))
            Case "MergeConstituents"
                Return Merge(CType(args("Constituent"), JArray))
        End Select
        Throw New ApiError("Unknown method " & method & ".")
    End Function

    Private Function Constituent(consId As Integer) As JObject
        Dim c = _data("constituents").FirstOrDefault(Function(x) CInt(x("consId")) = consId)
        If c Is Nothing Then Throw New ApiError($"No constituent {consId}.")
        Return CType(c, JObject)
    End Function

    ''' <summary>
    ''' Merges the unconfirmed constituent into the confirmed one (MergeConstituentType 0 / 1): the confirmed one
    ''' takes the fields sent for it, keeps its own values where the other sent none, and takes over the
    ''' other's links and member ID; the unconfirmed one is removed. MergeResult: 1 success, 0 failure.
    ''' </summary>
    Private Function Merge(pair As JArray) As JObject
        Dim fromC = pair?.FirstOrDefault(Function(c) CInt(c("ConstituentType")) = 0)
        Dim toC = pair?.FirstOrDefault(Function(c) CInt(c("ConstituentType")) = 1)
        If fromC Is Nothing OrElse toC Is Nothing Then
            Return New JObject(New JProperty("Result", 0), New JProperty("ErrorMessage", "A merge needs one unconfirmed and one confirmed constituent."))
        End If
        Dim source = Constituent(CInt(fromC("ConvioId")))
        Dim target = Constituent(CInt(toC("ConvioId")))
        For Each f In If(fromC("Field"), New JArray())
            If target(CStr(f("UniversalAttrId"))) Is Nothing Then target(CStr(f("UniversalAttrId"))) = f("Value")
        Next
        For Each f In If(toC("Field"), New JArray())
            target(CStr(f("UniversalAttrId"))) = f("Value")
        Next
        For Each p In source.Properties()
            If target(p.Name) Is Nothing Then target(p.Name) = p.Value
        Next
        For Each l In _data("links").Where(Function(x) CInt(x("consId")) = CInt(source("consId")) OrElse CInt(x("consId")) = CInt(target("consId"))).ToList()
            l.Remove()
        Next
        If Not String.IsNullOrEmpty(CStr(toC("MemberId"))) Then
            CType(_data("links"), JArray).Add(New JObject(New JProperty("consId", target("consId")), New JProperty("memberId", toC("MemberId"))))
        End If
        source.Remove()
        Save()
        Return New JObject(New JProperty("Result", 1))
    End Function

    Private Sub Save()
        File.WriteAllText(_dataFile, _data.ToString())
    End Sub

    ''' <summary>SOAP 1.1 answer of UpdateService.GetLatestVersion (namespace http://tempuri.org/).</summary>
    Private Function LatestVersion() As String
        Dim u = _data("update")
        Return "<?xml version=""1.0"" encoding=""utf-8""?><s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/""><s:Body>" &
            "<GetLatestVersionResponse xmlns=""http://tempuri.org/""><GetLatestVersionResult>" &
            $"<Version>{X(u("version"))}</Version><Url>{X(BaseUrl & "download/" & CStr(u("zip")))}</Url>" &
            $"<ReleaseNotes>{X(u("releaseNotes"))}</ReleaseNotes><RequiredWebServicesVersion>{X(u("requiredWebServicesVersion"))}</RequiredWebServicesVersion>" &
            "</GetLatestVersionResult></GetLatestVersionResponse></s:Body></s:Envelope>"
    End Function

    ''' <summary>SOAP 1.2 answer of GetAllServiceInfo: the service's name and version on one line.</summary>
    Private Function ServiceInfo() As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://www.w3.org/2003/05/soap-envelope""><soap:Body>" &
            "<GetAllServiceInfoResponse xmlns=""http://tempuri.org/WSEServer/Service1""><GetAllServiceInfoResult>" &
            X(CStr(_data("serviceName")) & " " & CStr(_data("version"))) &
            "</GetAllServiceInfoResult></GetAllServiceInfoResponse></soap:Body></soap:Envelope>"
    End Function

    Private Shared Function X(value As Object) As String
        Return SecurityElement.Escape(If(value?.ToString(), ""))
    End Function
End Class
