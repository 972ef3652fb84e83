Imports System.Reflection
Imports System.IO
Imports System.Runtime.InteropServices

Imports LuminatePluginBase
Imports Eltelix.PIA.RE7
Imports Eltelix.PIA.RE7.REVBAMT
Imports Eltelix.PIA.RE7.BBInterfaces

Namespace LuminateOnlineREPlugin

<Guid("7C6EC89B-B026-434C-A397-938DF0818F37"), _
ClassInterface(ClassInterfaceType.None), _
ComClass([PluginHost].ClassId, [PluginHost].InterfaceId, [PluginHost].EventsId), _
CLSCompliant(False)> _
Partial Public Class [PluginHost]
    Implements IBBPlugIn, IBBPluginEx, IBBPlugInInfo, REVBAMT.IBBMacroClass

    ' These GUIDs provide the COM identity for this class
    ' and its COM interfaces. If you change them, existing
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "7C6EC89B-B026-434C-A397-938DF0818F37"
    Public Const InterfaceId As String = "08288BD7-6BAD-4667-9FF7-DF1D9B687FBF"
    Public Const EventsId As String = "9A971418-3A14-4416-A696-0A1F0EAC18BD"

#Region "Consts"
    Private Const _pluginName As String = "Luminate Online"
    Private Const _pluginDescription As String = "Download transactions from Luminate Online into The Raiser's Edge."
    Private Const _headerCaption As String = "Luminate Online"
    Private Const _headerImage As String = "Html\LO_icon_32_7xnav.png"
#End Region

#Region "Member Variables"
    Private _sc As IBBSessionContext
    Private _merge_doMergeInLO As Boolean
    Private _validForSystem As Boolean
    Private _deleteFromRE As Boolean = True
    Private _startItemOffset As Integer
    Private _numberCustomItems As Integer = 1

    Private supportsBeforeMergeRecord2 As Boolean
    Private supportsAfterMergeRecord2 As Boolean
#End Region

#Region "_PluginHost Only: Standard methods"

    Public ReadOnly Property DocumentName() As String
        Get
            If Not Console Is Nothing Then
                Return Console.DocumentName
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property DocumentType() As REShellDocumentTypes
        Get
            Return REShellDocumentTypes.redocHTMLPage
        End Get
    End Property

    Public ReadOnly Property HeaderCaption() As String
        Get
            Return _headerCaption
        End Get
    End Property

    Public ReadOnly Property HeaderImage() As String
        Get
            ' CodeBase is a file URI, so it goes through Uri.LocalPath to get a plain path. The
            ' image then resolves against the plugin's own folder rather than the working
            ' directory.
            Dim assemblyLocation As String = System.Reflection.Assembly.GetExecutingAssembly().CodeBase
            Dim pluginLocation As String = System.IO.Path.GetDirectoryName(New Uri(assemblyLocation).LocalPath)
            Return System.IO.Path.Combine(pluginLocation, _headerImage)
        End Get
    End Property

    Public Sub OnClosedown() Implements IBBPlugIn.OnClosedown
        If Not _console Is Nothing Then
            _console.CloseDown(False)
        End If
        CloseDown()
    End Sub

    Public Sub OnInit(ByRef oREHost As IBBShellHost) Implements IBBPlugIn.OnInit
        InitLocalVariables(oREHost.SessionContext)
        If ValidForSystem() Then
            Console.OnInit(oREHost)
        End If
    End Sub

    Public Sub onLoad(ByRef oDoc As Object) Implements IBBPlugIn.onLoad

        ' The rights result is cached by InitLocalVariables, so a user without rights gets an
        ' exception here instead of the console.
        If ValidForSystem() Then
            ' The held console is closed and dropped before the update check. Console.Load below
            ' then goes through the Console getter, which loads a new instance.
            _console.CloseDown(False)
            _console = Nothing

            Dim versionManager As New VersionManager(_sc)
            Using pf As New ProgressForm(versionManager)
                ' OK means an update was installed. Return skips loading the console because the
                ' host is about to close and start again.
                If pf.ShowDialog = Windows.Forms.DialogResult.OK Then
                    MsgBox("The Raiser's Edge and Luminate Online integration has been updated. The Raiser's Edge will now restart to complete the process.", MsgBoxStyle.OkOnly, _sc.MsgBoxCaption)
                    ' Shutdown comes before restart, so the new instance starts while the old
                    ' windows are being asked to close.
                    ShutdownRE()
                    RestartRE()
                    Return
                End If
            End Using

            Console.Load(oDoc)
        Else
            Throw New ApplicationException("You do not have security access rights to access the Luminate Online interface")
        End If
    End Sub

    Private Shared Sub ShutdownRE()

        ' Only RE7 processes in the same Windows session as this one are closed. Other users'
        ' instances on a shared machine are left running.
        Dim coreSessionID As Integer = Process.GetCurrentProcess().SessionId
        Dim openREProcesses() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName("RE7")

        For Each proc As System.Diagnostics.Process In openREProcesses
            If proc.SessionId = coreSessionID Then
                Try
                    ' CloseMainWindow only asks the window to close. A failure is ignored so the
                    ' restart still happens.
                    proc.CloseMainWindow()
                Catch ex As Exception
                    'Do not throw an exception if the main window cannot be closed

                End Try
            End If
        Next
    End Sub

    Private Shared Sub RestartRE()
        ' This starts a new copy of the running host executable, not of the plugin assembly.
        Process.Start(Windows.Forms.Application.ExecutablePath)
    End Sub


    Public Sub OnQueryUnload(ByRef bCancel As Boolean, ByVal bShellIsUnloading As Boolean) Implements IBBPlugIn.OnQueryUnload
        ' Unloading is never vetoed. The console and any pending merge are released first.
        CloseDown()
        bCancel = False
    End Sub

    Public Function PluginDescription() As String Implements IBBPlugIn.PluginDescription
        Return _pluginDescription
    End Function

    Public Function PluginName() As String Implements IBBPlugIn.PluginName
        Return _pluginName
    End Function

    Public Sub OnInitWithoutIntentToLoad(ByRef oREHost As IBBShellHost) Implements IBBPluginEx.OnInitWithoutIntentToLoad
        InitLocalVariables(oREHost.SessionContext)
    End Sub
#End Region

#Region "_PluginHost Only: extra interfaces"
    '' IBBPlugInInfo interface
    Public Sub CloseDown() Implements IBBPlugInInfo.CloseDown
        If Not _console Is Nothing Then
            _console.CloseDown(False)
            _console = Nothing
        End If

        If Not _merge Is Nothing Then
            _merge.Closedown()
            _merge = Nothing
        End If
        ' With the session cleared, the Console getter returns Nothing until InitLocalVariables
        ' runs again.
        _sc = Nothing
    End Sub


    Public Sub Init(ByRef oSC As IBBSessionContext) Implements IBBPlugInInfo.Init
        If ValidForSystem() Then
            Console.OnPluginInfoInit(oSC)
        End If
    End Sub


    Public Function ValidForSystem() As Boolean Implements IBBPlugInInfo.ValidForSystem
        Return _validForSystem
    End Function

    '' IBBMacroClass Interface
    Public Sub Authenticate(ByRef sSerialNumber As String, ByRef sThirdPartyName As String) Implements REVBAMT.IBBMacroClass.Authenticate
        sSerialNumber = Authentication()
        sThirdPartyName = Authentication()
    End Sub

    Public Sub OnConnection(ByVal Application As REApplicationMT) Implements REVBAMT.IBBMacroClass.OnConnection
        Try
            ' The session context may not be available yet. OnInit and OnInitWithoutIntentToLoad
            ' set it later through InitLocalVariables.
            _sc = Application.SessionContext
        Catch ex As Exception
            'If this does not work just wait until OnInit and during OnInit load from the case below.
        End Try
    End Sub

    Public Sub OnDisconnection() Implements REVBAMT.IBBMacroClass.OnDisconnection
        CloseDown()
    End Sub
#End Region

#Region "Private Authentication"
    Private Function Authentication() As String
        Dim authentiCode(2) As Char
        authentiCode(0) = "Y"c
        authentiCode(1) = "E"c
        authentiCode(2) = "K"c
        Authentication = "PLACEHOLDER_" & StrReverse(authentiCode)
    End Function

#End Region

#Region "Custom front end"
    Public Sub CustomizeFrontEnd_CustomFrontEndItem(ByVal customItem As Integer, ByRef pluginProgId As String, ByRef reserved As Object)
        ' Item numbers from the host count across all custom items. Subtracting the offset gives
        ' this plugin's own 1-based index. For example, with 3 earlier items the host asks for
        ' item 4, which becomes 1 here.
        customItem -= _startItemOffset
        ' Indexes outside this plugin's range leave pluginProgId untouched.
        If customItem > 0 AndAlso customItem <= _numberCustomItems Then
            Select Case customItem
                Case 1
                    pluginProgId = "LuminateOnlineREPlugin.PluginHost"
            End Select
        End If
    End Sub

    Public Sub CustomizeFrontEnd_UseCustomFrontEnd(ByRef useCustomFrontEnd As Boolean, ByRef replaceFrontEnd As Boolean, ByRef numCustomItems As Integer)
        ' The incoming count is the number of items registered before this plugin. It becomes the
        ' offset, and the total grows by this plugin's item count, so 3 becomes 4.
        _startItemOffset = numCustomItems
        useCustomFrontEnd = True
        numCustomItems += _numberCustomItems
    End Sub
#End Region

End Class

End Namespace
