Imports System.IO
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.UI
Imports CustomServiceStandIn
Imports RalsaTec
Imports RalsaTec.CustomServiceMethods
Imports RalsaTec.ServerControls
Imports RalsaTec.Utility
Imports Xunit

''' <summary>A part's stored content, for the XML round trip.</summary>
Public Class PartContent
    ''' <summary>
    ''' Public fields that the XML round trip writes and reads back.
    ''' </summary>
    Public Heading As String
    Public PageId As Integer
End Class

''' <summary>A custom web-service method that the stand-in service dispatches to.</summary>
<CustomServiceMethod("test-module:sum-class:sum-method")>
Public Class SumMethod
    Inherits CustomMethodBase
    Public Overrides Function GetResponse(sender As Eltelix.NetCommunity.WebService.Interfaces.IRequestSender, args As Object) As Object
        ' The arguments must be an Integer array. For example, {2, 3, 4} returns 9, which is the
        ' value the custom method test expects from CallMethod.
        Return CType(args, Integer()).Sum()
    End Function
End Class

Public Class Library003Tests
    <Fact>
    Public Sub QueryPickerRendersItsHtml()
        ' This app domain becomes an ASP.NET application (the values an ASP.NET host sets).
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".hostingVirtualPath", "/")
        AppDomain.CurrentDomain.SetData(".hostingInstallDir", Path.GetDirectoryName(GetType(Object).Assembly.Location))
        ' The worker request writes the page's response into this writer, and the assertions read
        ' it after the flush.
        Dim html As New StringWriter
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("page.aspx", "", html))
        ' The current context is cleared in Finally, so a failed render leaves no HttpContext
        ' behind for other tests.
        Try
            Dim page As New Page With {.AppRelativeVirtualPath = "~/page.aspx"}
            Dim form As New HtmlControls.HtmlForm With {.ID = "f"}
            page.Controls.Add(form)
            ' The query name holds an ampersand so the output shows whether it is HTML-encoded
            ' (&amp;). The remove button's display:inline style is checked with CanDelete set to
            ' True.
            form.Controls.Add(New QueryPicker With {.ID = "qp", .QueryId = 7, .QueryName = "Donors & friends", .CanDelete = True})
            ' ProcessRequest runs the page's life cycle into the worker request. Flush then moves
            ' the buffered response into the StringWriter.
            page.ProcessRequest(HttpContext.Current)
            HttpContext.Current.Response.Flush()
        Finally
            HttpContext.Current = Nothing
        End Try
        ' The child IDs carry the picker's ID qp as a prefix, and QueryId 7 ends up in the hidden
        ' field's value.
        Assert.Contains("<span id=""qp_queryLink""", html.ToString())
        Assert.Contains(">Donors &amp; friends</span>", html.ToString())
        Assert.Contains("id=""qp_txtQueryId"" type=""hidden"" value=""7""", html.ToString())
        Assert.Contains("id=""qp_btnRemove"" class=""CommandButton"" style=""display:inline;""", html.ToString())
    End Sub

    <Fact>
    Public Sub XmlRoundTripsAndGivesNothingForBadXml()
        Dim xml = SharedUtilities.XMLSerializeObject(New PartContent With {.Heading = "Welcome", .PageId = 12})
        Dim back = CType(SharedUtilities.XMLDeserializeObject(xml, GetType(PartContent)), PartContent)
        Assert.Equal("Welcome", back.Heading)
        Assert.Equal(12, back.PageId)
        ' Truncated XML gives Nothing instead of an exception.
        Assert.Null(SharedUtilities.XMLDeserializeObject("<PartContent><Heading>", GetType(PartContent)))
    End Sub

    <Fact>
    Public Sub LoadsACustomTypeFromTheBinFolder()
        ' A found type is the same Type object the test already references. An unknown name gives
        ' Nothing.
        Assert.Same(GetType(SharedUtilities), SharedUtilities.GetCustomType("RalsaTec", "RalsaTec.Utility.SharedUtilities", True, True))
        Assert.Null(SharedUtilities.GetCustomType("RalsaTec", "RalsaTec.NoSuchType", True, True))
    End Sub

    <Fact>
    Public Sub CustomMethodCallsTheServiceAndAnUnknownMethodIsRefused()
        Using service As New CustomServiceEndpoint()
            ' The service's URL goes into the shared settings that CallMethod reads. The method
            ' key matches the one on SumMethod's attribute.
            Eltelix.Web.Content.Core.Settings.CustomServiceURL = service.Url
            Assert.Equal(9, CustomMethod.CallMethod("test-module:sum-class:sum-method", New Integer() {2, 3, 4}))
            ' A key that matches no method comes back as a SoapException.
            Assert.Throws(Of Web.Services.Protocols.SoapException)(Function() CustomMethod.CallMethod("no:such:method", 1))
        End Using
    End Sub

    ''' <summary>A background service whose schedule the test asks directly.</summary>
    Private Class Schedule
        Inherits CustomServiceBase
        ''' <summary>
        ''' StartService throws StartError when it is set, which is how the failing-start case below
        ''' is produced.
        ''' </summary>
        Public Overrides ReadOnly Property Name As String = "Schedule"
        Public Overrides ReadOnly Property Interval As Integer = 3600
        Public StartError As Exception
        Public LogFolder As String = ""
        Public Overrides Sub StartService()
            If StartError IsNot Nothing Then Throw StartError
        End Sub
        Protected Overrides ReadOnly Property LogPath As String
            Get
                Return LogFolder
            End Get
        End Property
        Protected Overrides Sub Elapsed()
        End Sub
        ''' <summary>
        ''' Sets the inherited schedule option and a last run the given number of hours ago, then
        ''' returns TimeToRun's answer for those values.
        ''' </summary>
        Public Function Due(scheduleOption As eScheduleOption, hoursSinceLastRun As Integer) As Boolean
            Me.ScheduleOption = scheduleOption
            LastRunTime = Date.UtcNow.AddHours(-hoursSinceLastRun)
            Return TimeToRun()
        End Function
    End Class

    <Fact>
    Public Sub BackgroundServiceScheduleDecidesWhenToRun()
        Dim service As New Schedule()
        ' With eEvery, a run two hours ago is due and a run zero hours ago is not. eNever is not
        ' due even after 48 hours. With eDaily, the switch lies between 22 and 23 hours.
        Assert.True(service.Due(CustomServiceBase.eScheduleOption.eEvery, 2))
        Assert.False(service.Due(CustomServiceBase.eScheduleOption.eEvery, 0))
        Assert.False(service.Due(CustomServiceBase.eScheduleOption.eNever, 48))
        Assert.True(service.Due(CustomServiceBase.eScheduleOption.eDaily, 23))
        Assert.False(service.Due(CustomServiceBase.eScheduleOption.eDaily, 22))
        ' A service that fails to start says why in its log.
        Dim failing As New Schedule With {.StartError = New InvalidOperationException("no schedule table"), .LogFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))}
        failing.Start()
        Assert.Contains("no schedule table", File.ReadAllText(Directory.GetFiles(failing.LogFolder).Single()))
    End Sub
End Class
