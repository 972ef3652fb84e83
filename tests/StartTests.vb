' The start as the host runs it: the host's part (stubs/HostStart) creates 009's PluginHost by its
' ProgID over a freshly seeded host database (stubs/HostStart/Seed.sql); PluginHost loads 010.
Imports System.IO
Imports Eltelix.PIA.RE7.BBInterfaces
Imports HostStart
Imports Xunit

''' <summary>
''' The tests drive the plug-in through the host's Program. Each test that loads the plug-in starts
''' with Start and ends with Unload after its asserts, so a failing assert skips the unload.
''' </summary>
Public Class StartTests
    ''' <summary>
    ''' The panel-click test finds the constituents panel in the dashboard by this value in its guid
    ''' attribute.
    ''' </summary>
    Private Const ConstituentsGuid As String = "DCEAFCC7-0290-488e-A194-953DE66D6AAB"

    ''' <summary>
    ''' Runs once before the first test of the class touches the plug-in, so the settings are
    ''' already in place when Start loads it.
    ''' </summary>
    Shared Sub New()
        ' 009's settings from this config, the start's (Tests.vbproj): Mono reads a library's application
        ' settings only from the entry assembly's config, and the tests' app domain has no entry assembly.
        Dim settings = CType(GetType(LuminateOnlineREPlugin.VersionManager).Assembly.GetType("My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        ' Each setting element's name attribute and its value child are copied by name into the
        ' plug-in's default settings object.
        For Each setting In XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile).Descendants("My.MySettings").Elements("setting")
            settings(setting.@name) = setting.<value>.Value
        Next
    End Sub

    Private Shared Function Start(userName As String) As IBBPlugIn
        ' A new GUID-named file on every call, so no test reads a database another test left
        ' behind.
        Program.OpenHostDatabase(Path.Combine(Path.GetTempPath(), "StartTests_" & Guid.NewGuid().ToString("N") & ".db"))
        Program.StartOnlineService()
        Return Program.LoadPlugin(userName)
    End Function

    Private Shared Sub Unload(plugin As IBBPlugIn)
        ' The plug-in is asked to unload first and then closed down.
        plugin.OnQueryUnload(False, True)
        plugin.OnClosedown()
    End Sub

    ''' <summary>Clicks the element and returns the dialogs it opened (each closed again at once).</summary>
    Private Shared Function ClickAndCloseDialogs(element As mshtml.IHTMLElement) As List(Of String)
        Dim opened As New List(Of String)
        ' element.click() does not return while a modal dialog runs its own message loop. The
        ' timer ticks inside that loop every 300 ms, records each modal form's type name and
        ' closes it, which lets the click return.
        Using timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick, Sub()
                                       ' ToList copies the forms first, because closing one
                                       ' changes Application.OpenForms while the loop runs over
                                       ' it.
                                       For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                           opened.Add(dialog.GetType().Name)
                                           dialog.Close()
                                       Next
                                   End Sub
            timer.Start()
            element.click()
        End Using
        Return opened
    End Function

    <Fact>
    Public Sub Dashboard_ShowsThreePanelsWithTheCountsLeftAfterCleanup()
        Dim plugin = Start("Supervisor")
        Dim doc = Program.LoadDocument(plugin)

        ' Blocks directly under the TransactionDashboard element are the panels. Each panel's text
        ' is split into lines, and the count, where a panel has one, is its last line.
        Dim panels = HostWindow.Blocks(doc).Where(Function(e) e.parentElement.id = "TransactionDashboard").Select(Function(e) e.innerText.Split(ControlChars.Lf)).ToList()
        Assert.Equal(3, panels.Count)
        Assert.Equal("3", panels(0).Last())      ' three pending constituent updates
        Assert.Equal("2", panels(1).Last())      ' three gifts seeded, the older copy of G-5001 soft-deleted
        Assert.Single(panels(2))                 ' options: no count
        ' Ordered by ID, so the older copy comes first; expected is True (soft-deleted) and then
        ' False.
        Dim deleted = HostDatabase.Database.Current.Query("SELECT IsDeleted FROM LuminateTransaction WHERE LuminateGiftID = @p0 ORDER BY ID", "G-5001").Rows.Cast(Of DataRow)().Select(Function(r) CBool(r(0)))
        Assert.Equal({True, False}, deleted)
        Unload(plugin)
    End Sub

    <Fact>
    Public Sub PanelClicks_OpenOptionsAndConstituentUpdates()
        Dim plugin = Start("Supervisor")
        Dim doc = Program.LoadDocument(plugin)

        ' Each click must open its form modally. ClickAndCloseDialogs closes it again so the test
        ' can go on to the next click.
        Assert.Contains("frm_Options", ClickAndCloseDialogs(doc.getElementById("OptionsLink")))
        Dim constituents = doc.all.First(Function(e) CStr(e.getAttribute("guid")) = ConstituentsGuid)
        Assert.Contains("frm_Transaction_Main", ClickAndCloseDialogs(constituents))
        Unload(plugin)
    End Sub

    <Fact>
    Public Sub Automation_ProcessesTheSeededUpdatesAndGiftsThroughThePluginLoaderWithoutUi()
        Dim dbPath As String = Path.Combine(Path.GetTempPath(), "StartTests_" & Guid.NewGuid().ToString("N") & ".db")
        ' Console output is captured so the automation's printed report can be compared. The
        ' Finally restores the real writer even if Main throws.
        Dim out = Console.Out, printed As New StringWriter()
        Console.SetOut(printed)
        Try
            ' Both runs use the same dbPath, so the gift run works on the database the constituent
            ' run left.
            Program.Main({"--db", dbPath, "--automate", "Constituent"})
            Program.Main({"--db", dbPath, "--automate", "Gift"})
        Finally
            Console.SetOut(out)
        End Try
        Assert.Equal({"Constituent before: All 3, Linked 2, Matched 0, Unmatched 1", "ProcessBulkTransactions: True", "Constituent after: All 0, Linked 0, Matched 0, Unmatched 0",
                      "Gift before: All 2, Linked 0, Matched 0, Unmatched 0", "ProcessBulkTransactions: True", "Gift after: All 0, Linked 0, Matched 0, Unmatched 0"},
                     printed.ToString().Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) Not l.StartsWith("Front-end item")))
        Dim db = HostDatabase.Database.Current
        ' Ann Smith's new last name, and Mary Major (online 1004, no host record) created and linked.
        Assert.Equal("Smith-Jones", db.Scalar("SELECT LAST_NAME FROM RECORDS WHERE ID = 3"))
        Assert.Equal("1004", db.Scalar("SELECT L.LuminateID FROM LuminateRecord L JOIN RECORDS R ON R.ID = L.RecordID WHERE R.LAST_NAME = 'Major'"))
        ' The two gifts (25.00 each) in one batch.
        Assert.Equal({2D, 50D}, db.Query("SELECT PROJECTED_ITEM_QTY, PROJECTED_TOTAL_AMOUNT FROM BATCHHEADER").Rows(0).ItemArray.Select(Function(v) CDec(v)))
    End Sub

    <Fact>
    Public Sub UserWithoutPluginRight_GetsTheRefusal()
        Dim plugin = Start("Clerk")

        ' The refusal comes when the document loads, not at Start, so Start succeeds for the Clerk
        ' and Unload still runs.
        Dim ex = Assert.Throws(Of ApplicationException)(Sub() Program.LoadDocument(plugin))
        Assert.Contains("security access rights", ex.Message)
        Unload(plugin)
    End Sub

    <Fact>
    Public Sub NewerVersionOnTheUpdateService_IsDownloadedUnpackedAndReported()
        Dim plugin = Start("Supervisor")
        Dim baseDir As String = AppDomain.CurrentDomain.BaseDirectory
        ' A fresh directory holds the update zip and an edited copy of the service data that
        ' points at it.
        Dim serviceDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "StartTests_" & Guid.NewGuid().ToString("N"))).FullName
        Dim zip As New ICSharpCode.SharpZipLib.Zip.FastZip()
        ' The regex filter puts only LuminateOnlineREPluginUI.dll from the test directory into
        ' update.zip, without recursing into subfolders.
        zip.CreateZip(Path.Combine(serviceDir, "update.zip"), baseDir, False, "[\\/]LuminateOnlineREPluginUI\.dll$")
        Dim data = Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(Path.Combine(baseDir, "OnlineService.json")))
        data("update")("version") = "7.0.2"
        data("update")("zip") = "update.zip"
        File.WriteAllText(Path.Combine(serviceDir, "data.json"), data.ToString())
        Dim versionsDir As String = Path.Combine(baseDir, "versions")
        ' The service that Start opened is stopped and started again on the edited data file,
        ' which offers version 7.0.2.
        Program.OnlineServer?.Stop()
        Program.StartOnlineService(Path.Combine(serviceDir, "data.json"))
        Try
            ' What PluginHost.onLoad runs before it loads the plug-in; OK tells it an update was installed.
            Using form As New LuminateOnlineREPlugin.ProgressForm(New LuminateOnlineREPlugin.VersionManager(Program.ShellHost.SessionContext))
                Assert.Equal(DialogResult.OK, form.ShowDialog())
            End Using
            ' Single() requires exactly one directory named 7.0.2_* under versions.
            Dim unpacked = Directory.GetDirectories(versionsDir, "7.0.2_*").Single()
            Assert.True(File.Exists(Path.Combine(unpacked, "LuminateOnlineREPluginUI.dll")))
            ' The restarted start runs what PluginLoader picks there: it loads no plug-in assembly of its own.
            Assert.DoesNotContain("LuminateOnlineREPluginUI", GetType(Program).Assembly.GetReferencedAssemblies().Select(Function(a) a.Name))
        Finally
            ' OnlineServer is cleared and the versions directory deleted, so a later test neither
            ' reuses this service nor finds the unpacked update.
            Program.OnlineServer.Stop()
            Program.OnlineServer = Nothing
            If Directory.Exists(versionsDir) Then Directory.Delete(versionsDir, True)
            Unload(plugin)
        End Try
    End Sub
End Class
