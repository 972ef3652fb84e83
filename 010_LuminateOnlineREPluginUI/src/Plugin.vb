' Acts as the plugin's main object inside the host shell: it holds the session context, loads and
' saves the plugin options, coordinates users through named locks, and builds the transaction
' types, the counts and the dashboard. In interactive use the host calls OnInit and then Load,
' which runs revisions, reloads options, checks the options-edit lock, takes the shared master
' lock and calls LoadPlugin. In automated use Init loads options and the plugin without a
' dashboard, revisions or locks. The API key and password are stored encrypted and decrypted in
' place when read through Options. Library servers are created lazily on first use and released in
' CloseDown.
Option Explicit On
Imports System.Text.RegularExpressions
Imports Eltelix.PIA.RE7
Imports Eltelix.PIA.RE7.RELibB.ECOUNTRY_CODESFields
Imports Eltelix.PIA.RE7.BBInterfaces.EUSERFields
Imports Eltelix.PIA.RE7.BBInterfaces.EFormatDescriptors

Public Class Plugin
    Implements IPlugin
    Implements RalsaTec.TransactionProcessing.ITransactionProcessorHost
    Implements LuminatePluginBase.IBBLuminatePluginMain
    Implements IAutomatablePlugin

    ''' <summary>
    ''' Taken as a non-exclusive named lock (the False flag) by every loaded instance, so the number
    ''' of holders gives the current user count.
    ''' </summary>
    Public Const MASTER_LOCK_NAME As String = "BB.LUMINATEPLUGN"
    ''' <summary>
    ''' Exclusive lock held while the options form is open; Load checks it and, while someone holds
    ''' it, loads the plugin in a disabled state.
    ''' </summary>
    Public Const OPTIONSEDIT_LOCK_NAME As String = "BB.LUMINATEOPTNS"
    Friend SDLK1 As String = Microsoft.VisualBasic.CompilerServices.Versioned.VbTypeName("System.DateTime") & StrReverse("laireS")

    ''' <summary>
    ''' Rebuilt on every LoadPlugin call; RefreshCounts, RefreshDashboard and GetTransactionCount
    ''' use it, so LoadPlugin must have run before any of them.
    ''' </summary>
    Friend mTransactionMain As LuminateOnlineREPluginUI.BuiltinTransactionsMain

    ''' <summary>
    ''' Relative to the folder of the executing assembly, resolved through DocPath.
    ''' </summary>
    Private Const _htmlDocumentName As String = "Html\Plugin.htm"

    ''' <summary>
    ''' Set at most once per instance, and only when tracing is enabled; both New(sc) and Init test
    ''' it before creating a listener.
    ''' </summary>
    Private _pluginListener As PluginListener = Nothing
    Private _host As BBInterfaces.IBBShellHost
    Private _sc As BBInterfaces.IBBSessionContext
    Private _htmlDoc As mshtml.HTMLDocument
    Private _dashboard As Dashboard
    ''' <summary>
    ''' Holds the options as loaded or saved, which may still be encrypted; the Options property
    ''' decrypts this same object before handing it out.
    ''' </summary>
    Private _pluginOptions As Eltelix.WebServices.Adapter.RE.LO.Options
    Private _localeISO4217 As String
    ''' <summary>
    ''' Zero means this instance holds no master lock; DecrementMasterLock and GetCurrentUserCount
    ''' both test for zero.
    ''' </summary>
    Private _masterLockHandle As Integer
    Private _optionsLockHandle As Integer
    ''' <summary>
    ''' Maps a transaction type GUID to its lock handle; Load creates it, so GrabLock needs Load to
    ''' have run, and ReleaseLock must run before the same GUID is grabbed again because
    ''' Hashtable.Add rejects a duplicate key.
    ''' </summary>
    Private _lockHandles As Hashtable
    Private _connectionID As Integer
    ''' <summary>
    ''' Cache from phone type to its short description, filled by GetPhoneType.
    ''' </summary>
    Private _phoneTypes As New Hashtable
    ''' <summary>
    ''' Zero means not read yet; the CurrentUserID property fills it.
    ''' </summary>
    Private _CurrentUserID As Integer = 0

    Private mCommonCode As RELibB.CCommonCode
    Private mCodeTableServer As RELibB.CCodeTablesServer
    Private mAttributeServer As RELibB.CAttributeTypeServer
    Private mFieldFormater As RELibA.CFieldFormater
    Private mStringLocalizer As RELibA.CStringLocalizer

    ''' <summary>
    ''' Nullable so each product query runs only once; Nothing means the product has not been asked
    ''' about yet.
    ''' </summary>
    Private _events As Boolean?
    Private _tribute As Boolean?
    Private _eft As Boolean?
    ''' <summary>
    ''' Transparent marks the colour as not yet loaded; if the lookup fails it stays Transparent and
    ''' is tried again on the next read.
    ''' </summary>
    Private requiredBackColor As Color = Color.Transparent

    Public ReadOnly Property CurrentUserID As Integer
        Get
            ' Only a positive ID is kept; a zero or negative ID from the session is read again on
            ' the next call.
            If _CurrentUserID <= 0 Then _CurrentUserID = SessionContext.CurrentUserID
            Return _CurrentUserID
        End Get
    End Property

    Friend ReadOnly Property ConnectionID As Integer
        Get
            Return _connectionID
        End Get
    End Property

    Public ReadOnly Property Document As mshtml.HTMLDocument
        Get
            Return _htmlDoc
        End Get
    End Property

    Public ReadOnly Property DocumentName As String Implements IPlugin.DocumentName, LuminatePluginBase.IBBLuminatePluginMain.DocumentName
        Get
            Return DocPath(_htmlDocumentName)
        End Get
    End Property

    Friend Sub Busy(value As Boolean, Optional ByVal sMsg As String = "")
        ' Does nothing until Load has created the dashboard, which covers the automated Init path.
        If _dashboard IsNot Nothing Then _dashboard.Busy(value, sMsg)
    End Sub

    Public ReadOnly Property SessionContext As BBInterfaces.IBBSessionContext
        Get
            'SessionContext
            If _host IsNot Nothing Then
                ' After OnInit the host's context wins; otherwise the context passed to New or
                ' Init is used.
                Return _host.SessionContext
            Else
                Return _sc
            End If
        End Get
    End Property

    Friend ReadOnly Property Options As Eltelix.WebServices.Adapter.RE.LO.Options
        Get
            If _pluginOptions IsNot Nothing Then
                ' DecryptOptions changes the held object itself and clears IsEncrypted, so after
                ' the first read _pluginOptions holds plain values and later reads skip
                ' decryption.
                Return DecryptOptions(_pluginOptions)
            Else
                Return _pluginOptions
            End If
        End Get
    End Property


    Friend ReadOnly Property CommonCode As RELibB.CCommonCode Implements IPlugin.CommonCode
        Get
            ' Created and initialised with the session context on first use and shared by the rest
            ' of the class; CloseDown closes it and sets it back to Nothing.
            If mCommonCode Is Nothing Then
                mCommonCode = New RELibB.CCommonCodeClass
                mCommonCode.Init(SessionContext)
            End If

            Return mCommonCode
        End Get
    End Property

    Friend ReadOnly Property CodeTableServer As RELibB.CCodeTablesServer
        Get
            If mCodeTableServer Is Nothing Then
                mCodeTableServer = New RELibB.CCodeTablesServerClass
                mCodeTableServer.Init(SessionContext)
            End If

            Return mCodeTableServer
        End Get
    End Property

    Friend ReadOnly Property AttributeTypeServer As RELibB.CAttributeTypeServer
        Get
            If mAttributeServer Is Nothing Then
                mAttributeServer = New RELibB.CAttributeTypeServerClass
                mAttributeServer.Init(SessionContext)
            End If

            Return mAttributeServer
        End Get
    End Property

    Friend ReadOnly Property FieldFormatter As RELibA.CFieldFormater
        Get
            If mFieldFormater Is Nothing Then
                mFieldFormater = New RELibA.CFieldFormaterClass
                mFieldFormater.Init(SessionContext)
            End If

            Return mFieldFormater
        End Get
    End Property

    Friend ReadOnly Property LocaleISO4217 As String
        Get
            ' Len of Nothing is 0, so the first read calls LocaleCurrencyType; an empty result is
            ' looked up again on every read.
            If Len(_localeISO4217) = 0 Then
                _localeISO4217 = LocaleCurrencyType()
            End If
            Return _localeISO4217
        End Get
    End Property

    Friend ReadOnly Property StringLocalizer As RELibA.CStringLocalizer
        Get
            If mStringLocalizer Is Nothing Then
                ' Unlike the other lazily created servers, this one is never given the session
                ' context through Init.
                mStringLocalizer = New RELibA.CStringLocalizerClass
            End If

            Return mStringLocalizer
        End Get
    End Property

    Friend ReadOnly Property IsHosted As Boolean
        Get
            ' Reads from _sc through the IBBSessionContext2 interface, so _sc must implement it or
            ' the cast throws.
            Return CType(_sc, BBInterfaces.IBBSessionContext2).SessionEnvironment(BBInterfaces.EBBEnvironmentOptions.eEnv_IsHosted)
        End Get
    End Property

    Friend ReadOnly Property ProductIsEvents As Boolean
        Get
            ' The first read asks CommonCode and caches the answer; later reads return the cached
            ' value.
            If Not _events.HasValue Then _events = CommonCode.ProductIs(BBInterfaces.EBBProductTypes.eEventsProduct)
            Return _events
        End Get
    End Property

    Friend ReadOnly Property ProductIsTribute As Boolean
        Get
            If Not _tribute.HasValue Then _tribute = CommonCode.ProductIs(BBInterfaces.EBBProductTypes.eTributeProduct)
            Return _tribute
        End Get
    End Property

    Friend ReadOnly Property ProductIsEFT As Boolean
        Get
            If Not _eft.HasValue Then _eft = CommonCode.ProductIs(BBInterfaces.EBBProductTypes.eEFTProduct)
            Return _eft
        End Get
    End Property

    Friend ReadOnly Property AtLeastRE794 As Boolean
        Get
            ' Reads _sc directly rather than SessionContext; a major version of 794 makes
            ' AtLeastRE794 true and AtLeastRE795 false.
            Dim lBuildVer As Integer = _sc.VersionInfo(BBInterfaces.BBVersionInfo.eVI_MajorVersion)
            Return lBuildVer >= 794
        End Get
    End Property


    Friend ReadOnly Property AtLeastRE795 As Boolean
        Get
            Dim lBuildVer As Integer = _sc.VersionInfo(BBInterfaces.BBVersionInfo.eVI_MajorVersion)
            Return lBuildVer >= 795
        End Get
    End Property

    Friend ReadOnly Property RequiredFieldBackColor As Color
        Get
            If requiredBackColor = Color.Transparent Then
                Try
                    ' The preference holds an OLE colour integer that ColorTranslator.FromOle
                    ' converts; any exception is swallowed, which leaves the colour as
                    ' Transparent.
                    Dim UserPref As Integer = CommonCode.Users_GetUserPref(eREGUser_MyRequiredBackColor)
                    requiredBackColor = ColorTranslator.FromOle(UserPref)
                Catch ex As Exception

                End Try
            End If

            Return requiredBackColor
        End Get
    End Property


    ''' <summary>
    ''' Leaves _sc empty; OnInit or Init must supply the context before other members are used.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Stores the context and, when tracing is on, sends trace output to a per-user daily log file.
    ''' </summary>
    Public Sub New(ByVal sc As BBInterfaces.IBBSessionContext)
        _sc = sc

        ' Logging starts only when the trace level is above zero and the TraceDir app setting
        ' names a folder that exists.
        If _pluginListener Is Nothing AndAlso PluginListener.PluginTrace.Level > 0 Then
            Dim logDir As String = Configuration.ConfigurationManager.AppSettings("TraceDir")
            If Not String.IsNullOrEmpty(logDir) AndAlso IO.Directory.Exists(logDir) Then

                Dim solutionName As String
                ' For a RegRoot ending in "\SystemABC" the last segment is "SystemABC", and Mid
                ' from position 7 gives "ABC".
                Dim envParts() As String = sc.RegRoot.Split("\"c)
                solutionName = Mid(envParts(envParts.Length - 1), 7) 'trim the "System" part off the beginning

                ' One file per solution, user and day, named from the solution part, the user ID
                ' and the current date as yyyyMMdd.
                Dim fileName As String = "LuminateOnlineREPlugin_" & solutionName & "_" & sc.CurrentUserID.ToString & "_" & Now.Date.ToString("yyyyMMdd") & ".log"
                Dim logFile = IO.Path.Combine(logDir, fileName)

                ' Clearing first removes every other trace listener, so trace output goes only to
                ' this file.
                Trace.Listeners.Clear()
                _pluginListener = New PluginListener(logFile)
                Trace.Listeners.Add(_pluginListener)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the host so SessionContext returns the host's context from then on.
    ''' </summary>
    Public Sub OnInit(ByRef oREHost As BBInterfaces.IBBShellHost) Implements IPlugin.OnInit, LuminatePluginBase.IBBLuminatePluginMain.OnInit
        _host = oREHost
        _sc = _host.SessionContext
    End Sub

    ''' <summary>
    ''' Entry point for automated use: it repeats the constructor's logging setup, then loads
    ''' options and the plugin; revisions, locks and the dashboard are skipped, and DrawDashboard
    ''' does not run because no dashboard exists.
    ''' </summary>
    Public Sub Init(ByVal sc As BBInterfaces.IBBSessionContext) Implements LuminatePluginBase.IBBLuminatePluginMain.Init
        _sc = sc

        If _pluginListener Is Nothing AndAlso PluginListener.PluginTrace.Level > 0 Then
            Dim logDir As String = Configuration.ConfigurationManager.AppSettings("TraceDir")
            If Not String.IsNullOrEmpty(logDir) AndAlso IO.Directory.Exists(logDir) Then

                Dim solutionName As String
                Dim envParts() As String = sc.RegRoot.Split("\"c)
                solutionName = Mid(envParts(envParts.Length - 1), 7) 'trim the "System" part off the beginning

                Dim fileName As String = "LuminateOnlineREPlugin_" & solutionName & "_" & sc.CurrentUserID.ToString & "_" & Now.Date.ToString("yyyyMMdd") & ".log"
                Dim logFile = IO.Path.Combine(logDir, fileName)

                Trace.Listeners.Clear()
                _pluginListener = New PluginListener(logFile)
                Trace.Listeners.Add(_pluginListener)
            End If
        End If

        ' Options load first so that _pluginOptions is set before LoadPlugin builds the
        ' transaction types and before ServiceURL reads it.
        LoadOptions()
        LoadPlugin()
    End Sub

    Public Function CurrentUserHasPluginRights(Optional ByVal checkUserSecurity As Boolean = True) As Boolean Implements LuminatePluginBase.IBBLuminatePluginMain.CurrentUserHasPluginRights
        Dim versionHigh As Integer = SessionContext.VersionInfo(BBInterfaces.BBVersionInfo.eVI_MajorVersion)
        Dim versionLow As Integer = SessionContext.VersionInfo(BBInterfaces.BBVersionInfo.eVI_MinorVersion)
        Dim versionMicro As Integer = SessionContext.VersionInfo(BBInterfaces.BBVersionInfo.eVI_BuildVersion)
        ' Major version above 792 passes; exactly 792 needs minor above 5508, or minor 5508 and
        ' build 10 or later. For example 792.5508.9 fails and 792.5509.0 passes.
        Dim versionOK As Boolean = versionHigh > 792 OrElse (versionHigh = 792 AndAlso (versionLow > 5508 OrElse (versionLow = 5508 AndAlso versionMicro >= 10)))
        If versionOK = True Then
            ' The version result is replaced by the product check, so a new enough version still
            ' fails without that product.
            versionOK = CommonCode.ProductIs(BBInterfaces.EBBProductTypes.eConstituentExperienceProduct)
            If checkUserSecurity Then
                ' The security check is optional so callers can test version and product alone;
                ' the access code is passed to the security object as it stands.
                versionOK = versionOK AndAlso SessionContext.Security.AccessTo(487, 0)
            End If
        End If

        Return versionOK
    End Function

    Public Sub OnPluginInfoInit(ByVal oSC As BBInterfaces.IBBSessionContext) Implements IPlugin.OnPluginInfoInit, LuminatePluginBase.IBBLuminatePluginMain.OnPluginInfoInit
        'This is just called this way for us to get the secured sector info.  Actual plugin "Init" is done elsewhere
    End Sub

    ''' <summary>
    ''' Commits open database transactions unless told to skip, frees the master lock, closes the
    ''' lazily created servers and drops every session reference; the commit and lock release come
    ''' first because both use _sc.
    ''' </summary>
    Public Sub CloseDown(Optional ByVal skipCommitTransactions As Boolean = False) Implements LuminatePluginBase.IBBLuminatePluginMain.CloseDown, IAutomatablePlugin.CloseDown
        Try
            If Not _sc Is Nothing AndAlso Not skipCommitTransactions Then
                ' The caller tag is built by reflection from the class and method names, giving
                ' "Plugin.CloseDown".
                DBTransactionWrapper.CommitAll(Me, Reflection.MethodBase.GetCurrentMethod().ReflectedType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name)
                Dim count As Integer = DBTransactionWrapper.TranCount(Me, Reflection.MethodBase.GetCurrentMethod().ReflectedType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name)
                ' A count still above zero after CommitAll is shown only when verbose tracing is
                ' on.
                If count > 0 Then
                    If PluginListener.PluginTrace.TraceVerbose Then MsgBox(String.Format("Closedown DB Transaction count={0}", count), MsgBoxStyle.Information, _sc.MsgBoxCaption)
                End If
            End If
            ' Runs even when commits are skipped; it does nothing if no master lock was taken.
            DecrementMasterLock()

            If Not mCommonCode Is Nothing Then
                mCommonCode.CloseDown()
                mCommonCode = Nothing
            End If
            If Not mCodeTableServer Is Nothing Then
                mCodeTableServer.CloseDown()
                mCodeTableServer = Nothing
            End If
            If Not mAttributeServer Is Nothing Then
                ' The attribute server and the string localizer are only dropped; no CloseDown
                ' call is made on them.
                mAttributeServer = Nothing
            End If
            If Not mFieldFormater Is Nothing Then
                mFieldFormater.CloseDown()
                mFieldFormater = Nothing
            End If
            If Not mStringLocalizer Is Nothing Then
                mStringLocalizer = Nothing
            End If

            If Not _sc Is Nothing Then _sc = Nothing
            If Not _host Is Nothing Then _host = Nothing
            _htmlDoc = Nothing
        Catch ex As Exception
            HandleException(ex, _sc.MsgBoxCaption())
        End Try
    End Sub

    ''' <summary>
    ''' Interactive start-up: it keeps the HTML document, creates the dashboard, brings the options
    ''' up to the latest revision, then loads the plugin either enabled with the master lock or
    ''' disabled while someone is editing options.
    ''' </summary>
    Public Sub Load(ByRef oDoc As Object) Implements IPlugin.Load, LuminatePluginBase.IBBLuminatePluginMain.Load
        ' DoEvents lets pending window messages run before the slower start-up work begins.
        System.Windows.Forms.Application.DoEvents()
        Try
            ' Only the first document is kept; later Load calls do not replace it.
            If oDoc IsNot Nothing AndAlso _htmlDoc Is Nothing Then
                _htmlDoc = CType(oDoc, mshtml.HTMLDocument)
            End If

            'Show the dashboard
            If _dashboard Is Nothing Then _dashboard = New Dashboard(Me)
            Busy(True)

            'Check to see if we need to run any revisions
            Dim revisionManager As New Revisions(Me)
            ' Revisions run before LoadOptions so the options read next already reflect any
            ' revision changes.
            revisionManager.RunLatestRevisions()

            'Make sure we have the latest version of our options
            LoadOptions()

            'Update the options if revisions have ran
            revisionManager.UpdateOptions(_pluginOptions)

            'Revision 140 encrypts our options, and after this revision we need to do this prior to
            '    the options being used so we pull in the plugin.
            'Add encrypted option Key
            If _pluginOptions.RevisionID <= 155 Then
                ' With RevisionID 150 the data column is encrypted again on every Load; with 156
                ' this step is skipped.
                Dim keyEncryptionKey As String = GetEncryptionKey(SessionContext)
                revisionManager.EncryptDataColumn(keyEncryptionKey)
            End If

            'Check for locking.
            _lockHandles = New Hashtable
            ' Filled by CheckForOpenOptionsEdit through its ByRef argument with who is editing and
            ' on which machine.
            Dim sOptionsUserInfo As String = Nothing
            If CheckForOpenOptionsEdit(sOptionsUserInfo) Then
                ' In the disabled case the master lock is not taken, and LoadPlugin skips
                ' refreshing counts because a reason is given.
                LoadPlugin("Updates may not be accessed at this time. " & sOptionsUserInfo)
            Else
                IncrementMasterLock()
                LoadPlugin()
            End If
        Catch ex As Exception
            ' Busy is cleared here so the message box is not shown under the busy indicator; the
            ' Finally block clears it again either way.
            Busy(False)
            MsgBox(ex.ToString(), MsgBoxStyle.Information, SessionContext.MsgBoxCaption)
            ' The error goes to the dashboard only when a document was set, so that the dashboard
            ' can finish its loading state.
            If _htmlDoc IsNot Nothing Then _dashboard.LoadCompleted(ex)
        Finally
            Busy(False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the stored options, or creates new ones with currency, manual review and constituent
    ''' matching defaults, fills in any missing currency or review settings, and saves only when
    ''' something was added.
    ''' </summary>
    Friend Sub LoadOptions()
        ' Load returns Nothing when no options are stored yet, which leads to the creation branch
        ' below.
        _pluginOptions = Eltelix.WebServices.Adapter.RE.LO.Options.Load(_sc)
        Dim createdNewOptions As Boolean
        If _pluginOptions Is Nothing Then
            _pluginOptions = New Eltelix.WebServices.Adapter.RE.LO.Options(_sc)
            SetCurrencyDefaults(_pluginOptions)
            SetManualReviewSettingsDefaults(_pluginOptions)

            ' Constituent matching fields are set only for brand-new options, not when existing
            ' options are repaired.
            SetConstitMatchingSearchFields(_pluginOptions, SessionContext)
            createdNewOptions = True
        Else
            ' Options read from storage are given the current session context.
            _pluginOptions.SessionContext = _sc

            If _pluginOptions.Countries.Count = 0 Then
                SetCurrencyDefaults(_pluginOptions)
                createdNewOptions = True
            End If

            If _pluginOptions.ManualReviewSettings Is Nothing Then
                SetManualReviewSettingsDefaults(_pluginOptions)
                createdNewOptions = True
            End If
        End If

        If createdNewOptions Then
            ' Options already encrypted are saved as they are; EncryptOptions also makes no change
            ' when the key or the password is Nothing.
            If Not _pluginOptions.IsEncrypted Then
                'Encrypt options before saving if they are not currently encrypted
                _pluginOptions = EncryptOptions(_pluginOptions)
            End If
            'Save options before we start the dashboard
            _pluginOptions.Save()
        End If
    End Sub

    'Decrypt the options set before we use them
    Private Function DecryptOptions(optionSet As Eltelix.WebServices.Adapter.RE.LO.Options) As Eltelix.WebServices.Adapter.RE.LO.Options
        ' Decrypts the key and password in place and returns the same object, so callers and
        ' _pluginOptions share the decrypted values.
        If optionSet.IsEncrypted Then
            Dim keyEncryptionKey As String = GetEncryptionKey(SessionContext)
            optionSet.ConvioAPIKey = Eltelix.WebServices.Adapter.RE.LO.Common.DecryptString(optionSet.ConvioAPIKey, keyEncryptionKey)
            optionSet.ConvioAPIPassword = Eltelix.WebServices.Adapter.RE.LO.Common.DecryptString(optionSet.ConvioAPIPassword, keyEncryptionKey)
            optionSet.IsEncrypted = False
        End If
        Return optionSet
    End Function

    'Encrypt the options set before we save them
    Private Function EncryptOptions(optionSet As Eltelix.WebServices.Adapter.RE.LO.Options) As Eltelix.WebServices.Adapter.RE.LO.Options
        ' Both values must be present; otherwise nothing changes and IsEncrypted keeps its old
        ' value.
        If optionSet.ConvioAPIKey IsNot Nothing AndAlso optionSet.ConvioAPIPassword IsNot Nothing Then
            Dim keyEncryptionKey As String = GetEncryptionKey(SessionContext)
            optionSet.ConvioAPIKey = Eltelix.WebServices.Adapter.RE.LO.Common.EncryptString(optionSet.ConvioAPIKey, keyEncryptionKey)
            optionSet.ConvioAPIPassword = Eltelix.WebServices.Adapter.RE.LO.Common.EncryptString(optionSet.ConvioAPIPassword, keyEncryptionKey)
            optionSet.IsEncrypted = True
        End If
        Return optionSet
    End Function

    ''' <summary>
    ''' Encryption and decryption both get their key from here for the given context, so both must
    ''' be called with the same session context to match.
    ''' </summary>
    Public Function GetEncryptionKey(context As BBInterfaces.IBBSessionContext) As String
        Dim s As New CyneVik.RELOEncryption
        Return s.GetEncryptionKey(context)
    End Function

    ''' <summary>
    ''' Builds the transaction types, refreshes counts unless a disabled reason is given, and draws
    ''' the dashboard with that reason.
    ''' </summary>
    Friend Sub LoadPlugin(Optional ByVal disabledReason As String = "")
        Dim err_ As Exception = Nothing
        Try
            LoadTransactionProcessors()

            ' An empty reason means the plugin is enabled, so counts are refreshed; a non-empty
            ' reason skips the count queries.
            If String.IsNullOrEmpty(disabledReason) Then RefreshCounts()
            If _dashboard IsNot Nothing Then _dashboard.DrawDashboard(disabledReason)
        Catch ex As Exception
            err_ = ex
        Finally
            ' The dashboard is always told that loading finished, with Nothing on success or the
            ' caught exception; the exception is not rethrown.
            If _dashboard IsNot Nothing Then _dashboard.LoadCompleted(err_)
        End Try
    End Sub

    Private Sub LoadTransactionProcessors()
        ' A new instance replaces any earlier one on each call.
        mTransactionMain = New BuiltinTransactionsMain(Me)
        mTransactionMain.Init(Me)
    End Sub

    ''' <summary>
    ''' Needs a dashboard, which only Load creates.
    ''' </summary>
    Public Sub RefreshDashboard()
        RefreshCounts()
        _dashboard.DrawDashboard("")
    End Sub

    Private Sub RefreshCounts()
        ' Shows the wait cursor and busy state around the count queries, which need
        ' mTransactionMain from LoadPlugin.
        Cursor.Current = Cursors.WaitCursor
        Busy(True)
        mTransactionMain.GetTransactionCounts()
        Busy(False)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Refreshes every count first, then reads one tab's count from the matching transaction type.
    ''' </summary>
    Public Function GetTransactionCount(transactionType As BuiltinTransactionType.EBuiltinTransactionType,
                              transactionTab As BuiltinTransactionType.EBuiltinTransactionTab) As Integer Implements IAutomatablePlugin.GetTransactionCount
        'Refresh the counts before returning
        RefreshCounts()

        If transactionType = BuiltinTransactionType.EBuiltinTransactionType.Constituent Then
            ' The transaction type is found by a fixed key string and cast to its concrete class
            ' to reach the tab count.
            Dim constituentTransactionType As ConstituentTransactionType = mTransactionMain.TransactionTypes("DCEAFCC7-0290-488e-A194-953DE66D6AAB")
            Return constituentTransactionType.GetTabTransactionCount(transactionTab)

        ElseIf transactionType = BuiltinTransactionType.EBuiltinTransactionType.Gift Then
            Dim giftTransactionType As GiftsAndRegistrationsTransactionType = mTransactionMain.TransactionTypes("9DC7AD6E-BDAD-4704-A719-4610D665B33A")
            Return giftTransactionType.GetTabTransactionCount(transactionTab)

        Else
            ' Any transaction type other than constituent or gift yields 0.
            Return 0

        End If
    End Function

    ''' <summary>
    ''' Takes the non-exclusive master lock and, when it is granted, records this connection's ID
    ''' for later lock work.
    ''' </summary>
    Public Sub IncrementMasterLock()
        Dim lockMgr As RELibA.CLockManager = Nothing
        Try
            lockMgr = New RELibA.CLockManagerClass
            lockMgr.Init(_sc)
            If lockMgr.CreateNamedLock(MASTER_LOCK_NAME, False, _masterLockHandle, "Luminate Online Plugin") Then
                'Get the connection number for locking purposes.
                _connectionID = lockMgr.ThisConnectionID()
                Dim lNumLocks As Integer = lockMgr.NumLocksForNamedLock(MASTER_LOCK_NAME)
            End If
        Catch ex As Exception
            ' Errors reach the caller; the Finally block only drops the lock manager reference.
            Throw
        Finally
            lockMgr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Frees the master lock only when a handle was recorded, and resets the connection ID to 0.
    ''' </summary>
    Private Sub DecrementMasterLock()
        Dim lockMgr As RELibA.CLockManagerClass
        If Not _masterLockHandle = 0 Then
            Try
                lockMgr = New RELibA.CLockManagerClass
                lockMgr.Init(_sc)
                lockMgr.FreeNamedLock(_masterLockHandle)
                Dim lNumLocks As Integer = lockMgr.NumLocksForNamedLock(MASTER_LOCK_NAME)
                _connectionID = 0
            Catch ex As Exception
                Throw
            Finally

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns how many instances hold the master lock; when this instance holds none, the function
    ''' ends without a Return and yields Integer's default of 0.
    ''' </summary>
    Public Function GetCurrentUserCount() As Integer
        If Not _masterLockHandle = 0 Then
            Dim lockMgr As New RELibA.CLockManagerClass
            lockMgr.Init(_sc)
            Return lockMgr.NumLocksForNamedLock(MASTER_LOCK_NAME)
        End If
    End Function

    ''' <summary>
    ''' Takes the exclusive options lock, shows the options form and, on OK, encrypts and saves; the
    ''' lock is released in Finally, which also runs after Return True.
    ''' </summary>
    Friend Function EditOptions() As Boolean
        If GrabOptionsLock() Then
            Try
                Cursor.Current = Cursors.WaitCursor

                Using frmOptions As New frm_Options
                    frmOptions.Plugin = Me
                    ' DecryptOptions returns the held object itself, so edits made in the form
                    ' land directly on _pluginOptions.
                    frmOptions.Options = DecryptOptions(_pluginOptions)
                    frmOptions.SessionContext = SessionContext
                    frmOptions.StartPosition = FormStartPosition.CenterScreen
                    If frmOptions.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        'Encrypt options before saving
                        EncryptOptions(_pluginOptions)
                        ' Writes the encrypted values; _pluginOptions stays encrypted in memory
                        ' until the next Options read decrypts it again.
                        _pluginOptions.Save()
                        Return True
                    End If
                End Using
            Catch ex As Exception
                Busy(False)
                MsgBox(ex.Message, vbInformation, SessionContext.MsgBoxCaption())
            Finally
                Busy(False)
                ReleaseOptionsLock()
            End Try
        End If

        Return False
    End Function

    ''' <summary>
    ''' Tries to take the exclusive options lock; if another user holds it, shows who holds it and
    ''' returns False.
    ''' </summary>
    Private Function GrabOptionsLock() As Boolean
        Dim lockMgr As RELibA.CLockManager = New RELibA.CLockManagerClass
        lockMgr.Init(_sc)
        ' Reset first so that a failed attempt leaves 0 and ReleaseOptionsLock frees nothing.
        _optionsLockHandle = 0
        If Not lockMgr.CreateNamedLock(OPTIONSEDIT_LOCK_NAME, True, _optionsLockHandle, "Luminate Online Options Edit") Then
            Dim sComputer As String = Nothing
            Dim sUserName As String = Nothing
            ' Reads the computer and user name of the first holder at index 0; the remaining
            ' outputs are not needed and get zeros.
            lockMgr.GetNextNamedLockInfo(OPTIONSEDIT_LOCK_NAME, 0, sComputer, sUserName, 0, 0, 0, 0, 0)
            MsgBox("The Options are currently being edited by user " & sUserName & " on machine " & sComputer & ". You may not access them at this time.", vbExclamation, SessionContext.MsgBoxCaption())
            lockMgr = Nothing
            Return False
        End If
        lockMgr = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Frees the options lock when a handle is held; any error is ignored.
    ''' </summary>
    Private Sub ReleaseOptionsLock()
        Try
            If Not _optionsLockHandle = 0 Then
                Dim lockMgr As New RELibA.CLockManagerClass
                lockMgr.Init(_sc)
                lockMgr.FreeNamedLock(_optionsLockHandle)
            End If
        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Only tests for an exclusive hold on the options lock and never takes it; on True, the
    ''' holder's details are written to sOptionsUserInfo.
    ''' </summary>
    Private Function CheckForOpenOptionsEdit(ByRef sOptionsUserInfo As String) As Boolean
        Dim lockMgr As RELibA.CLockManager = New RELibA.CLockManagerClass
        lockMgr.Init(_sc)
        If lockMgr.IsLockedExlcusive(OPTIONSEDIT_LOCK_NAME) Then
            Dim sComputer As String = Nothing
            Dim sUserName As String = Nothing
            lockMgr.GetNextNamedLockInfo(OPTIONSEDIT_LOCK_NAME, 0, sComputer, sUserName, 0, 0, 0, 0, 0)
            sOptionsUserInfo = "The Options are currently being edited by user " & sUserName & " on machine " & sComputer & "."
            lockMgr = Nothing
            Return True
        End If
        lockMgr = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Shows the current users form modally, centred on its parent.
    ''' </summary>
    Public Sub ShowOptionsLockedMessage()
        Using frmUsers As New frm_CurrentUsers
            frmUsers.DorrivoPlugin = Me
            frmUsers.StartPosition = FormStartPosition.CenterParent
            frmUsers.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Takes an exclusive per-feature lock named from the GUID, so GUID "X" gives
    ''' "ELTELIX.DORRIVO.PLUGIN.X". It returns the handle, or 0 with sLockInfo describing the holder
    ''' when someone else has it.
    ''' </summary>
    Public Function GrabLock(ByVal transTypeGuid As String, ByVal sFeatureName As String, ByRef sLockInfo As String) As Integer
        ' Len is 0 for both Nothing and an empty string, so either one throws.
        If Len(transTypeGuid) = 0 Then
            Throw New Exception("Assert: TransactionType guid must be provided to obtain a user lock.")
        End If

        Dim lockMgr As RELibA.CLockManager = New RELibA.CLockManagerClass
        Dim lockName As String = "ELTELIX.DORRIVO.PLUGIN." + transTypeGuid
        lockMgr.Init(_sc)
        Dim lockHandle As Integer = 0
        If Not lockMgr.CreateNamedLock(lockName, True, lockHandle, "Luminate Online Plugin") Then
            Dim sComputer As String = Nothing
            Dim sUserName As String = Nothing
            lockMgr.GetNextNamedLockInfo(lockName, 0, sComputer, sUserName, 0, 0, 0, 0, 0)
            sLockInfo = "This feature (" & sFeatureName & ") is currently in use by user " & sUserName & " on machine " & sComputer & "."
        Else
            ' Only granted locks are recorded, so ReleaseLock later finds the handle under the
            ' same GUID.
            _lockHandles.Add(transTypeGuid, lockHandle)
        End If

        lockMgr = Nothing
        Return lockHandle
    End Function

    ''' <summary>
    ''' Hashtable.Item returns Nothing for an unknown key, so releasing a GUID that was never
    ''' grabbed does nothing.
    ''' </summary>
    Public Sub ReleaseLock(ByVal transTypeGuid As String)
        Try
            If Not _lockHandles.Item(transTypeGuid) Is Nothing Then
                Dim lockHandle As Integer = _lockHandles.Item(transTypeGuid)
                If Not lockHandle = 0 Then
                    Dim lockMgr As New RELibA.CLockManagerClass
                    lockMgr.Init(_sc)
                    lockMgr.FreeNamedLock(lockHandle)
                End If
                _lockHandles.Remove(transTypeGuid)
            End If
        Catch ex As Exception
            'something went wrong, but no biggie (most likely means that the lock went away already.
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' In bulk processing the message box is suppressed so that automation is not blocked by a
    ''' dialog.
    ''' </summary>
    Public Sub HandleException(ex As Exception, MsgBoxTitle As String, Optional IsBulkProcessing As Boolean = False) Implements LuminatePluginBase.IBBLuminatePluginMain.HandleException
        If Not IsBulkProcessing Then MsgBox(ex.Message, vbInformation, MsgBoxTitle)
    End Sub

    ''' <summary>
    ''' Reduces a parsable date to month and year, so a date in month 3 of year Y gives "03/Y"; text
    ''' that does not parse is returned unchanged.
    ''' </summary>
    Public Function GetSearchDateValue(dt As String) As String
        Try
            Dim convertedDate As Date = Date.Parse(dt)
            'Strip off the day portion
            dt = convertedDate.Month.ToString("00") & "/" & convertedDate.Year
        Catch ex As Exception
            'Do nothing
        End Try

        Return dt
    End Function

    ''' <summary>
    ''' Returns an empty string for empty input; otherwise formats the value as a short date, first
    ''' normalising the separators when the value fails short-date validation.
    ''' </summary>
    Public Function FixupFuzzyDate(ByVal bbDate As String) As String
        If Len(bbDate) > 0 Then

            Dim result As Boolean = FieldFormatter.ValidateField(bbDate, eft_SHORTDATE, False, False, False, "", "")

            If Not result Then
                'Try and replace all separators with the locale separator
                Dim dateSeparator As String = Globalization.CultureInfo.InvariantCulture.DateTimeFormat.DateSeparator
                ' Replaces each /, - or . with the invariant culture separator "/", so forms like
                ' d-m-y or d.m.y become d/m/y before CDate tries them.
                Dim re As New Regex("[/\-\.]")
                bbDate = re.Replace(bbDate, New String(dateSeparator))
            End If

            Try
                ' CDate parses with the current culture; when it fails, the raw text is still
                ' passed through the formatter unchanged.
                Return FieldFormatter.FormatField(eft_SHORTDATE, CDate(bbDate).ToShortDateString, False)
            Catch ex As Exception
                'not a date, so don't format (could contain quotes and could have numbers in names)
                Return FieldFormatter.FormatField(eft_SHORTDATE, bbDate, False)
            End Try
        Else
            Return String.Empty
        End If
    End Function

    Private Function DocPath(ByVal docName As String) As String
        Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location), docName)
    End Function

    ''' <summary>
    ''' Looks up a phone type's short description: it translates the static phone type to a table
    ''' code, finds the entry in table 5014 whose short description equals that code, and caches the
    ''' result. When nothing matches, nothing is cached and the lookup runs again on the next call.
    ''' </summary>
    Friend Function GetPhoneType(ByVal phoneType As BBInterfaces.EST_PhoneType) As String
        'See if we have it cached first
        If Not _phoneTypes.Item(phoneType) Is Nothing Then
            Return _phoneTypes.Item(phoneType)
        End If

        'Get a list of all the table entries
        Dim TableEntries As RELibB.CTableEntries = New RELibB.CTableEntriesClass
        TableEntries.Init(_sc, 5014)

        'Now we need to find the correct table entry code, the ones in the description must be consistent
        Dim tableEntryCode As String = Nothing
        tableEntryCode = CodeTableServer.StaticTableTranslation(BBInterfaces.EStaticTableNumbers.ePhoneType, phoneType)
        'Walk the records to find this record so we get the LookupId
        For Each tableEntry As RELibB.CTableEntry In TableEntries
            ' Compares the entry's short description with the translated code; the first match
            ' wins and the loop stops.
            If (tableEntry.Fields(RELibB.ETableEntryFields.eTF_DIR_SHORTDESC) = tableEntryCode) Then
                _phoneTypes.Add(phoneType, tableEntry.Fields(RELibB.ETableEntryFields.eTF_ShortDescriptionX))
                tableEntry.CloseDown()
                tableEntry = Nothing
                Exit For
            End If
            ' Every entry that does not match is closed as the loop passes it, and so is the
            ' matching one before Exit For.
            tableEntry.CloseDown()
            tableEntry = Nothing
        Next

        'Cleanup after ourselves
        TableEntries.CloseDown()
        TableEntries = Nothing

        Return _phoneTypes.Item(phoneType)
    End Function

#Region "RalsaTec.TransactionProcessing.ITransactionProcessorHost"

    ''' <summary>
    ''' Exposes the same context to the transaction processing host interface, typed as Object.
    ''' </summary>
    Private ReadOnly Property ITransactionProcessorHost_SessionContext As Object Implements RalsaTec.TransactionProcessing.ITransactionProcessorHost.SessionContext
        Get
            Return SessionContext
        End Get
    End Property

#End Region

    Public ReadOnly Property ServiceURL As String Implements RalsaTec.TransactionProcessing.ITransactionProcessorHost.ServiceURL
        Get
            ' Reads _pluginOptions directly instead of through Options, since only the key and
            ' password are encrypted.
            Return _pluginOptions.ConvioAPIURL
        End Get
    End Property

    Public ReadOnly Property HeaderREID As Integer Implements RalsaTec.TransactionProcessing.ITransactionProcessorHost.HeaderREID
        Get
            ' Reads the context each time instead of using the cached CurrentUserID.
            Return SessionContext.CurrentUserID
        End Get
    End Property

    Public ReadOnly Property HeaderToken As String Implements RalsaTec.TransactionProcessing.ITransactionProcessorHost.HeaderToken
        Get
            ' The header token is always an empty string.
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Processes all sucess-eligible transactions for the given transaction type, and transitions these to 
    ''' an error state if not able to be processed.
    ''' </summary>
    ''' <param name="transactionType">The transaction type to run the automation against.</param>
    ''' <returns>Returns whether the processing completed successfully.</returns>
    Public Function ProcessBulkTransactions(ByVal transactionType As BuiltinTransactionType.EBuiltinTransactionType) As Boolean Implements LuminatePluginBase.IBBLuminatePluginMain.ProcessBulkTransactions, IAutomatablePlugin.ProcessBulkTransactions
        ' Builds the transaction type, keeps only transactions that are active, not deleted and
        ' unprocessed, and hands those to a processor with automation options.
        Dim transType As BuiltinTransactionType = Nothing

        Select Case transactionType
            Case BuiltinTransactionType.EBuiltinTransactionType.Constituent
                transType = New ConstituentTransactionType(Me)
            Case BuiltinTransactionType.EBuiltinTransactionType.Gift
                transType = New GiftsAndRegistrationsTransactionType(Me)
            Case Else
                Throw New Exception("Bulk processing not yet implemented for the specified transaction type.")
        End Select

        If (transType Is Nothing) Then Return False

        Dim activeTransactions = New List(Of Transaction)
        Dim inactiveTransactions = New List(Of Transaction)

        Dim transactionList As LuminateOnlineREPluginUI.Transactions = New LuminateOnlineREPluginUI.Transactions(Me, transType)
        For Each transxn As Transaction In transactionList
            ' A transaction counts as processed once its ProcessedDate differs from
            ' DateTime.MinValue.
            Dim isProcessed = transxn.ProcessedDate <> DateTime.MinValue
            Dim isInactive = transxn.IsDeleted
            ' OrElse tries CheckOut only when the transaction is not already checked out to this
            ' user; the check-out is attempted before the deleted and processed tests are applied.
            Dim isActive = (transxn.CheckedOutUserID = SessionContext.CurrentUserID OrElse transxn.CheckOut(False))
            Dim targetRecord = transxn.DorrivoTransactionObject
            If (isActive AndAlso Not isInactive AndAlso Not isProcessed) Then
                'Add transaction to our list of success-eligible active and unprocessed transactions
                activeTransactions.Add(transxn)
            Else
                inactiveTransactions.Add(transxn)
            End If
        Next

        ' Options for unattended runs: no error prompts, no defaults loaded, a blank batch number,
        ' new records created, required fields enforced, profile data rejected and unlinked
        ' records created as new.
        Dim processingOptions As TransactionProcessingOptions = New TransactionProcessingOptions()
        processingOptions.PromptErrors = False
        processingOptions.LoadDefaults = False
        processingOptions.BatchNumber = ""
        processingOptions.CreateNewRecords = True
        processingOptions.BypassRequiredFields = False
        processingOptions.ProfileDataAction = TransactionProcessor.EProfileDataAction.Reject
        processingOptions.UnlinkedRecordAction = TransactionProcessor.EUnlinkedRecordAction.CreateNew
        processingOptions.Automation = True

        Dim processor As TransactionProcessor
        ' Maps the same type values to processors; only the active list goes to the processor.
        Select Case transactionType
            Case BuiltinTransactionType.EBuiltinTransactionType.Constituent
                processor = New ConstituentTransactionProcessor(Me, transType, processingOptions, activeTransactions)
            Case BuiltinTransactionType.EBuiltinTransactionType.Gift
                processor = New GiftAndRegTransactionProcessor(Me, transType, processingOptions, activeTransactions)
            Case Else
                Throw New Exception("TransactionProcessor not yet implemented for the specified transaction type.")
        End Select

        ' The result is the processor's own success flag.
        Dim success As Boolean = processor.ProcessTransactions()
        If success Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Walks every country once and fills each of eight currency keys with the first matching
    ''' country, keeping any key that already has a value. Names are compared lower-cased and ISO
    ''' codes upper-cased; GBP also needs "£", SGD and HKD need "$", and EUR goes to the first
    ''' country whose symbol is "€".
    ''' </summary>
    Public Sub SetCurrencyDefaults(ByVal options As Eltelix.WebServices.Adapter.RE.LO.Options)
        'Set the default currency codes
        Dim objCountries As RELibB.CCountries = New RELibB.CCountriesClass
        objCountries.Init(_sc)
        For Each objCountry As RELibB.CCountry In objCountries
            Dim lookupId As Integer = objCountry.Fields(ECOUNTRY_CODES_LOOKUPID)
            Dim countryName As String = LCase(objCountry.Fields(RELibB.ECOUNTRY_CODESFields.eCC_Description))
            Dim threeCharISO As String = UCase(objCountry.Fields(RELibB.ECOUNTRY_CODESFields.eCC_NLSISO3Code))
            Dim currencySymbol As String = objCountry.Fields(RELibB.ECOUNTRY_CODESFields.eCC_CurrencySymbol)

            ' The fields are read before CloseDown, so the comparisons below use local copies.
            objCountry.CloseDown()
            objCountry = Nothing

            ' A key that is present but holds Nothing is treated the same as a missing key.
            If Not options.Countries.ContainsKey("USD") OrElse options.Countries.Item("USD") Is Nothing Then
                If countryName = "united states" OrElse threeCharISO = "USA" OrElse threeCharISO = "US" Then
                    options.Countries.Item("USD") = Eltelix.WebServices.Adapter.RE.LO.CountryWrapper.LoadFromByID(lookupId, _sc)
                End If
            End If
            If Not options.Countries.ContainsKey("CAD") OrElse options.Countries.Item("CAD") Is Nothing Then
                If countryName = "canada" OrElse threeCharISO = "CAN" Then
                    options.Countries.Item("CAD") = Eltelix.WebServices.Adapter.RE.LO.CountryWrapper.LoadFromByID(lookupId, _sc)
                End If
            End If
            If Not options.Countries.ContainsKey("AUD") OrElse options.Countries.Item("AUD") Is Nothing Then
                If countryName = "australia" OrElse threeCharISO = "AUS" Then
                    options.Countries.Item("AUD") = Eltelix.WebServices.Adapter.RE.LO.CountryWrapper.LoadFromByID(lookupId, _sc)
                End If
            End If
            If Not options.Countries.ContainsKey("NZD") OrElse options.Countries.Item("NZD") Is Nothing Then
                If countryName = "new zealand" OrElse threeCharISO = "NZL" Then
                    options.Countries.Item("NZD") = Eltelix.WebServices.Adapter.RE.LO.CountryWrapper.LoadFromByID(lookupId, _sc)
                End If
            End If
            If Not options.Countries.ContainsKey("GBP") OrElse options.Countries.Item("GBP") Is Nothing Then
                If countryName = "united kingdom" OrElse threeCharISO = "GBR" Then
                    If currencySymbol = "£" Then
                        options.Countries.Item("GBP") = Eltelix.WebServices.Adapter.RE.LO.CountryWrapper.LoadFromByID(lookupId, _sc)
                    End If
                End If
            End If
            ' EUR is matched on the currency symbol alone, with no country name or ISO check.
            If Not options.Countries.ContainsKey("EUR") OrElse options.Countries.Item("EUR") Is Nothing Then
                If currencySymbol = "€" Then
                    options.Countries.Item("EUR") = Eltelix.WebServices.Adapter.RE.LO.CountryWrapper.LoadFromByID(lookupId, _sc)
                End If
            End If
            If Not options.Countries.ContainsKey("SGD") OrElse options.Countries.Item("SGD") Is Nothing Then
                If countryName = "singapore" OrElse threeCharISO = "SGP" Then
                    If currencySymbol = "$" Then
                        options.Countries.Item("SGD") = Eltelix.WebServices.Adapter.RE.LO.CountryWrapper.LoadFromByID(lookupId, _sc)
                    End If
                End If
            End If
            If Not options.Countries.ContainsKey("HKD") OrElse options.Countries.Item("HKD") Is Nothing Then
                If countryName = "hong kong" OrElse threeCharISO = "HKG" Then
                    If currencySymbol = "$" Then
                        options.Countries.Item("HKD") = Eltelix.WebServices.Adapter.RE.LO.CountryWrapper.LoadFromByID(lookupId, _sc)
                    End If
                End If
            End If
        Next

        objCountries.CloseDown()
        objCountries = Nothing
    End Sub

    ''' <summary>
    ''' Creates the constituent matching control, gives it the options and context, loads its fields
    ''' and calls Save, so the matching search fields are stored with the given options.
    ''' </summary>
    Public Sub SetConstitMatchingSearchFields(ByVal options As Eltelix.WebServices.Adapter.RE.LO.Options,
                                              ByVal sc As BBInterfaces.IBBSessionContext)
        Dim constitMatching As New ctl_ConstitMatching
        constitMatching.Options = options
        constitMatching.SessionContext = sc
        constitMatching.LoadFields()
        constitMatching.Save()
    End Sub

    ''' <summary>
    ''' Replaces any existing manual review settings with a new default object.
    ''' </summary>
    Public Sub SetManualReviewSettingsDefaults(ByVal options As Eltelix.WebServices.Adapter.RE.LO.Options)
        Dim manualReviewSettings As Eltelix.WebServices.Adapter.RE.LO.ManualReviewSettings = New Eltelix.WebServices.Adapter.RE.LO.ManualReviewSettings
        options.ManualReviewSettings = manualReviewSettings
    End Sub

    ''' <summary>
    ''' True only when the user preference value is 0.
    ''' </summary>
    Public Function UseShortDescription() As Boolean
        Return CommonCode.Users_GetUserPref(eREGUser_ShortAccountDescrioptn) = 0
    End Function

End Class
