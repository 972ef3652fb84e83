' Posts a fixed SOAP 1.2 GetAllServiceInfo envelope to Url, keeps the text between the result tags
' in Response, and then resolves a web service version string into Value on a background task.
' InvokeService drives the sequence: build and send the request, strip and decode the reply,
' register the version lookup through EndInvokeService, then run the registered lookups in
' ProcessInvoke. The ManualResetEvent given to the constructor is the shared completion signal. It
' is set when a lookup finishes or fails, when a lookup is skipped in client-hosted mode, or when
' InvokeService's own steps throw. The registry helpers locate a service URL separately.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml
Imports System.Threading
Imports Eltelix.PIA.RE7.BBInterfaces

Public Class WebServiceClient
    ''' <summary>
    ''' Fixed SOAP 1.2 envelope whose body calls GetAllServiceInfo, and InvokeService sends exactly
    ''' this text as the request body.
    ''' </summary>
    Private _soapEvelope As String = "<soap:Envelope xmlns:soap=""http://www.w3.org/2003/05/soap-envelope"" xmlns:ser=""http://tempuri.org/WSEServer/Service1""><soap:Header/><soap:Body><ser:GetAllServiceInfo/></soap:Body></soap:Envelope>"
    Public Url As String
    Public WebMethod As String
    Public Parameters As List(Of Parameter)
    Public ServiceType As String
    Public WCFContractName As String
    ''' <summary>
    ''' Starts empty, holds the decoded result text after a successful call, and is reset to empty
    ''' when InvokeService's Catch runs.
    ''' </summary>
    Public Response As String = String.Empty
    Private _doneEvent As ManualResetEvent
    Private _ctx As IBBSessionContext
    Private _clientHosted As Boolean

    ''' <summary>
    ''' Written by the lookup tasks in ProcessInvoke, and set to empty when a lookup fails.
    ''' </summary>
    Public Value As String

    ''' <summary>
    ''' The event is shared with the caller, which can wait on it, and clientHosted decides in
    ''' ProcessInvoke whether lookups marked hidden in hosting run.
    ''' </summary>
    Public Sub New(ByVal doneEvent As ManualResetEvent, ByVal ctx As IBBSessionContext, ByVal clientHosted As Boolean)
        _doneEvent = doneEvent
        _ctx = ctx
        _clientHosted = clientHosted
    End Sub

    ''' <summary>
    ''' Lookups keyed by label. EndInvokeService adds one entry under a fixed key, so a second
    ''' InvokeService on the same instance makes Add throw and ends in the Catch path.
    ''' </summary>
    Private _infos As New Dictionary(Of String, AboutInfo)

    Private Function CreateSoapEnvelope() As String
        Dim requestHead As String = "<" & WebMethod & " xmlns=""http://tempuri.org/WSEServer/Service1"">"
        Dim requestBody As String = String.Empty
        If Not (Parameters Is Nothing) Then
            For Each p As Parameter In Parameters
                requestBody = String.Concat(requestBody, "<" & p.Name & ">", p.Value, "</" & p.Name & ">")
            Next
        End If
        requestHead = String.Concat(requestHead, requestBody, "</", WebMethod, ">")
        With _soapEvelope
            .Insert(.IndexOf("</soap:Body>"), "<ser:GetAllServiceInfo/>")
        End With
        Return _soapEvelope
    End Function

    ''' <summary>
    ''' Reads WSEURL under the same key from LocalMachine first, and falls back to CurrentUser only
    ''' when that gives an empty string. Returns empty if neither has it.
    ''' </summary>
    Public Function WSEServicePath() As String
        Dim [error] As String = String.Empty
        Dim hive As Integer = Microsoft.Win32.RegistryHive.LocalMachine
        Dim key As String = "Software\Eltelix\Raisers Edge\7.0"
        Dim value As String = "WSEURL"
        Dim szSoapURL As String = GetRegistryValue(hive, key, value)
        If Len(szSoapURL) = 0 Then
            hive = Microsoft.Win32.RegistryHive.CurrentUser
            key = "Software\Eltelix\Raisers Edge\7.0"
            value = "WSEURL"
            szSoapURL = GetRegistryValue(hive, key, value)
        End If
        Return szSoapURL
    End Function

    ''' <summary>
    ''' Roots not listed in the Select stay LocalMachine. The method reads one value and converts it
    ''' to a string. On an exception the message goes to [error], and when nothing was read and no
    ''' error was set, [error] becomes a not-found message.
    ''' </summary>
    Friend Shared Function GetRegistryValue(ByVal hive As Microsoft.Win32.RegistryHive, ByVal key As String, ByVal value As String, Optional ByRef [error] As String = "") As String
        Dim start As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
        Dim subKey As Microsoft.Win32.RegistryKey = Nothing
        Dim retVal As String = String.Empty

        Select Case hive
            Case Microsoft.Win32.RegistryHive.ClassesRoot
                start = Microsoft.Win32.Registry.ClassesRoot
            Case Microsoft.Win32.RegistryHive.Users
                start = Microsoft.Win32.Registry.Users
            Case Microsoft.Win32.RegistryHive.PerformanceData
                start = Microsoft.Win32.Registry.PerformanceData
            Case Microsoft.Win32.RegistryHive.DynData
                start = Microsoft.Win32.Registry.PerformanceData
            Case Microsoft.Win32.RegistryHive.LocalMachine
                start = Microsoft.Win32.Registry.LocalMachine
            Case Microsoft.Win32.RegistryHive.CurrentUser
                start = Microsoft.Win32.Registry.CurrentUser
            Case Microsoft.Win32.RegistryHive.CurrentConfig
                start = Microsoft.Win32.Registry.CurrentConfig
        End Select

        Try
            ' OpenSubKey opens read-only and returns Nothing for a missing key, which leaves
            ' retVal empty.
            subKey = start.OpenSubKey(key)
            If Not subKey Is Nothing Then
                If Not subKey.GetValue(value) Is Nothing Then
                    retVal = CType(subKey.GetValue(value), String)
                End If
            End If
        Catch ex As Exception
            If Not [error] Is Nothing Then
                [error] = ex.Message
            End If
        Finally
            If Not subKey Is Nothing Then
                subKey.Close()
            End If
            If [error].Length = 0 AndAlso retVal.Length = 0 Then
                [error] = "Registry key not found"
            End If
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Turns XML character entities back into characters, because the result text is cut from raw
    ''' XML by StripResponse.
    ''' </summary>
    Private Function ReplaceSpecialChars(ByVal profileString As String) As String
        profileString = profileString.Replace("&amp;", "&")
        profileString = profileString.Replace("&gt;", ">")
        profileString = profileString.Replace("&lt;", "<")
        profileString = profileString.Replace("%", "%")
        profileString = profileString.Replace("&quot;", """")
        profileString = profileString.Replace("&apos;", "'")
        Return profileString
    End Function

    Private Function CreateWebRequest() As HttpWebRequest
        Dim _request As HttpWebRequest = CType(HttpWebRequest.Create(Url), HttpWebRequest)
        _request.Host = "service-host.example"
        _request.ContentType = "application/soap+xml;charset=UTF-8;action=""http://tempuri.org/WSEServer/Service1/GetAllServiceInfo"""
        _request.Method = "POST"

        Return _request
    End Function

    Private Function StripResponse(ByVal SoapResponse As String) As String
        Dim result As System.Text.RegularExpressions.Match
        Dim oC As System.Text.RegularExpressions.CaptureCollection
        Dim aResponse As String
        ' Non-greedy match between result tags, so for WebMethod Foo the pattern looks for
        ' <FooResult>…</FooResult>. Without Singleline, '.' stops at line breaks. When nothing
        ' matches, Item(0) throws, and InvokeService catches it.
        Dim strPattern As String = "<" & WebMethod & "Result>(?<Result>.*?)</" & WebMethod & "Result>"
        result = System.Text.RegularExpressions.Regex.Match(SoapResponse, strPattern)
        oC = result.Groups("Result").Captures
        aResponse = oC.Item(0).Value
        Return aResponse
    End Function

    Public Sub BeginInvokeService(ByVal invokeCompleted As System.AsyncCallback)

    End Sub

    ''' <summary>
    ''' One registered lookup: DisplayInHosting False hides it when clientHosted is set, and Getter
    ''' produces the text stored in Value.
    ''' </summary>
    Private Class AboutInfo
        Friend DisplayInHosting As Boolean = True
        Friend Getter As Func(Of Task(Of String))
    End Class

    ''' <summary>
    ''' Each eligible lookup runs on its own task, writes the same Value field and signals the
    ''' shared event. In client-hosted mode a hidden lookup signals at once, so waiters are not left
    ''' blocked.
    ''' </summary>
    Private Sub ProcessInvoke()
        For Each info In _infos
            If info.Value IsNot Nothing Then
                If Not _clientHosted OrElse info.Value.DisplayInHosting Then
                    Task.Factory.StartNew(
                        Async Sub()
                            Try
                                Value = Await info.Value.Getter()
                                _doneEvent.Set()
                            Catch
                                Value = ""
                                _doneEvent.Set()
                            End Try
                        End Sub
                    ).ContinueWith(
                        Sub(antecedent As Task)
                            If antecedent.Exception IsNot Nothing Then
                                Value = ""
                                _doneEvent.Set()
                            End If
                        End Sub, TaskContinuationOptions.NotOnRanToCompletion)
                Else
                    _doneEvent.Set()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The Object parameter matches the WaitCallback shape and is not read.
    ''' </summary>
    Public Sub InvokeService(ByVal threadContext As Object)

        Dim [error] As String = String.Empty
        Try

            Dim _request As HttpWebRequest = CreateWebRequest()
            ' Copies the address the default proxy reports for this URI into a new WebProxy and
            ' assigns it to the request.
            Dim prox As IWebProxy = _request.Proxy
            Dim px As New WebProxy
            Dim enc As Text.ASCIIEncoding = New System.Text.ASCIIEncoding
            Dim ProxyAddress As String
            Dim uri As Uri

            Dim bytes() As Byte = CType(enc.GetBytes(_soapEvelope), Byte())

            _request.Headers.Add("SOAPAction", "http://tempuri.org/WSEServer/Service1/GetAllServiceInfo")

            _request.ContentLength = bytes.Length

            ProxyAddress = prox.GetProxy(_request.RequestUri).ToString()
            uri = New Uri(ProxyAddress)
            px.Address = uri
            _request.Proxy = px


            Dim newStream As Stream = _request.GetRequestStream()
            newStream.Write(bytes, 0, bytes.Length)
            newStream.Close()

            Dim myResponse As HttpWebResponse = CType(_request.GetResponse(), HttpWebResponse)
            Dim responseStream As Stream = myResponse.GetResponseStream()
            Dim sr As New StreamReader(responseStream)
            Response = sr.ReadToEnd()
            sr.Close()
            myResponse.Close()

            ' Order matters: tags are matched on the raw text before entities are decoded, and
            ' only then is the version lookup registered and started.
            Response = StripResponse(Response)
            Response = ReplaceSpecialChars(Response)
            EndInvokeService()
            ProcessInvoke()

        Catch
            ' Any failure clears Response and still sets the event, so a waiting caller resumes.
            Response = ""
            _doneEvent.Set()
        End Try
    End Sub

    Protected Sub DoAsyncWork(ByVal state As Object)

    End Sub

    ''' <summary>
    ''' Registers the version lookup as hidden in client-hosted mode. It resolves the URL from the
    ''' session context, returns empty for a blank URL, and returns empty when the version is
    ''' Nothing.
    ''' </summary>
    Public Sub EndInvokeService()
        _infos.Add("Web service version", New AboutInfo With {
            .DisplayInHosting = False,
            .Getter = Async Function()
                          Dim url = Await Eltelix.WebServices.Adapter.RE.LO.Shared.GeneralInfo.GetWebServiceURLAsync(_ctx)
                          If String.IsNullOrWhiteSpace(url) Then Return ""
                          Dim ver = Await Eltelix.WebServices.Adapter.RE.LO.Shared.GeneralInfo.GetWebServiceVersionAsync(url)
                          Return If(ver?.ToString(), "")
                      End Function
        })
    End Sub

End Class

''' <summary>
''' Name and value pair that CreateSoapEnvelope writes as a &lt;Name&gt;Value&lt;/Name&gt; element.
''' </summary>
Public Class Parameter
    Public Name As String
    Public Value As String
End Class
