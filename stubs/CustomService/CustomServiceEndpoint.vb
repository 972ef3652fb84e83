' Stand-in for the custom web service (SOAP namespace "Eltelix.WebService.MIVOTRA.CustomService")
' that 003's CustomService client calls. A small HttpListener on 127.0.0.1 answers CustomMethod: it
' finds the handler whose ICustomServiceHandlerAttribute carries the method GUID among the loaded
' assemblies, rebuilds the XML arguments, calls IRequestHandler.GetResponse and sends the XML reply
' back with its type names. An unknown GUID gets a SOAP fault.
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Xml
Imports System.Xml.Serialization
Imports Eltelix.NetCommunity.WebService.Interfaces

Namespace CustomServiceStandIn
    Public Class CustomServiceEndpoint
        Implements IDisposable
        Private Const Ns As String = "Eltelix.WebService.MIVOTRA.CustomService"
        Private ReadOnly _listener As New HttpListener

        ''' <summary>Listens on http://127.0.0.1:port/ (a free port when 0); Url is the service address.</summary>
        Public Sub New(Optional port As Integer = 0)
            If port = 0 Then
                Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
                probe.Start() : port = CType(probe.LocalEndpoint, IPEndPoint).Port : probe.Stop()
            End If
            Url = "http://127.0.0.1:" & port & "/customservice.asmx"
            _listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
            _listener.Start()
            Dim t As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
            t.Start()
        End Sub

        Public ReadOnly Property Url As String

        Private Sub Serve()
            While _listener.IsListening
                Dim ctx As HttpListenerContext
                Try
                    ctx = _listener.GetContext()
                Catch ex As Exception
                    Return
                End Try
                Dim reply As String, status As Integer = 200
                Try
                    Dim doc As New XmlDocument
                    doc.Load(ctx.Request.InputStream)
                    reply = Answer(doc)
                Catch ex As Exception
                    status = 500
                    reply = "<soap:Fault><faultcode>soap:Server</faultcode><faultstring>" & SecurityElement.Escape(ex.Message) & "</faultstring><detail /></soap:Fault>"
                End Try
                Dim bytes = Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><soap:Body>" & reply & "</soap:Body></soap:Envelope>")
                ctx.Response.StatusCode = status
                ctx.Response.ContentType = "text/xml; charset=utf-8"
                ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                ctx.Response.Close()
            End While
        End Sub

        Private Function Answer(doc As XmlDocument) As String
            Dim nsm As New XmlNamespaceManager(doc.NameTable)
            nsm.AddNamespace("c", Ns)
            Dim args = doc.SelectSingleNode("//c:CustomMethod/c:args", nsm)
            Dim guid = args.SelectSingleNode("c:MethodGuid", nsm).InnerText
            Dim handler = FindHandler(guid)
            If handler Is Nothing Then Throw New InvalidOperationException("No custom method is registered for " & guid)

            Dim argsValue As Object = Nothing
            Dim typeName = args.SelectSingleNode("c:MethodArgsTypeName", nsm)
            If typeName IsNot Nothing Then
                Dim argsType = Type.GetType(typeName.InnerText & ", " & args.SelectSingleNode("c:MethodArgsAssemblyName", nsm).InnerText, True)
                argsValue = New XmlSerializer(argsType).Deserialize(New StringReader(args.SelectSingleNode("c:MethodArgs", nsm).InnerText))
            End If
            Dim result = handler.GetResponse(Nothing, argsValue)

            Dim xml As New StringWriter
            If result IsNot Nothing Then Call New XmlSerializer(result.GetType()).Serialize(xml, result)
            Return "<CustomMethodResponse xmlns=""" & Ns & """><CustomMethodResult><Response xsi:type=""xsd:string"">" & SecurityElement.Escape(xml.ToString()) &
                "</Response><MethodGuid>" & SecurityElement.Escape(guid) & "</MethodGuid><ResponseAssemblyName>" & If(result Is Nothing, "", result.GetType().Assembly.GetName().Name) &
                "</ResponseAssemblyName><ResponseTypeName>" & If(result Is Nothing, "", result.GetType().FullName) & "</ResponseTypeName></CustomMethodResult></CustomMethodResponse>"
        End Function

        ''' <summary>The handler class marked with that GUID in any assembly loaded in this process.</summary>
        Private Shared Function FindHandler(guid As String) As IRequestHandler
            For Each asm In AppDomain.CurrentDomain.GetAssemblies()
                Dim types As Type()
                Try
                    types = asm.GetTypes()
                Catch ex As Exception
                    Continue For
                End Try
                For Each t In types
                    For Each a In t.GetCustomAttributes(False).OfType(Of ICustomServiceHandlerAttribute)()
                        If a.HandlerGuid = guid AndAlso GetType(IRequestHandler).IsAssignableFrom(t) Then Return CType(Activator.CreateInstance(t), IRequestHandler)
                    Next
                Next
            Next
            Return Nothing
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _listener.Close()
        End Sub
    End Class
End Namespace
