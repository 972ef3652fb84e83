' Stands in for the host program (the CRM's shell): it creates the plug-in by its ProgID, asks for
' its front-end item, hands it a shell host over the seeded host database, shows its dashboard page
' in a plain window, passes clicks and merges to it, or runs its automation, and unloads it on exit.
' Start: HostStart.exe [--user NAME] [--db PATH] [--merge FROMID TOID] [--automate Constituent|Gift]
Imports System.IO
Imports Eltelix.PIA.RE7.BBInterfaces
Imports LuminatePluginBase
Imports LuminatePluginBase.BuiltinTransactionTypeBase

Public Module Program
    Public Const PluginProgId As String = "LuminateOnlineREPlugin.PluginHost"
    ''' <summary>The port the plug-in's settings name for the online service.</summary>
    Public Const OnlineServicePort As Integer = 8471
    ''' <summary>The shell host handed to the plug-in (its session is the signed-in user's).</summary>
    Public ShellHost As IBBShellHost
    ''' <summary>The online-service stand-in this process started, if any.</summary>
    Public OnlineServer As OnlineService.Server

    <STAThread>
    Public Sub Main(args As String())
        Dim baseDir As String = AppDomain.CurrentDomain.BaseDirectory
        OpenHostDatabase(Arg(args, "--db", 1, Path.Combine(baseDir, "HostStart.db")))
        StartOnlineService()

        Dim plugin As IBBPlugIn = LoadPlugin(Arg(args, "--user", 1, "Supervisor"))
        Dim window As HostWindow = Nothing
        Dim automateType As String = Arg(args, "--automate", 1, Nothing)
        Try
            Dim doc As mshtml.HTMLDocument = LoadDocument(plugin)
            If automateType IsNot Nothing Then Automate(automateType) Else window = New HostWindow(doc, CType(plugin, IBBPlugInInfo).HeaderCaption)
            If Arg(args, "--merge", 2, Nothing) IsNot Nothing Then
                RaiseMerge(plugin, CInt(Arg(args, "--merge", 1, Nothing)), CInt(Arg(args, "--merge", 2, Nothing)))
            End If
        Catch ex As ApplicationException
            ' The host shows the plug-in's refusal in place of its page.
            If automateType IsNot Nothing Then Console.WriteLine(ex.Message) Else window = New HostWindow(Nothing, ex.Message)
        End Try
        If window IsNot Nothing Then Application.Run(window)

        Dim cancel As Boolean
        plugin.OnQueryUnload(cancel, True)
        plugin.OnClosedown()
    End Sub

    ''' <summary>Opens the host database; a new one gets the plug-in's tables (its revision
    ''' scripts) and then the seed data shipped beside this program.</summary>
    Public Sub OpenHostDatabase(dbPath As String)
        Dim isNew As Boolean = Not File.Exists(dbPath)
        HostStandIn.Host.Open(dbPath)
        If Not isNew Then Return
        For i As Integer = 0 To 155
            Dim revision = Eltelix.WebServices.Adapter.RE.LO.Revisions.GetRevision(i)
            If revision IsNot Nothing AndAlso Len(revision.Command) > 0 Then HostDatabase.Database.Current.RunScript(revision.Command)
        Next
        HostStandIn.Host.Open(dbPath, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Seed.sql"))
    End Sub

    ''' <summary>Starts the online-service stand-in (in this process, over the data file shipped
    ''' beside this program) unless one already listens on its port.</summary>
    Public Sub StartOnlineService(Optional dataFile As String = Nothing)
        Try
            Using client As New Net.Sockets.TcpClient("127.0.0.1", OnlineServicePort)
            End Using
            Return
        Catch ex As Net.Sockets.SocketException
        End Try
        OnlineServer = New OnlineService.Server()
        OnlineServer.Start(OnlineServicePort, If(dataFile, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OnlineService.json")))
    End Sub

    ''' <summary>Creates the plug-in by its ProgID, takes its front-end item and initialises it for the user.</summary>
    Public Function LoadPlugin(userName As String) As IBBPlugIn
        Dim plugin As IBBPlugIn = CType(CreateObject(PluginProgId), IBBPlugIn)
        Dim useCustom, replaceFrontEnd As Boolean, itemCount As Integer, itemProgId As String = Nothing
        plugin.CustomizeFrontEnd_UseCustomFrontEnd(useCustom, replaceFrontEnd, itemCount)
        For item As Integer = 1 To itemCount
            plugin.CustomizeFrontEnd_CustomFrontEndItem(item, itemProgId, Nothing)
        Next
        If useCustom Then Console.WriteLine("Front-end item: " & itemProgId)
        ShellHost = New HostStandIn.ShellHost(userName)
        plugin.OnInit(ShellHost)
        Return plugin
    End Function

    ''' <summary>Loads the page the plug-in names and hands it to the plug-in.</summary>
    Public Function LoadDocument(plugin As IBBPlugIn) As mshtml.HTMLDocument
        Dim doc As New mshtml.HTMLDocument()
        Dim docPath As String = CType(plugin, IBBPlugInInfo).DocumentName.Replace("\"c, Path.DirectorySeparatorChar)
        doc.write(File.ReadAllText(docPath))
        plugin.onLoad(doc)
        Return doc
    End Function

    ''' <summary>Raises the host's merge events for two records, as the merge assistant does.</summary>
    Public Function RaiseMerge(plugin As IBBPlugIn, fromId As Integer, toId As Integer) As Boolean
        Dim recordFrom As New Eltelix.PIA.RE7.ConstitData.CRecord(), recordTo As New Eltelix.PIA.RE7.ConstitData.CRecord()
        recordFrom.Init(ShellHost.SessionContext)
        recordFrom.Load(fromId)
        recordTo.Init(ShellHost.SessionContext)
        recordTo.Load(toId)
        Dim deleteConstit As Boolean = True, cancelled As Boolean
        plugin.MergeConstituents_BeforeMergeRecord2(recordFrom, recordTo, deleteConstit, cancelled, Nothing)
        ' The merged-away record is deleted before the host reports the merge done.
        If Not cancelled AndAlso deleteConstit Then recordFrom.Delete()
        If Not cancelled Then plugin.MergeConstituents_AfterMergeRecord2(recordTo, recordFrom, cancelled)
        Console.WriteLine("Merge " & fromId & " into " & toId & If(cancelled, ": cancelled", ": done"))
        Return Not cancelled
    End Function

    ''' <summary>The host's automation of one transaction type, through the plug-in that PluginLoader
    ''' loads (as PluginHost reaches it): the count of each tab, the bulk processing, its result and the
    ''' counts after it; then the plug-in is closed down. The plug-in's own members are called late, so
    ''' this program loads no plug-in assembly of its own and the version PluginLoader picks is the one that runs.</summary>
    Public Function Automate(typeName As String) As Boolean
        Dim type = CType([Enum].Parse(GetType(EBuiltinTransactionType), typeName, True), EBuiltinTransactionType)
        Dim main As IBBLuminatePluginMain = New PluginLoader().LoadPlugin(ShellHost.SessionContext)
        Dim automation As Object = main
        Dim writeCounts = Sub(label As String) Console.WriteLine(type.ToString() & " " & label & ": " & String.Join(", ",
            From tab In {EBuiltinTransactionTab.All, EBuiltinTransactionTab.Linked, EBuiltinTransactionTab.Matched, EBuiltinTransactionTab.Unmatched}
            Select tab.ToString() & " " & automation.GetTransactionCount(type, tab)))
        writeCounts("before")
        Dim result As Boolean = main.ProcessBulkTransactions(type)
        Console.WriteLine("ProcessBulkTransactions: " & result)
        writeCounts("after")
        automation.CloseDown()
        Return result
    End Function

    Private Function Arg(args As String(), name As String, offset As Integer, defaultValue As String) As String
        Dim i As Integer = Array.IndexOf(args, name)
        Return If(i >= 0 AndAlso i + offset < args.Length, args(i + offset), defaultValue)
    End Function
End Module
