' Renders a div that holds an edit hyperlink, a panel filled from ContentTemplate and a hidden
' dialog panel filled from DialogTemplate. At PreRender it registers one of two client controller
' scripts, chosen by UseExtJs, plus a startup script that builds a client editor object from the
' control's IDs, CSS classes and texts. The client posts back with one of two event arguments;
' RaisePostBackEvent maps the save argument to the Save event. Some settings live in ViewState and
' survive postbacks, while the plain-field ones must be set again on every request. RefreshPage
' redirects to the current URL, optionally with chosen query-string keys removed.
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.Design
Imports System.Security.Permissions
Imports Eltelix.NetCommunity.WebService.Interfaces
Namespace ServerControls
<ToolboxData("<{0}:UserModalPart runat=server></{0}:UserModalPart>"), _
    DefaultProperty("Title")> _
Public Class UserModalPart
    Inherits WebControl
    Implements IPostBackEventHandler, INamingContainer

    ''' <summary>
    ''' Created in CreateChildControls. Every property that touches it calls EnsureChildControls
    ''' first, so it exists whenever they use it.
    ''' </summary>
    Private mEditLink As HyperLink
    ''' <summary>
    ''' Set during PreRender to the dialog panel; when it stays Nothing, no client script is
    ''' registered.
    ''' </summary>
    Private mEditDialog As Control
    Private mDialogTemplateContainer As Panel
    Private mContentTemplateContainer As Panel
    ''' <summary>
    ''' These plain fields are not kept in ViewState, so they hold only what markup or code assigns
    ''' during the current request.
    ''' </summary>
    Private mTitle As String
    Private mHeaderCSS As String
    Private mHeaderLabelCSS As String
    Private mDialogFormCSS As String
    Private mButtonPaneCSS As String
    Private mButtonCSS As String
    Private mValidationDivCSS As String
    Private mSavingDivCSS As String
    ''' <summary>
    ''' Starts empty so PreRender can call Replace on Message even when no message was set.
    ''' </summary>
    Private mMessage As String = String.Empty
    Private mMessageOnlyButtonText As String
    Private mSaveButtonText As String
    Private mCancelButtonText As String
    Private mCancelEventType As String
    Private mCancelEventHandlerReference As String
    Private Const JQUERY_DEFAULT_CSS As String = "~/client/styles/jquery/redmond/jquery-ui-1.7.2.custom.css"
    ''' <summary>
    ''' Also serves as the query-string key that PreRender reads, so it appears in the URL as
    ''' "edit".
    ''' </summary>
    Private Const DEFAULT_EDIT_BTN_TEXT As String = "edit"
    'Default values for properties when control is not in design mode
    Private Const DEFAULT_MESSAGEONLY_BTN_TEXT As String = "OK"
    ''' <summary>
    ''' RaisePostBackEvent upper-cases the incoming argument before comparing, so both of these
    ''' constants must stay all upper case to match.
    ''' </summary>
    Private Const Postback_Save As String = "UMP_EVENT_SAVE"
    Private Const Postback_WithOutSave As String = "UMP_EVENT_NOSAVE"

    ''' <summary>
    ''' Separates keys passed to RefreshPage; for example "a|b" removes both a and b from the query
    ''' string.
    ''' </summary>
    Public Const REFRESHPAGE_REQUEST_QUERYSTRING_KEYS_DELIMITER As Char = "|"
    Public Event Save As EventHandler


    ''' <summary>
    ''' Backing fields for the template properties. They are instantiated into their panels in
    ''' CreateChildControls, so they must be assigned before child controls are built.
    ''' </summary>
    Public mDialogTemplate As ITemplate
    Public mContentTemplate As ITemplate


    ''' <summary>
    ''' Passed to the client editor as its eleventh argument, written inside quotes, so the script
    ''' receives the number as text.
    ''' </summary>
    Public SaveFail As Integer = 0
    Public MessageDivClientID As String = String.Empty


    ''' <summary>
    ''' InnerProperty lets the template appear as a child element in markup, and Single means it is
    ''' instantiated once, so the controls inside it can be reached directly from the page.
    ''' </summary>
    <Browsable(False)> _
    <TemplateInstance(TemplateInstance.Single)> _
   <PersistenceMode(PersistenceMode.InnerProperty)> _
    Public Property DialogTemplate() As ITemplate
        Get
            Return mDialogTemplate
        End Get
        Set(ByVal value As ITemplate)
            mDialogTemplate = value
        End Set
    End Property

    <Browsable(False)> _
    <PersistenceMode(PersistenceMode.InnerProperty)> _
    <TemplateInstance(TemplateInstance.Single)> _
    Public Property ContentTemplate() As ITemplate
        Get
            Return mContentTemplate
        End Get
        Set(ByVal value As ITemplate)
            mContentTemplate = value
        End Set
    End Property
#Region "public attributes: Title, EditButtonText"
    <Bindable(True)> _
    <Category("Appearance")> _
    <DefaultValue("")> _
    <Localizable(True)> _
    Public Property Title() As String
        Get
            Return mTitle
        End Get
        Set(ByVal value As String)
            mTitle = value
        End Set
    End Property

    <Bindable(True)> _
    <Category("Appearance")> _
    <DefaultValue(DEFAULT_EDIT_BTN_TEXT)> _
    <Localizable(True)> _
    Public Property EditButtonText() As String
        Get
            ' The text is kept on the HyperLink itself. CreateChildControls sets it to "edit", so
            ' the fallback applies only when the text was later set to empty.
            EnsureChildControls() 'ensure viewstate has loaded
            If Len(mEditLink.Text) = 0 Then
                Return DEFAULT_EDIT_BTN_TEXT
            Else
                Return mEditLink.Text
            End If
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            mEditLink.Text = value
        End Set
    End Property
    <Bindable(True)> _
     <Category("Appearance")> _
     <DefaultValue(DEFAULT_EDIT_BTN_TEXT)> _
     <Localizable(True)> _
    Public Property EditButtonToolTip() As String
        Get
            EnsureChildControls() 'ensure viewstate has loaded
            ' Tooltip is read and written directly on the link, with no fallback value.
            Return mEditLink.ToolTip
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            mEditLink.ToolTip = value
        End Set
    End Property
#End Region

#Region "Dialog Options"
#Region "Dialog Sizing and Position"
    <Category("Appearance")> _
    <DefaultValue("200px")> _
    <Localizable(True)> _
       Public Property DialogHeight() As String
        Get
            ' Unset returns empty. PreRender then passes an unquoted undefined to the client. A
            ' set value is inserted without quotes, so it must be a valid script expression, such
            ' as 300.
            Dim retval As Object = ViewState("DialogHeight")
            If retval Is Nothing Then
                Return String.Empty
            Else
                Return CType(retval, String)
            End If
        End Get
        Set(ByVal value As String)
            ViewState("DialogHeight") = value
        End Set
    End Property
    <Category("Appearance")> _
    <DefaultValue("200px")> _
    <Localizable(True)> _
       Public Property DialogWidth() As String
        Get
            ' Same handling as DialogHeight: empty becomes undefined, and anything else is
            ' inserted into the script unquoted.
            Dim retval As Object = ViewState("DialogWidth")
            If retval Is Nothing Then
                Return String.Empty
            Else
                Return CType(retval, String)
            End If
        End Get
        Set(ByVal value As String)
            ViewState("DialogWidth") = value
        End Set
    End Property

    <Category("Appearance")> _
   <DefaultValue("center")> _
   <Localizable(True)>
    Public Property DialogPosition() As String
        Get
            ' Passed quoted as the twentieth client argument; unset gives an empty string.
            Dim retval As Object = ViewState("DialogPosition")
            If retval Is Nothing Then
                Return String.Empty
            Else
                Return CType(retval, String)
            End If
        End Get
        Set(ByVal value As String)
            ViewState("DialogPosition") = value
        End Set
    End Property
    <Category("Appearance")> _
    <DefaultValue("center")> _
   <Localizable(True)>
    Public Property DialogPositionElement() As String
        Get
            ' Passed quoted as the twenty-first client argument, right after DialogPosition.
            Dim retval As Object = ViewState("DialogPositionElement")
            If retval Is Nothing Then
                Return String.Empty
            Else
                Return CType(retval, String)
            End If
        End Get
        Set(ByVal value As String)
            ViewState("DialogPositionElement") = value
        End Set
    End Property

#End Region
#Region "Dialog Behavior"
    <Category("Behavior")> _
    <DefaultValue(True)> _
   <Localizable(True)>
    Public Property DialogSaveOnEnter() As Boolean

        Get
            ' Unset means True. The Boolean is written into the script inside quotes, so the
            ' client receives 'True' or 'False' as text.
            If ViewState("DialogSaveOnEnter") Is Nothing Then
                Return True
            Else
                Return CBool(ViewState("DialogSaveOnEnter"))
            End If
        End Get
        Set(ByVal value As Boolean)
            ViewState("DialogSaveOnEnter") = value
        End Set
    End Property
    <Category("Behavior")> _
  <DefaultValue(True)> _
 <Localizable(True)>
    Public Property DialogCloseOnEscape() As Boolean
        Get
            ' Written into the startup script the same way as DialogSaveOnEnter, as quoted text.
            If ViewState("DialogCloseOnEscape") Is Nothing Then
                'True will allow closing on escape as default
                Return True
            Else
                Return CBool(ViewState("DialogCloseOnEscape"))
            End If
        End Get
        Set(ByVal value As Boolean)
            ViewState("DialogCloseOnEscape") = value
        End Set
    End Property

#End Region
#End Region
    <Bindable(True)> _
    <Category("Behavior")> _
    <DefaultValue(False)> _
    <Localizable(True)> _
    Public Property EditEnabled() As Boolean
        Get
            ' Kept in ViewState, so a value set once survives postbacks; unset reads as False.
            If ViewState("EditEnabled") Is Nothing Then
                Return False
            Else
                Return CBool(ViewState("EditEnabled"))
            End If
        End Get
        Set(ByVal value As Boolean)
            ViewState("EditEnabled") = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the client path in PreRender. True registers the Ext controller script and an empty
    ''' startup script. False registers the other controller script, adds the title attribute and
    ''' builds the editor constructor call.
    ''' </summary>
    <Bindable(False)> _
    <Category("Behavior")> _
    <DefaultValue(True)>
    <Localizable(True)> _
    Public Property UseExtJs() As Boolean
        Get
            ' Unset means True; the DefaultValue attribute only steers designer
            ' persistence, not this getter.
            If ViewState("UseExtJs") Is Nothing Then
                Return True
            Else
                Return CBool(ViewState("UseExtJs"))
            End If
        End Get
        Set(ByVal value As Boolean)
            ViewState("UseExtJs") = value
        End Set
    End Property

#Region "Properties used for css clases and custom stylesheets"
    <Bindable(True)> _
    <Category("Appearance")> _
    <DefaultValue(JQUERY_DEFAULT_CSS)> _
    <Localizable(True)> _
    Public Property JQueryCssPath() As String
        Get
            ' Unset falls back to the jQuery stylesheet constant, so this never returns Nothing
            ' unless Nothing was explicitly stored.
            Dim retval As Object = ViewState("JQueryCssPath")
            If retval Is Nothing Then
                Return JQUERY_DEFAULT_CSS
            Else
                Return CType(retval, String)
            End If
        End Get
        Set(ByVal value As String)
            ViewState("JQueryCssPath") = value
        End Set
    End Property

#Region "CSS for dialog, container, and linkbutton"
    <Browsable(False)> _
    Public ReadOnly Property DialogTemplateContainer() As Panel
        Get
            ' Forces child creation so callers always get the built panel rather than Nothing.
            EnsureChildControls()
            Return mDialogTemplateContainer
        End Get
    End Property

    'Saves the dialog control
    <Browsable(False)> _
    Public Property EditDialog() As Control
        Get
            ' Both accessors build child controls first. PreRender overwrites this with the dialog
            ' panel whenever that panel has children.
            EnsureChildControls()
            Return mEditDialog
        End Get
        Set(ByVal value As Control)
            EnsureChildControls()
            mEditDialog = value
        End Set
    End Property
    'allows ASPX/CSS to set the css class for the link button
    <Bindable(True)> _
    <Category("Appearance")> _
    <DefaultValue("")> _
    <Localizable(True)> _
    Public Property EditLinkCSS() As String
        Get
            ' The CSS class lives on the HyperLink, so it persists with the link's own state
            ' across postbacks.
            EnsureChildControls()
            Return mEditLink.CssClass
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            mEditLink.CssClass = value
        End Set
    End Property

    ''' <summary>
    ''' This and the other CSS fields below are passed quoted, in order, as client arguments six to
    ''' ten.
    ''' </summary>
    <Bindable(True)> _
   <Category("Appearance")> _
   <DefaultValue("")> _
   <Localizable(True)> _
    Public Property HeaderCSS() As String
        Get
            Return mHeaderCSS
        End Get
        Set(ByVal value As String)
            mHeaderCSS = value
        End Set
    End Property

    <Bindable(True)> _
  <Category("Appearance")> _
  <DefaultValue("")> _
  <Localizable(True)> _
    Public Property HeaderLabelCSS() As String
        Get
            Return mHeaderLabelCSS
        End Get
        Set(ByVal value As String)
            mHeaderLabelCSS = value
        End Set
    End Property
    <Bindable(True)> _
    <Category("Appearance")> _
    <DefaultValue("")> _
    <Localizable(True)> _
    Public Property DialogFormCSS() As String
        Get
            Return mDialogFormCSS
        End Get
        Set(ByVal value As String)
            mDialogFormCSS = value
        End Set
    End Property

    <Bindable(True)> _
  <Category("Appearance")> _
  <DefaultValue("")> _
       <Localizable(True)> Public Property ButtonPaneCSS() As String
        Get
            Return mButtonPaneCSS
        End Get
        Set(ByVal value As String)
            mButtonPaneCSS = value
        End Set
    End Property
      <Bindable(True)> _
  <Category("Appearance")> _
  <DefaultValue("")> _
       <Localizable(True)> Public Property ButtonCSS() As String
        Get
            Return mButtonCSS
        End Get
        Set(ByVal value As String)
            mButtonCSS = value
        End Set
    End Property
#End Region

#End Region

#Region "User Control Properties passing information to dialog invisible text boxes"

    Public Property Message() As String

        Get
            ' The setter removes single quotes because the value is placed inside '...' in the
            ' startup script, and PreRender also escapes backslashes and CR/LF. Example: "it's
            ' done" followed by a line break becomes its done\n in the script. Assigning Nothing
            ' throws, since the setter calls Replace on it.
            Return mMessage
        End Get
        Set(ByVal value As String)
            mMessage = value.Replace("'", "")
        End Set
    End Property

    Public Property MessageOnly() As Boolean

        Get
            ' Kept in ViewState and passed as the twenty-fourth client argument; unset reads as
            ' False.
            If ViewState("MessageOnly") Is Nothing Then
                Return False
            Else
                Return CBool(ViewState("MessageOnly"))
            End If
        End Get
        Set(ByVal value As Boolean)
            ViewState("MessageOnly") = value
        End Set
    End Property
    <Bindable(True)> _
    <Category("Appearance")> _
    <DefaultValue("")> _
    <Localizable(True)> _
    Public Property MessageOnlyButtonText() As String

        Get
            ' A field that was never set is Nothing, and Visual Basic treats Nothing as equal to
            ' String.Empty here, so both an unset value and an empty value return "OK".
            If mMessageOnlyButtonText = String.Empty Then
                Return DEFAULT_MESSAGEONLY_BTN_TEXT
            Else
                Return mMessageOnlyButtonText
            End If
        End Get
        Set(ByVal value As String)
            mMessageOnlyButtonText = value
        End Set
    End Property

    <Bindable(True)> _
    <Category("Appearance")> _
    <DefaultValue("")> _
    <Localizable(True)> _
    Public Property ValidationDivCSS() As String
        Get
            ' Like the other quoted client arguments, only Message is escaped, so this and the
            ' following text values must not contain a single quote.
            Return mValidationDivCSS
        End Get
        Set(ByVal value As String)
            mValidationDivCSS = value
        End Set
    End Property

    <Bindable(True)> _
     <Category("Appearance")> _
     <DefaultValue("")> _
     <Localizable(True)> _
    Public Property SavingDivCSS() As String
        Get
            Return mSavingDivCSS
        End Get
        Set(ByVal value As String)
            mSavingDivCSS = value
        End Set
    End Property

    <Bindable(True)> _
    <Category("Appearance")> _
    <DefaultValue("")> _
    <Localizable(True)> _
    Public Property SaveButtonText() As String
        Get
            Return mSaveButtonText
        End Get
        Set(ByVal value As String)
            mSaveButtonText = value
        End Set
    End Property

    <Bindable(True)> _
     <Category("Appearance")> _
     <DefaultValue("")> _
     <Localizable(True)> _
    Public Property CancelButtonText() As String
        Get
            Return mCancelButtonText
        End Get
        Set(ByVal value As String)
            mCancelButtonText = value
        End Set
    End Property
    Public Property CancelEventHandlerReference() As String
        Get
            ' Passed quoted as the nineteenth client argument, after CancelEventType.
            Return mCancelEventHandlerReference
        End Get
        Set(ByVal value As String)
            mCancelEventHandlerReference = value
        End Set
    End Property
    Public Property CancelEventType() As String
        Get
            Return mCancelEventType
        End Get
        Set(ByVal value As String)
            mCancelEventType = value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Reloads the page and reloads the query strings from flushed list
    ''' </summary>
    ''' <param name="flushquerystring">if set to <c>true</c> [flushquerystring].</param>
    Public Sub RefreshPage(ByVal flushquerystring As Boolean, Optional ByVal keys As String = "")
        ' RawUrl holds the path plus the query string. Keys are removed only when the flag is
        ' True, keys is non-empty and the request has query keys; otherwise the redirect goes to
        ' the same URL.
        Dim sQuerystring As String = HttpContext.Current.Request.RawUrl

        If (flushquerystring) Then
            If Not String.IsNullOrEmpty(keys) AndAlso HttpContext.Current.Request.QueryString.HasKeys Then
                sQuerystring = Me.FlushQueryString(keys)
            End If
        End If

        ' Redirect with a single argument ends the current response, so code after a RefreshPage
        ' call does not run.
        Page.Response.Redirect(sQuerystring)
    End Sub

    ''' <summary>
    ''' Flush the query string
    ''' </summary>
    ''' <param name="keys"></param>
    ''' <remarks>
    ''' <example>
    ''' FlushQueryString("bbconsent-step|op-sponsor")
    ''' </example>
    ''' </remarks>
    ''' <returns></returns>
    Private Function FlushQueryString(ByVal keys As String) As String
        Dim iStartOfQueryString As Integer
        ' Splits on the pipe delimiter; for example "a|c" gives the keys a and c.
        Dim keysarray() As String = keys.Split(REFRESHPAGE_REQUEST_QUERYSTRING_KEYS_DELIMITER)
        Dim sourceQueryStringValue As String = String.Empty
        Dim finalQueryStringValue As String = String.Empty
        Dim queryStringItems As NameValueCollection
        Dim newQueryStringItems As String
        Dim returnValue As String

        ' This lookup needs RawUrl to contain '?', which RefreshPage's HasKeys check ensures
        ' before calling this function.
        iStartOfQueryString = HttpContext.Current.Request.RawUrl.IndexOf("?")
        returnValue = HttpContext.Current.Request.RawUrl

        If (iStartOfQueryString <> -1) Then
            ' Guards the case where '?' is the last character, which leaves the source string
            ' empty.
            If ((iStartOfQueryString + 1) < HttpContext.Current.Request.RawUrl.Length) Then
                sourceQueryStringValue = HttpContext.Current.Request.RawUrl.Substring(iStartOfQueryString + 1)
            End If
        End If

        ' Parsing decodes the pairs. Keys that are not present are ignored by Remove.
        queryStringItems = HttpUtility.ParseQueryString(sourceQueryStringValue)

        For Each key As String In keysarray
            queryStringItems.Remove(key)
        Next key

        ' True whenever there was any text after '?'. Each remaining key is re-encoded, and a key
        ' with several values gives one key=value pair per value, all joined by '&'.
        If sourceQueryStringValue.Count > 0 Then
            finalQueryStringValue = String.Join("&", Array.ConvertAll(Of String, String)(queryStringItems.AllKeys, _
            (Function(key) (String.Join("&", Array.ConvertAll(Of String, String)(queryStringItems.GetValues(key), _
            Function(v) String.Format("{0}={1}", HttpUtility.UrlEncode(key), HttpUtility.UrlEncode(v))))))))
        End If
        newQueryStringItems = String.Concat("?", finalQueryStringValue)

        ' Replaces everything from the first '?' onward. Example: "/p.aspx?a=1&b=2&c=3" with keys
        ' "a|c" becomes "/p.aspx?b=2". If every key is removed, the result ends in a bare "?".
        Return returnValue.Replace(returnValue.Substring(returnValue.IndexOf("?"c)), newQueryStringItems)
    End Function


    Protected Overrides Sub CreateChildControls()
        ' Clearing first keeps repeated calls from adding duplicate children.
        Controls.Clear()
        mEditLink = New HyperLink
        With mEditLink
            .ID = "UserModalPartEditLink1"
            .Text = DEFAULT_EDIT_BTN_TEXT
        End With
        Controls.Add(mEditLink)
        ' NamingPanel makes each panel its own ID scope, so controls inside the two templates get
        ' client IDs prefixed by their panel's ID and cannot collide.
        mContentTemplateContainer = New NamingPanel
        With mContentTemplateContainer
            .ID = "UserModalPartContent1"
            .CssClass = "BBModalEditForm"
        End With
        Controls.Add(mContentTemplateContainer)
        If Not ContentTemplate Is Nothing Then
            ContentTemplate.InstantiateIn(mContentTemplateContainer)

        End If
        mDialogTemplateContainer = New NamingPanel
        With mDialogTemplateContainer
            .ID = "UserModalPartDialog1"
            ' Inline display:none keeps the dialog hidden when the page first renders.
            .Style(HtmlTextWriterStyle.Display) = "none"
        End With
        Controls.Add(mDialogTemplateContainer)
        Dim dialogBodyPanel As NamingPanel = New NamingPanel
        With dialogBodyPanel
            .CssClass = "x-window-body"
            .ID = "UserModalPartDialogBody"
        End With
        ' The body panel is always added, so the dialog panel has at least one child even when
        ' DialogTemplate is Nothing.
        mDialogTemplateContainer.Controls.Add(dialogBodyPanel)
        If Not DialogTemplate Is Nothing Then
            DialogTemplate.InstantiateIn(dialogBodyPanel)
        End If
    End Sub

    ''' <summary>
    ''' Adds nothing to Panel except INamingContainer, which gives the template contents their own
    ''' naming scope.
    ''' </summary>
    <Browsable(False)> _
   Public Class NamingPanel
        Inherits Panel
        Implements INamingContainer
    End Class

    Private Sub UserModalPartHeading_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender

        'get value of edit pararameter from querystring
        'checks the querystring value for edit=4
        Dim editQS As Boolean = False
        If Not (Me.Page.Request.QueryString(DEFAULT_EDIT_BTN_TEXT) Is Nothing) Then
            If Me.Page.Request.QueryString(DEFAULT_EDIT_BTN_TEXT) = "4" Then editQS = True
        End If

        ' mEditLink will already exist as a Hyperlink control within the CreateChildControls sub

        mEditLink.Visible = True

        ' After CreateChildControls, this panel always holds the body panel, so the check passes
        ' and EditDialog becomes the dialog panel even without a DialogTemplate.
        If Not (mDialogTemplateContainer Is Nothing) Then
            If mDialogTemplateContainer.Controls.Count > 0 Then
                EditDialog = mDialogTemplateContainer
            End If
        End If

        ' With no dialog, nothing is registered and the link renders without client behavior.
        If EditDialog Is Nothing Then
            Exit Sub
        End If

        If Not UseExtJs Then
            ' Registering the include with this type and a fixed key means it is added once per
            ' page, even when several instances are present.
            ScriptManager.RegisterClientScriptInclude(Me, Me.GetType(), "UserModalController", ResolveUrl("~/Client/Scripts/userModalEditController.js"))
            ' Title is copied onto the panel's title attribute only when markup or code has not
            ' set one already.
            If mDialogTemplateContainer.Attributes("Title") Is Nothing Then
                mDialogTemplateContainer.Attributes.Add("Title", Title)
            End If
        Else
            ScriptManager.RegisterClientScriptInclude(Me, Me.GetType(), "userPartModalControllerExt", ResolveUrl("~/Client/Scripts/UserModalEditControllerExt.js"))
        End If

        ' Each reference is a script call that posts back to this control with the given argument,
        ' which ends up in RaisePostBackEvent.
        Dim eventSave As String = Page.ClientScript.GetPostBackEventReference(Me, Postback_Save)
        Dim eventCancel As String = Page.ClientScript.GetPostBackEventReference(Me, Postback_WithOutSave)
        Dim jsStartUp As String = ""

        If Not (UseExtJs) Then
            ' Builds the editor from twenty-five positional arguments. ClientID becomes both the
            ' script variable name and the first argument; for example, ClientID "ump1" yields
            ' "var ump1 = new MIVOTRAUserModalEditor('ump1', ...". The script then attaches
            ' doEditSave to the save postback call and hooks jQueryReady to document ready.
            jsStartUp += String.Format("var {0} = new MIVOTRAUserModalEditor('{1}', '{2}', {3}, {4}, '{5}', '{6}', '{7}', '{8}', '{9}', '{10}', '{11}', '{12}', '{13}', '{14}', '{15}', '{16}', '{17}', '{18}', '{19}', '{20}', '{21}', '{22}', '{23}', '{24}');", ClientID, EditDialog.ClientID, mEditLink.ClientID, IIf(String.IsNullOrEmpty(DialogHeight), "undefined", DialogHeight), IIf(String.IsNullOrEmpty(DialogWidth), "undefined", DialogWidth), HeaderCSS, HeaderLabelCSS, DialogFormCSS, ButtonPaneCSS, ButtonCSS, SaveFail, MessageDivClientID, Message.Replace("\", "\\").Replace(vbCr, "\r").Replace(vbLf, "\n"), ValidationDivCSS, SavingDivCSS, SaveButtonText, CancelButtonText, CancelEventType, CancelEventHandlerReference, DialogPosition, DialogPositionElement, DialogSaveOnEnter, DialogCloseOnEscape, MessageOnly, MessageOnlyButtonText)

            'formatstring to create script appended to the form when submission is saved
            jsStartUp += String.Format("{0}.doEditSave = function() {{ {1} }};", ClientID, eventSave)
            'Call jQuery ready function:
            jsStartUp += String.Format("$(document).ready({0}.jQueryReady);", ClientID)
        End If

        'AJAX requires the startupscript be passed via the script manager.
        ScriptManager.RegisterStartupScript(Page, Me.GetType(), ClientID, jsStartUp, True)
    End Sub


#Region "handling postback events for the save or cancel events"
    ''' <summary>
    ''' A derived class can override this to run code around the Save event; calling the base keeps
    ''' the event raised.
    ''' </summary>
    Protected Overridable Sub OnSave(ByVal e As EventArgs)
        RaiseEvent Save(Me, e)
    End Sub

    ''' <summary>
    ''' Does nothing here; it is the override point for a postback without saving.
    ''' </summary>
    Protected Overridable Sub OnNoSave(ByVal e As EventArgs)

    End Sub


    Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        ' Comparison is on the upper-cased argument, so "ump_event_save" also matches; any other
        ' argument is ignored.
        Select Case eventArgument.ToUpper()
            Case Postback_Save
                OnSave(New EventArgs)
            Case Postback_WithOutSave
                OnNoSave(New EventArgs)
        End Select
    End Sub

#End Region

    Protected Overrides ReadOnly Property TagKey() As System.Web.UI.HtmlTextWriterTag
        Get
            ' Makes the outer element a div, replacing the span that WebControl renders by
            ' default.
            Return HtmlTextWriterTag.Div
        End Get
    End Property
End Class
End Namespace
