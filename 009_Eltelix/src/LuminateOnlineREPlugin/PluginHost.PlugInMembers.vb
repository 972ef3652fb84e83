' Exposes a COM-visible plugin that the host shell, its plugin-info query and its macro engine all
' call into, and hands most work to a separately loaded console object. Initialization stores the
' session context and caches whether the current user has plugin rights, and the load and init
' entry points check that cached flag before touching the console. On load it runs a version
' update dialog and, if an update was applied, closes and relaunches the host instead of loading
' the document. During constituent merges it loads a merge helper, decides whether the merge must
' also happen in the online system, and keeps that helper alive between the before and after
' events through shared fields. CloseDown releases the console, the merge helper and the session
' context, in that order.
Imports System.Windows.Forms
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData
Imports LuminatePluginBase

Namespace LuminateOnlineREPlugin
<Microsoft.VisualBasic.ComClass("7C6EC89B-B026-434C-A397-938DF0818F37", "08288BD7-6BAD-4667-9FF7-DF1D9B687FBF", "9A971418-3A14-4416-A696-0A1F0EAC18BD")> <System.CLSCompliant(False)> Partial Public Class PluginHost
    Implements IBBPlugIn
    Implements IBBPluginEx
    Implements IBBPlugInInfo
    Implements Eltelix.PIA.RE7.REVBAMT.IBBMacroClass

#Region "Local Members"
    ''' <summary>
    ''' Lazily created console. It stays Nothing until Console or ConsolePlugin loads it with a
    ''' session context, and it is reset to Nothing whenever it is closed so that the next access
    ''' loads a new one.
    ''' </summary>
    Private _console As IBBLuminatePluginMain
    ''' <summary>
    ''' Merge helper, created for each merge in MergeConstituents_BeforeMergeRecord2 and kept past
    ''' that event only when the from constituent is linked.
    ''' </summary>
    Private _merge As IBBLuminateMerge
    ''' <summary>
    ''' Session context, set by InitLocalVariables or OnConnection. Without it the console cannot be
    ''' loaded and Console returns Nothing.
    ''' </summary>
    Private _sc As IBBSessionContext
    Private Const _headerImage = "LuminateOnlineHeader.jpg"
    Private Const _pluginDescription = "Luminate Online integration plugin"
    ''' <summary>
    ''' Stays False until InitLocalVariables runs, so before that onLoad throws and OnInit and Init
    ''' skip the console.
    ''' </summary>
    Private _validForSystem As Boolean = False
    ''' <summary>
    ''' Holds the deleteConstit flag from the most recent before-merge event.
    ''' </summary>
    Private _deleteFromRE As Boolean = True
    'values for custom front end
    Private _numberCustomItems As Integer = 1
    ''' <summary>
    ''' Number of custom front-end items that others had already registered when UseCustomFrontEnd
    ''' ran; used to map the host's item numbers onto this plugin's 1-based numbers.
    ''' </summary>
    Private _startItemOffset As Integer
    ''' <summary>
    ''' Carries the decision on whether the online merge is needed out of the before-merge event;
    ''' reset to False at the start of each one.
    ''' </summary>
    Private _merge_doMergeInLO As Boolean
#End Region

#Region "Luminate Online Loader"

    ''' <summary>
    ''' Loads the console only on first access and only when a session context exists; otherwise it
    ''' returns Nothing, which callers such as DocumentName test for.
    ''' </summary>
    Private ReadOnly Property Console() As IBBLuminatePluginMain
        Get

            If _console Is Nothing AndAlso Not _sc Is Nothing Then
                Dim pl As PluginLoader = New PluginLoader
                _console = pl.LoadPlugin(_sc)
                pl = Nothing
            End If

            Return _console
        End Get
    End Property
    ''' <summary>
    ''' Unlike Console, this reloads whenever a session context is present, replacing any existing
    ''' console. Any load failure is rethrown as a generic out-of-date message.
    ''' </summary>
    Private ReadOnly Property ConsolePlugin() As IBBLuminatePluginMain
        Get
            Try


                If _console Is Nothing AndAlso Not _sc Is Nothing Then
                    Dim pl As PluginLoader = New PluginLoader
                    _console = pl.LoadPlugin(_sc)
                    pl = Nothing
                ElseIf Not _console Is Nothing AndAlso Not _sc Is Nothing Then
                    Dim pl As PluginLoader = New PluginLoader
                    _console = pl.LoadPlugin(_sc)
                    pl = Nothing
                End If
            Catch ex As Exception
                Throw New System.Exception("Some of your installation files seem to be out of date, please update.")
            End Try

            Return _console
        End Get
    End Property

#End Region


#Region "Setup Console Declares"
    ReadOnly Property DocumentName() As String Implements IBBPlugInInfo.DocumentName
        Get
            If Not Console Is Nothing Then
                Return Console.DocumentName
            Else
                Return ""
            End If
        End Get
    End Property
    ReadOnly Property DocumentType() As REShellDocumentTypes Implements IBBPlugInInfo.DocumentType
        Get
            Return REShellDocumentTypes.REDocTypeGIFT
        End Get
    End Property
    ReadOnly Property HeaderCaption() As String Implements IBBPlugInInfo.HeaderCaption
        Get
            Return "Luminate Online"
        End Get
    End Property
    ReadOnly Property HeaderImage() As String Implements IBBPlugInInfo.HeaderImage
        Get
            ' CodeBase is a URI, so it goes through Uri.LocalPath to get a file path; the header
            ' image is looked up beside the plugin assembly.
            Dim uri As System.Uri = New System.Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
            Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(uri.LocalPath), _headerImage)
        End Get
    End Property
    ''' <summary>
    ''' Closes the field directly rather than through Console, so no console is loaded just to be
    ''' closed, then CloseDown clears all state.
    ''' </summary>
    Public Sub OnClosedown() Implements IBBPlugIn.OnClosedown
        If Not _console Is Nothing Then
            _console.CloseDown(False)
        End If
        CloseDown()
    End Sub
    'Configures and loads the LuCommittedWindow
    Public Sub OnInit(ByRef oREHost As Eltelix.PIA.RE7.BBInterfaces.IBBShellHost) Implements Eltelix.PIA.RE7.BBInterfaces.IBBPlugIn.OnInit

        ' Must run first: it stores the context and computes rights, and loading the console is a
        ' side effect of that.
        InitLocalVariables(oREHost.SessionContext)

        If ValidForSystem() Then
            Console.OnInit(oREHost)
        End If

    End Sub

    ''' <summary>
    ''' The console used for the version check is closed before the update dialog. If the dialog
    ''' returns OK, the host is closed and relaunched and the document is not loaded; otherwise the
    ''' Console property loads a fresh console, because _console was cleared.
    ''' </summary>
    Public Sub onLoad(ByRef oDoc As Object) Implements Eltelix.PIA.RE7.BBInterfaces.IBBPlugIn.onLoad
        If ValidForSystem() Then

            'close this for the logic, as this plugin object is not needed anymore, as the version check has been passed
            'but we will need to close it before dispatching load
            _console.CloseDown(False)
            _console = Nothing

            Dim vm As VersionManager = New VersionManager(_sc)
            Using pf As ProgressForm = New ProgressForm(vm)
                Dim dr As DialogResult = pf.ShowDialog()


                If dr = DialogResult.OK Then
                    MsgBox("The Raiser's Edge and Luminate Online integration has been updated. The Raiser's Edge will now restart to complete the process.", MsgBoxStyle.OkOnly, _sc.MsgBoxCaption)

                    ShutdownRE()

                    RestartRE()
                    Return
                End If
            End Using
            Console.Load(oDoc)

        Else
            Throw New System.ApplicationException("You do not have security access rights to access the Luminate Online interface")
        End If
    End Sub

    ''' <summary>
    ''' Compares Windows session IDs, not process IDs, so only host instances in the current logon
    ''' session are asked to close. Errors are swallowed so that one failing process does not stop
    ''' the loop.
    ''' </summary>
    Private Shared Sub ShutdownRE()
        Dim processID As Integer = Process.GetCurrentProcess().SessionId

        For Each runningProcess As Process In Process.GetProcessesByName("RE7")
            If runningProcess.SessionId = processID Then
                Try
                    runningProcess.CloseMainWindow()
                Catch ex As Exception

                End Try
            End If
        Next


    End Sub

    ''' <summary>
    ''' Starts a new instance from the current executable path right after ShutdownRE, without
    ''' waiting for the old processes to exit.
    ''' </summary>
    Private Shared Sub RestartRE()
        Dim path As String = Application.ExecutablePath
        Process.Start(path)

    End Sub

    ''' <summary>
    ''' Always allows the unload, after releasing everything.
    ''' </summary>
    Public Sub OnQueryUnload(ByRef bCancel As Boolean, ByVal bShellIsUnloading As Boolean) Implements IBBPlugIn.OnQueryUnload
        CloseDown()
        bCancel = False
    End Sub
    Public Function PluginDescription() As String Implements Eltelix.PIA.RE7.BBInterfaces.IBBPlugIn.PluginDescription
        Return _pluginDescription
    End Function
    Public Function PluginName() As String Implements Eltelix.PIA.RE7.BBInterfaces.IBBPlugIn.PluginName
        Return "Luminate Online"
    End Function
    ''' <summary>
    ''' Used when the host queries the plugin without loading it; it only stores the context and
    ''' computes rights.
    ''' </summary>
    Public Sub OnInitWithoutIntentToLoad(ByRef oREHost As Eltelix.PIA.RE7.BBInterfaces.IBBShellHost) Implements Eltelix.PIA.RE7.BBInterfaces.IBBPlugIn.OnInitWithoutIntentToLoad, IBBPluginEx.OnInitWithoutIntentToLoad

        InitLocalVariables(oREHost.SessionContext)

    End Sub

    ''' <summary>
    ''' _sc is cleared last, so after this call Console cannot lazily reload until a context is
    ''' supplied again.
    ''' </summary>
    Public Sub CloseDown() Implements IBBPlugInInfo.CloseDown

        If Not _console Is Nothing Then
            _console.CloseDown(False)
            _console = Nothing
        End If

        If Not _merge Is Nothing Then
            _merge.Closedown()
            _merge = Nothing
        End If
        _sc = Nothing

    End Sub

    Public Sub Init(ByRef oSC As Eltelix.PIA.RE7.BBInterfaces.IBBSessionContext) Implements Eltelix.PIA.RE7.BBInterfaces.IBBPlugInInfo.Init
        ' Uses the flag cached by an earlier InitLocalVariables, not oSC.
        If ValidForSystem() Then
            Console.OnPluginInfoInit(oSC)
        End If

    End Sub
    Public Function ValidForSystem() As Boolean Implements Eltelix.PIA.RE7.BBInterfaces.IBBPlugInInfo.ValidForSystem
        Return _validForSystem
    End Function

    Public Sub Authenticate(ByRef sSerialNumber As String, ByRef sThirdPartyName As String) Implements Eltelix.PIA.RE7.REVBAMT._IBBMacroClass.Authenticate
        ' Both out parameters receive the same string from Authentication.
        sSerialNumber = Authentication()
        sThirdPartyName = Authentication()
    End Sub

    ''' <summary>
    ''' Stores only the session context and does not recompute rights, so _validForSystem keeps its
    ''' previous value. Any exception is swallowed and leaves _sc unchanged.
    ''' </summary>
    Public Sub OnConnection(ByVal Application As Eltelix.PIA.RE7.REVBAMT.REApplicationMT) Implements Eltelix.PIA.RE7.REVBAMT._IBBMacroClass.OnConnection
        Try
            'Init Session Context so the plugin has SecurityAccess

            _sc = Application.SessionContext

        Catch ex As Exception

        End Try
    End Sub
    Public Sub OnDisconnection() Implements Eltelix.PIA.RE7.REVBAMT._IBBMacroClass.OnDisconnection
        CloseDown()
    End Sub
    ''' <summary>
    ''' Returns a fixed string built at runtime from two character arrays, with the second array
    ''' reversed before it is appended.
    ''' </summary>
    Private Function Authentication() As String
        Dim dDiaro() As Char = {"Y"c, "E"c, "K"c}
        Dim dEstoy() As Char = {"A"c, "U"c, "T"c, "H"c, "_"c}
        Return New String(dEstoy) & StrReverse(New String(dDiaro))
    End Function

#End Region


#Region "Custom Front End"
    Public Sub CustomizeFrontEnd_CustomFrontEndItem(ByVal customItem As Integer, ByRef pluginProgId As String, ByRef reserved As Object) Implements IBBPlugIn.CustomizeFrontEnd_CustomFrontEndItem

        ' Maps the host's global item number to a local one. Example: with an offset of 3, host
        ' item 4 becomes 1 and sets the ProgId, item 3 becomes 0 and item 5 becomes 2, and both of
        ' those are ignored.
        customItem -= _startItemOffset
        If (customItem <= 0 OrElse customItem > _numberCustomItems) Then
            Exit Sub
        End If

        'Handle item here.
        Select Case customItem

            Case 1
                pluginProgId = "LuminateOnlineREPlugin.PluginHost"

        End Select

    End Sub

    ''' <summary>
    ''' On entry numCustomItems is the count registered so far. It is saved as the offset and then
    ''' raised by this plugin's count, for example from 3 to 4.
    ''' </summary>
    Public Sub CustomizeFrontEnd_UseCustomFrontEnd(ByRef useCustomFrontEnd As Boolean, ByRef replaceFrontEnd As Boolean, ByRef numCustomItems As Integer) Implements IBBPlugIn.CustomizeFrontEnd_UseCustomFrontEnd

        'Use same value if using a v3 PIA.
        _startItemOffset = numCustomItems

        useCustomFrontEnd = True
        numCustomItems += _numberCustomItems

    End Sub

#End Region

#Region "Merge"

    'this code will not be called when versions of the merge plugin and RE 7.93 (and higher) are used
    Private supportsBeforeMergeRecord2 As Boolean
    ''' <summary>
    ''' Set by the newer after-merge event so the older one can return early once the host is known
    ''' to call the newer one.
    ''' </summary>
    Private supportsAfterMergeRecord2 As Boolean

    <Obsolete("changeset 453264, on 3/19/2013, use the MergeConstituent_BeforeMergeRecord2 instead")>
    Public Sub MergeConstituents_BeforeMergeRecord(ByRef recordFrom As CRecord, ByRef recordTo As CRecord, ByRef deleteConstit As Boolean, ByRef cancelled As Boolean)
        ' Forwards only while the newer event has not been seen, so a host that raises both events
        ' does not run the merge logic twice.
        If Not supportsBeforeMergeRecord2 Then
            'the criteria support is not needed here
            MergeConstituents_BeforeMergeRecord2(recordFrom, recordTo, deleteConstit, cancelled, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Decides per merge whether the online system must merge too. If exactly one side is linked,
    ''' it cancels and flags the unlinked record. If both are linked and the criteria require it, it
    ''' prepares the online merge before the host merge starts. Otherwise it tears the helper down
    ''' unless the from side is linked.
    ''' </summary>
    Public Sub MergeConstituents_BeforeMergeRecord2(ByRef recordFrom As CRecord, ByRef recordTo As CRecord, ByRef deleteConstit As Boolean, ByRef cancelled As Boolean, ByRef criteria As Object) Implements IBBPlugIn.MergeConstituents_BeforeMergeRecord2

        _deleteFromRE = deleteConstit

        Try

            supportsBeforeMergeRecord2 = True

            'Antipattern: Using a field just to store a temporary value through multiple events. Either remove the field, remove the event handler 
            'or remove valueable behavior from the event. Either way, this field should be removed and the corresponding event.
            _merge_doMergeInLO = False

            ' Without a session context no rights check is possible, so the host merge goes ahead
            ' with cancelled untouched.
            If (_sc Is Nothing) Then
                Exit Sub
            End If


            ' The context and registry root are captured before ConsolePlugin replaces the
            ' console, and are then handed to the merge helper.
            Dim tempSC As IBBSessionContext = _sc
            Dim regRoot As String = _sc.RegRoot


            If ConsolePlugin.CurrentUserHasPluginRights(False) Then


                ' A helper left over from an earlier merge is released before a new one is loaded.
                If Not _merge Is Nothing Then
                    _merge.Closedown()
                    _merge = Nothing
                End If

                ' Lets pending UI messages be processed before the potentially slow helper load.
                Application.DoEvents()

                Dim fromConstituentCancelled As Boolean
                Dim pl As PluginLoader = New PluginLoader
                _merge = pl.LoadMerge(Console, recordFrom, recordTo)




                _merge.Context = tempSC
                _merge.RegRoot = regRoot


                'Setup Merge and Show Progress



                fromConstituentCancelled = False


                ' Xor is True only when exactly one side is linked; when both or neither are
                ' linked, the code continues without cancelling.
                If _merge.FromConstituentIsLinked Xor _merge.ToConstituentIsLinked Then
                    'one of the constituent is linked with LO, ALERT 
                    cancelled = True
                    Dim msg As String
                    msg = "The merge cannot be completed, due to one of the constituent not linked with Luminate Online."
                    Dim deletebyLOId As Integer
                    Dim idsToDelete As List(Of Integer) = New List(Of Integer)()
                    ' Picks the ID of the side that is not linked.
                    deletebyLOId = If(_merge.FromConstituentIsLinked, _merge.ToConstituentID, _merge.FromConstituentID)
                    _merge.DirtyConstituent(deletebyLOId)


                    MsgBox(msg, MsgBoxStyle.Information, "Luminate Online")

                End If

                Try
                    Application.DoEvents()
                    ' Requires both sides to be linked and the criteria check to pass. An
                    ' exception here, such as a failed connection, cancels the merge.
                    _merge_doMergeInLO = _merge.FromConstituentIsLinked AndAlso _merge.ToConstituentIsLinked AndAlso _merge.CriteriaRequiresMergeInLO(criteria, deleteConstit)
                    If fromConstituentCancelled Then
                        cancelled = True
                    End If

                Catch ex As Exception
                    cancelled = True

                    Dim errorMessage As String

                    errorMessage = "Connection to Luminate Online could not be established. The merge will be canceled. If the problem persists, contact your system administrator."

                    MsgBox(errorMessage & vbCrLf & ex.Message, MsgBoxStyle.Information, "Luminate Online")

                End Try

                If (Not cancelled) AndAlso (_merge_doMergeInLO) Then

                    Application.DoEvents()

                    'PREPARE FOR MERGE HAS TO BE CALLED BEFORE THE RE MERGE STARTS
                    cancelled = Not _merge.PrepareForMerge()

                    ' If preparation fails, the helper and the console are both shut down.
                    If (cancelled) Then
                        _merge.Closedown()
                        _merge = Nothing
                        Console.CloseDown(True)
                        _console = Nothing
                    End If

                Else

                    'we will need to kill it only if the merge is canceled
                    'otherwise we will let it go so it can handle LO_ID transfering in OnDataWindowSave event
                    If _merge.FromConstituentIsLinked Then
                    Else
                        ' When the from side is not linked, the helper and the console are closed
                        ' and cleared.
                        _merge.Closedown()
                        _merge = Nothing
                        Console.CloseDown(True)
                        _console = Nothing

                    End If
                End If

            Else

                ' The user lacks plugin rights, so only the console is closed and the host merge
                ' proceeds without online involvement.
                Console.CloseDown(True)
                _console = Nothing

            End If

        Catch ex As Exception

            Dim errorMessage As String = "There was a problem merging in Luminate Online, the merge will be canceled. "
            MsgBox(errorMessage & vbCrLf & ex.Message, MsgBoxStyle.Information, "Luminate Online")

            ' Any unexpected failure cancels the host merge.
            cancelled = True

        End Try

    End Sub

    ''' <summary>
    ''' Marks the newer event as supported, then runs AfterMerge. An LOMergeException cancels
    ''' without a message; any other exception is shown and then cancels.
    ''' </summary>
    Public Sub MergeConstituents_AfterMergeRecord2(ByRef recordTo As CRecord, ByRef recordFrom As CRecord, ByRef mbCanceled As Boolean) Implements IBBPlugIn.MergeConstituents_AfterMergeRecord2
        supportsAfterMergeRecord2 = True

        Dim afterMergeResults As Boolean
        Try
            If Not _merge Is Nothing Then
                If afterMergeResults Then
                    mbCanceled = True
                End If
            End If
            AfterMerge(recordTo, recordFrom)
        Catch ex As LOMergeException
            mbCanceled = True
        Catch ex As Exception
            MsgBox("The merge failed while trying to merge in Luminate Online for the following reason: " & ex.Message)
            mbCanceled = True
        End Try

    End Sub

    <Obsolete("As of RE 7.94 (January 2015), RE will use the MergeConstituent_AfterMergeRecord2 instead")>
    Public Sub MergeConstituents_AfterMergeRecord(ByRef recordTo As CRecord, ByRef recordFrom As CRecord) Implements IBBPlugIn.MergeConstituents_AfterMergeRecord
        ' Returns early once the newer event has been seen, so AfterMerge runs only once per
        ' merge.
        If supportsAfterMergeRecord2 Then
            Return
        End If
        Dim afterMergeResults As Boolean
        ' This event has no cancel parameter, so failures can only be ignored or shown.
        Try

            AfterMerge(recordTo, recordFrom)

            If Not _merge Is Nothing Then
                If afterMergeResults Then
                End If
            End If



        Catch ex As LOMergeException

        Catch ex As Exception
            MsgBox("There was an error running the merge in Luminate Online: " & ex.Message)
        End Try

    End Sub
#End Region

    Private Sub InitLocalVariables(sc As IBBSessionContext)
        Me._sc = sc
        ' Rights are checked with True, and reading Console here loads the console as a side
        ' effect.
        _validForSystem = Me.Console.CurrentUserHasPluginRights(True)
    End Sub
End Class
End Namespace
