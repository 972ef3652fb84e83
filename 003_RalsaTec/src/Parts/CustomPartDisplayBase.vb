Imports RalsaTec.Interfaces.Parts
Imports System.Web
Imports System.Web.UI
Imports RalsaTec.Interfaces.Transactions
Imports RalsaTec.API
Namespace Parts
Public Class CustomPartDisplayBase
  Inherits UserControl
  Implements ICustomPartDisplayControl, INetCommunityControls
#Region "Class Level Variables"
  Private moHost As Interfaces.Parts.ICustomPartHost, moHostHandler As ICustomPartHostHandler
  Private moContent As ICurrentContent
#End Region

#Region "Properties related to executing a Paypoint"
  Private mbNoPageCaching As Boolean

#End Region

  Private mValidationGroup As String

#Region "Initialization"
  ''' <summary>
  ''' Initialize
  ''' </summary>
  ''' <param name="CurrentContent">Niche class to house the current content displayed, for use primarily by SmartParts</param>
  Public Overridable Sub Initialize(ByVal host As Interfaces.Parts.ICustomPartHost, ByVal CurrentContent As Interfaces.Parts.ICurrentContent) Implements Interfaces.Parts.ICustomPartDisplayControl.Initialize
    moHost = host
    moContent = CurrentContent
    ' The handler is set only when the host also implements ICustomPartHostHandler. Otherwise
    ' ApplyLanguage is skipped and LanguageMetaDataObject returns Nothing.
    If TypeOf (host) Is ICustomPartHostHandler Then moHostHandler = host
    ' Shared per request under the "bbncapi" key, so the last part initialized in a request sets
    ' it. Host must not be Nothing here.
    HttpContext.Current.Items("bbncapi") = moHost.API
  End Sub

  ''' <summary>
  ''' Returns the friendly (human-readable) name for the part.
  ''' </summary>
  Public Overridable ReadOnly Property FriendlyName() As String
    Get
      ' Nothing unless a derived part overrides it.
      Return Nothing
    End Get
  End Property
#End Region

  Protected ReadOnly Property Content() As ICurrentContent
    Get
      Return moContent
    End Get
  End Property

  Protected ReadOnly Property DisplayHostControl() As ICustomPartHost
    Get
      Return moHost
    End Get
  End Property

#Region "API and components"
  Protected ReadOnly Property API() As API.NetCommunity
    Get
      Return moHost.API
    End Get
  End Property

  <Obsolete("The recommended alternative is the API property.", False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
  Protected ReadOnly Property NetCommunity() As Interfaces.INetCommunity
    Get
      Return moHost.NetCommunity
    End Get
  End Property

  <Obsolete("The recommended alternative is the API property.")>
  Protected ReadOnly Property NetCommunityAPI() As NetCommunity
    Get
      Return moHost.NetCommunity
    End Get
  End Property

  <Obsolete("The recommended alternative is the API.CurrentUser property.")>
  Protected ReadOnly Property CurrentUser() As Interfaces.ICurrentUser
    Get
      Return moHost.NetCommunity.CurrentUser
    End Get
  End Property

#Region "Services component"
  <Obsolete("The recommended alternative is the API.Services property.")>
  Protected ReadOnly Property Services() As Interfaces.Services.IServices
    Get
      Return moHost.NetCommunity.Services
    End Get
  End Property

  <Obsolete("The recommended alternative is the API.Services property.")>
  Protected ReadOnly Property ServicesAPI() As Services
    Get
      Return moHost.NetCommunity.Services
    End Get
  End Property
#End Region

#Region "Transactions component"
  ''' <summary>
  ''' Used to retrieve a transaction object so that you can write a result immediately.
  ''' </summary>
  <Obsolete("The recommended alternative is the API.Transactions property.")>
  Protected ReadOnly Property Transactions() As ITransactions
    Get
      Return moHost.NetCommunity.Transactions
    End Get
  End Property

  ''' <summary>
  ''' Retrieve a pending transaction (at the part level) for a particular part instance
  ''' </summary>
  Default Protected ReadOnly Property PendingTransactions(ByVal TransactionGuid As String) As ITransaction()
    Get
      ' Design mode never queries transactions.
      If Not moHost.Content.InDesignMode Then
        Try
          ' Any failure is swallowed, including a TransactionGuid that does not parse as a Guid.
          ' Callers get Nothing, not an empty array.
          Return moHost.NetCommunity.Transactions.GetUnprocessedTransactionsForUser(New Guid(TransactionGuid), moHost.NetCommunity.CurrentUser.UserID)
        Catch ex As Exception
        End Try
      End If
      Return Nothing
    End Get
  End Property
#End Region
#End Region

  Public Sub SavePersonalContent()
    OnSavePersonalContent()
  End Sub

  Public Overridable Sub OnSavePersonalContent()
  End Sub

#Region "Language Related Members"
  ''' <summary>
  ''' Backing variable for "LanguageData" property.
  ''' </summary>
  Private mLanguageData As List(Of ILanguageField)
  ''' <summary>
  ''' Customize this procedure to add applicable language fields for your web part.
  ''' </summary>
  Public Overridable Sub RegisterLanguageFields()
  End Sub

  ''' <summary>
  ''' mLanguageData is created only by the LanguageData getter. Call this from
  ''' RegisterLanguageFields, or before that getter runs it meets a Nothing list.
  ''' </summary>
  Protected Sub RegisterLanguageField(Guid As String, AssociatedControl As Control, FieldName As String, DefaultText As String, CategoryName As String, CanStoreBlank As Boolean)
    Dim o As New LanguageField
    o.GUID = Guid
    o.Ctrl = AssociatedControl
    o.Name = FieldName
    o.DefaultText = DefaultText
    o.Category = CategoryName
    o.CanStoreBlank = CanStoreBlank
    mLanguageData.Add(CType(o, ILanguageField))
  End Sub

  Protected Function GetLanguageString(guid As String) As String
    ' Late-bound through CObj, so GetLanguageString is resolved on the host's run-time type, not
    ' on ICustomPartHost.
    Return CObj(DisplayHostControl).GetLanguageString(guid)
  End Function

  Private Class LanguageField
    Implements ILanguageField

    Property CanStoreBlank As Boolean Implements ILanguageField.CanStoreBlank
    Property Category As String Implements ILanguageField.Category
    Property Ctrl As Control Implements ILanguageField.Ctrl
    Property DefaultText As String Implements ILanguageField.DefaultText
    Property GUID As String Implements ILanguageField.GUID
    Property Name As String Implements ILanguageField.Name
  End Class

  ''' <summary>
  ''' -1 means no screen was specified.
  ''' </summary>
  Private _screenId As Integer = -1

  ''' <summary>
  ''' Indicates the screen that a given part is displayed in.
  ''' </summary>
  ''' <remarks>If no screen is specified, then this will return -1.</remarks>
  Public Property ScreenId As Integer
    Get
      Return _screenId
    End Get
    Set(value As Integer)
      _screenId = value
    End Set
  End Property

  ''' <summary>
  ''' Returns the collection of language fields that are displayed and changeable via the Language Manager.
  ''' </summary>
  Public ReadOnly Property LanguageData() As List(Of ILanguageField)
    Get
      ' RegisterLanguageFields runs once, on the first read, when the kept list is created.
      If mLanguageData Is Nothing Then
        mLanguageData = New List(Of ILanguageField)
        RegisterLanguageFields()
      End If
      Return mLanguageData
    End Get
  End Property
#End Region

  Protected Sub DoNotCachePage()
    ' This only sets a flag. The headers are written in PreRender, so call this before then.
    mbNoPageCaching = True
  End Sub

  Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
    If mbNoPageCaching Then
      With Response
        .Cache.SetCacheability(HttpCacheability.NoCache)
        .Cache.SetNoStore()
        .CacheControl = "no-cache"
        .AddHeader("pragma", "no-cache")
        .Expires = -1
      End With
    End If
#Region "New Registration Routine"
    ' moHost is Nothing until Initialize runs. Script registration is then skipped.
    If moHost IsNot Nothing Then
      If Not moHost.Content.InDesignMode Then
        Dim msm As ScriptManager = scriptmanager.GetCurrent(Page)
        Dim cnt As Integer = 1
        If Scripts IsNot Nothing Then
          For Each s As String In Scripts
            ' Keys join the ClientID and a 1-based counter, for example "Script" & "ctl00_part1" &
            ' "2". Two instances of the same part type get distinct keys, and a repeated key
            ' within one instance is registered once.
            ScriptManager.RegisterClientScriptBlock(Page, Me.GetType, "Script" & ClientID & cnt.ToString, s, True)
            cnt += 1
          Next
        End If
        ' The counter restarts because links use their own "ScriptLink" key prefix.
        cnt = 1
        If ScriptLinks IsNot Nothing Then
          For Each s As String In ScriptLinks
            ScriptManager.RegisterClientScriptInclude(Page, Me.GetType, "ScriptLink" & ClientID & cnt.ToString, s)
            cnt += 1
          Next
        End If
      End If
    End If
    ' This runs on every PreRender, design mode included, after the scripts are registered.
    If moHostHandler IsNot Nothing Then moHostHandler.ApplyLanguage()
#End Region
  End Sub

#Region "Included for Paypoint compatibility"
  Protected ReadOnly Property LanguageMetaDataObject() As Object
    Get
      If moHostHandler IsNot Nothing Then Return moHostHandler.LanguageMetaData
      Return Nothing
    End Get
  End Property
#End Region
#Region "Script Management"
  ''' <summary>
  ''' Pass in a string array of URLs.  Same as PartEditorBase scripts option; use this instead of the overridable method.
  ''' Recommended alternative is to the script management methods of System.Web.UI.ScriptManager.
  ''' </summary>
  <Obsolete("Recommended alternative is to the script management methods of System.Web.UI.ScriptManager")>
  Public Overridable ReadOnly Property ScriptLinks() As String() Implements INetCommunityControls.ScriptLinks
    Get
      Return New String() {}
    End Get
  End Property

  ''' <summary>
  ''' Pass in a string array of scripts to load.  Same as PartEditorBase scripts option; use this instead of the overridable method.
  ''' </summary>
  ''' <remarks>Recommended alternative is to the script management methods of System.Web.UI.ScriptManager.</remarks>
  <Obsolete("Recommended alternative is to the script management methods of System.Web.UI.ScriptManager")>
  Public Overridable ReadOnly Property Scripts() As String() Implements INetCommunityControls.Scripts
    Get
      Return New String() {}
    End Get
  End Property
#End Region

  Public Property ValidationGroup As String
    Get
      Return mValidationGroup
    End Get
    Set(value As String)
      mValidationGroup = value
    End Set
  End Property

  ''' <summary>
  ''' Given an UpdatePanel ClientId, determine if a given control (i.e. - the control calling this method)
  ''' is within the page callback scope of the current execution context.
  ''' </summary>
  ''' <param name="UpdatePanelClientId">The UpdatePanel.ClientId value of the instance of the UpdatePanel that might represent the control
  ''' where the web part resides.  This URL must include all underscores ("_"), not $s that you might see in the Request.Form property.</param>
  ''' <remarks>This can be used to identify if the "scope of the callback" is within a given
  ''' UpdatePanel as a result of the page being loaded, or if a given control existing on the
  ''' page is at least a child of the calling control.  The UpdatePanelClientId can be determined
  ''' by evaluating child IDs provided by the "Request.Form" object during an AJAX callback procedure.</remarks>
  Protected Function IsCallbackForThisPanel(UpdatePanelClientId As String) As Boolean
    Dim sm As ScriptManager = scriptmanager.GetCurrent(Page)
    If sm IsNot Nothing AndAlso sm.IsInAsyncPostBack Then
      ' The ScriptManager's form field is named with "$" separators. Its first "|" segment names
      ' the updating panel, for example "ctl00$up1|ctl00$btn" gives "ctl00_up1" once "$" is
      ' replaced.
      Dim smClientID As String = sm.ClientID.Replace(ClientIDSeparator, "$"), SourceControlList As String() = Page.Request.Form(smClientID).Split("|"), sSourceControl As String = ""
      If SourceControlList.Length > 0 Then sSourceControl = SourceControlList(0).Replace("$", "_")
      If sSourceControl = UpdatePanelClientId Then Return True
      'Traverse the control structure "up".  If it exists anywhere up in the DOM, then yes.  If not, then no.
      Dim c As Control = Parent
      While c IsNot Nothing
        If c.ClientID = sSourceControl Then Return True
        c = c.Parent
      End While
      Return False
    End If
    ' False on full postbacks and when the page has no ScriptManager.
    Return False
  End Function

  Public Overridable ReadOnly Property isBBSPApproved As Boolean
    Get
      ' False unless a derived part overrides it.
      Return False
    End Get
  End Property

End Class
End Namespace
