Imports System.IO
Imports System.Web
Imports System.Web.Hosting
Imports CustomServiceStandIn
Imports RalsaTec.CustomServiceMethods
Imports RalsaTec.Utility

''' <summary>What the example part stores as its content.</summary>
Public Class PartSettings
    ''' <summary>
    ''' Public fields, because XmlSerializer writes and reads public fields and properties.
    ''' </summary>
    Public Heading As String
    Public PageId As Integer
End Class

Module Program
    ''' <summary>
    ''' Must equal the string in OrderTotalMethod's CustomServiceMethod attribute character for
    ''' character. The endpoint matches handlers by that exact string, and any other value gets a
    ''' fault.
    ''' </summary>
    Private Const OrderTotalGuid As String = "6f1c2a10-0000-4000-8000-000000000001:6f1c2a10-0000-4000-8000-000000000002:6f1c2a10-0000-4000-8000-000000000003"

    Sub Main()
        ' This app domain is the site: an ASP.NET application rooted at this folder (the values an
        ' ASP.NET host gives its application domain).
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        AppDomain.CurrentDomain.SetData(".appPath", root)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".hostingVirtualPath", "/")
        ' The folder of the assembly that defines Object, which is the runtime's install
        ' directory.
        AppDomain.CurrentDomain.SetData(".hostingInstallDir", Path.GetDirectoryName(GetType(Object).Assembly.Location))

        Console.WriteLine("== Server controls in a page request (page link, query picker, user modal and page parts, select/edit buttons)")
        Dim html As New StringWriter
        ' The worker request writes the page's response into html, which is printed after the
        ' request.
        Dim context As New HttpContext(New SimpleWorkerRequest("page.aspx", "", html))
        ' Set for the length of the request, because code like SitePages.NavigateTo reads
        ' HttpContext.Current; it is cleared again afterwards.
        HttpContext.Current = context
        Dim page As New ExamplePage(New Dictionary(Of Integer, String) From {{12, "Home"}})
        ' ProcessRequest runs the page lifecycle, including ExamplePage.OnInit. Flush pushes the
        ' buffered output into the writer before it is read.
        page.ProcessRequest(context)
        context.Response.Flush()
        HttpContext.Current = Nothing
        Console.WriteLine(html.ToString())

        Console.WriteLine("== SharedUtilities: XML round trip of a part's content")
        Dim content As New SiteContent
        ' SaveContent serializes the object into ContentString, and GetContent below deserializes
        ' that string back into the requested type.
        content.SaveContent(New PartSettings With {.Heading = "Welcome back", .PageId = 12})
        Console.WriteLine(content.ContentString)
        Dim settings = CType(content.GetContent(GetType(PartSettings)), PartSettings)
        Console.WriteLine("  read back: " & settings.Heading & ", page " & settings.PageId)

        Console.WriteLine("== SharedUtilities: custom types from " & SharedUtilities.GetCustomFolderPath())
        Console.WriteLine("  custom method class: " & SharedUtilities.GetCustomType(GetType(CustomServiceMethodAttribute)).FullName)
        Console.WriteLine("  by name: " & SharedUtilities.GetCustomType("Lib003Custom", "Lib003Custom.OrderTotal", True).AssemblyQualifiedName)

        Console.WriteLine("== CustomMethod through the CustomService SOAP client")
        Using service As New CustomServiceEndpoint()
            ' The settings are set inside the Using block so that the client calls this listener's
            ' URL while it is running.
            Eltelix.Web.Content.Core.Settings.CustomServiceURL = service.Url
            Eltelix.Web.Content.Core.Settings.CustomServiceDBNumber = 1
            Eltelix.Web.Content.Core.Settings.CustomServiceUser = "site"
            Eltelix.Web.Content.Core.Settings.CustomServicePassword = "site-password"
            Console.WriteLine("  service at " & service.Url)
            ' The three amounts sum to 12.5 + 7.25 + 30 = 49.75, so the reply should report 3
            ' lines and a total of 49.75.
            Dim total = CustomMethod.CallMethod(OrderTotalGuid, New Decimal() {12.5D, 7.25D, 30D})
            Console.WriteLine("  " & total.GetType().FullName & ": " & total.Lines & " lines, total " & total.Total)
            Try
                ' The catch expects the service's refusal to come back as a SoapException.
                CustomMethod.CallMethod("00000000-0000-0000-0000-000000000000", "nothing")
            Catch ex As Web.Services.Protocols.SoapException
                Console.WriteLine("  unknown method refused: " & ex.Message)
            End Try
        End Using

        Console.WriteLine("== Background service schedule (the base polls every 30 s)")
        Using service As New ExampleService()
            ' The base class polls every 30 seconds, so a 45-second wait covers the first poll
            ' with room to spare. If no run happened in that time, ran is False.
            service.Start()
            Console.WriteLine("  started at " & Date.UtcNow.ToString("HH:mm:ss") & " UTC")
            Dim ran = service.Runs.WaitOne(TimeSpan.FromSeconds(45))
            Do While service.Running ' let the run that set the signal finish
                Threading.Thread.Sleep(10)
            Loop
            Console.WriteLine("  stopped: " & service.StopService() & ", ran: " & ran)
        End Using
    End Sub
End Module
