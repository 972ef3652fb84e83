' Renders a div-based page part with a heading bar (title on the left, an edit link on the right),
' a content area filled from ContentTemplate, and a hidden dialog area filled from DialogTemplate.
' Child controls are built lazily in CreateChildControls, so accessors that touch child controls
' call EnsureChildControls first, while dialog sizing and switches live in ViewState. At PreRender
' the control decides whether the edit link shows, includes either the Ext JS or jQuery client
' script, and registers a startup script that wires the link to the dialog. The client save call
' posts back with the UPE_SAVE argument, which RaisePostBackEvent turns into the Save event.
Imports Eltelix.Web.Content.ArtifactSystem
Imports System.web
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace ServerControls


    ''' <summary>
    ''' Implementing INamingContainer prefixes the fixed child IDs with this control's ID, so
    ''' several parts on one page get distinct client IDs; IPostBackEventHandler lets the generated
    ''' save script post back to this control.
    ''' </summary>
    <DefaultProperty("Title"), _
    ToolboxData("<{0}:UserPagePart runat=server></{0}:UserPagePart>")> _
    Public Class UserPagePart
        Inherits WebControl
        Implements INamingContainer, IPostBackEventHandler

        Private mpnlHeading As Panel
        Private mpnlLeft As Panel
        Private mpnlRight As Panel
        Private mEditLink As HyperLink
        Private mlblTitle As Label
        Private mEditDialog As Control
        Private mDialogTemplateContainer As Panel
        Private mContentTemplateContainer As Panel

        Private Const JQUERY_DEFAULT_CSS As String = "~/client/styles/jquery/redmond/jquery-ui-1.7.2.custom.css"
        Private Const DEFAULT_EDIT_BTN_TEXT As String = "edit"

#Region "Postback Event Constants"
        ''' <summary>
        ''' Event argument emitted by the client save script and matched in RaisePostBackEvent; both
        ''' sides depend on this same value.
        ''' </summary>
        Private Const Postback_EditSave As String = "UPE_SAVE"
#End Region

        Public mDialogTemplate As ITemplate
        Public mContentTemplate As ITemplate

#Region "Event Handlers"

        ''' <summary>
        ''' Raised through OnSave when the client dialog posts back with the save argument; handlers
        ''' can read the values posted by the dialog template's controls.
        ''' </summary>
        Public Event Save As EventHandler

#Region "INamingContainer interface"
        ''' <summary>
        ''' Panel that is also a naming container, so controls instantiated from the content and
        ''' dialog templates get IDs scoped under their own panel and cannot clash with each other.
        ''' </summary>
        <Browsable(False)> _
        Public Class NamingPanel
            Inherits Panel
            Implements INamingContainer
        End Class
#End Region

#End Region

#Region "Properties"
        ''' <summary>
        ''' Read only in CreateChildControls, so the template has to be assigned before child
        ''' controls are created; a single instance lets the page reference template controls
        ''' directly.
        ''' </summary>
        <Browsable(False), PersistenceMode(PersistenceMode.InnerProperty), TemplateInstance(TemplateInstance.Single)> _
        Public Property DialogTemplate() As ITemplate
            Get
                Return mDialogTemplate
            End Get

            Set(ByVal Value As ITemplate)
                mDialogTemplate = Value
            End Set
        End Property

        <Browsable(False), PersistenceMode(PersistenceMode.InnerProperty), TemplateInstance(TemplateInstance.Single)> _
        Public Property ContentTemplate() As ITemplate
            Get
                Return mContentTemplate
            End Get

            Set(ByVal Value As ITemplate)
                mContentTemplate = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored in the title label rather than in ViewState, so reading or writing it forces
        ''' child controls to exist, and the label's own state carries the value across postbacks.
        ''' </summary>
        <Bindable(True), Category("Appearance"), DefaultValue(""), Localizable(True)> _
        Public Property Title() As String
            Get
                EnsureChildControls()
                Return mlblTitle.Text
            End Get

            Set(ByVal Value As String)
                EnsureChildControls()
                mlblTitle.Text = Value
            End Set
        End Property

        ''' <summary>
        ''' An empty link text reads back as the default, so setting "" returns "edit".
        ''' </summary>
        <Localizable(True), Category("Appearance"), Bindable(True), DefaultValue(DEFAULT_EDIT_BTN_TEXT)> _
        Public Property EditButtonText As String
            Get
                EnsureChildControls()
                If Len(mEditLink.Text) = 0 Then
                    Return DEFAULT_EDIT_BTN_TEXT
                Else
                    Return mEditLink.Text
                End If
            End Get

            Set(ByVal Value As String)
                EnsureChildControls()
                mEditLink.Text = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns an empty string when unset, which PreRender turns into the script value
        ''' undefined; a set value is written into the script unquoted, so it has to be a valid
        ''' script literal such as 300.
        ''' </summary>
        <Localizable(True), Category("Appearance"), DefaultValue("200px")> _
        Public Property DialogHeight As String
            Get
                Dim cHeight As Object = ViewState("DialogHeight")
                If cHeight Is Nothing Then
                    Return String.Empty
                Else
                    Return CType(cHeight, String)
                End If
            End Get

            Set(ByVal Value As String)
                ViewState("DialogHeight") = Value
            End Set
        End Property

        <Localizable(True), Category("Appearance"), DefaultValue("200px")> _
        Public Property DialogWidth As String
            Get
                Dim cWidth As Object = ViewState("DialogWidth")
                If cWidth Is Nothing Then
                    Return String.Empty
                Else
                    Return CType(cWidth, String)
                End If
            End Get

            Set(ByVal Value As String)
                ViewState("DialogWidth") = Value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to False, so the edit link stays hidden unless a page turns it on.
        ''' </summary>
        <Bindable(True), Category("Behavior"), DefaultValue(False), Localizable(True)> _
        Public Property EditEnabled() As Boolean
            Get
                If ViewState("EditEnabled") Is Nothing Then
                    Return False
                Else
                    Return CType(ViewState("EditEnabled"), Boolean)
                End If
            End Get

            Set(ByVal Value As Boolean)
                ViewState("EditEnabled") = Value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to True, selecting the Ext JS client editor; False switches to the jQuery
        ''' editor script and adds a Title attribute to the dialog container.
        ''' </summary>
        <Category("Behavior"), Bindable(False), DefaultValue(True), Localizable(True)> _
        Public Property UseExtJs() As Boolean
            Get
                If ViewState("UseExtJs") Is Nothing Then
                    Return True
                Else
                    Return CType(ViewState("UseExtJs"), Boolean)
                End If
            End Get

            Set(ByVal Value As Boolean)
                ViewState("UseExtJs") = Value
            End Set
        End Property

        <Bindable(True), Category("Appearance"), DefaultValue(JQUERY_DEFAULT_CSS), Localizable(True)> _
        Public Property JQueryCssPath As String
            Get
                Dim cJQueryCssPath As Object = ViewState("JQueryCssPath")
                If cJQueryCssPath Is Nothing Then
                    Return JQUERY_DEFAULT_CSS
                Else
                    Return CType(cJQueryCssPath, String)
                End If
            End Get

            Set(ByVal Value As String)
                ViewState("JQueryCssPath") = Value
            End Set
        End Property

        <Browsable(False)> _
        Public ReadOnly Property DialogTemplateContainer() As Panel
            Get
                EnsureChildControls()
                Return mDialogTemplateContainer
            End Get
        End Property

        ''' <summary>
        ''' Heading, title and tasks panels are exposed so a page can add controls or styles to
        ''' them; each getter creates child controls first.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property HeadingPanel() As Panel
            Get
                EnsureChildControls()
                Return mpnlHeading
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property TitlePanel() As Panel
            Get
                EnsureChildControls()
                Return mpnlLeft
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property TasksPanel() As Panel
            Get
                EnsureChildControls()
                Return mpnlRight
            End Get
        End Property

        <Browsable(False)> _
        Public Property EditDialog() As Control
            Get
                EnsureChildControls()
                Return mEditDialog
            End Get

            Set(ByVal Value As Control)
                EnsureChildControls()
                mEditDialog = Value
            End Set
        End Property

#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Redirects the browser to the current raw URL, query string included, so the page reloads
        ''' as a fresh GET and posted form state is discarded; Response.Redirect ends the current
        ''' response.
        ''' </summary>
        Public Sub RefreshPage()
            Me.Page.Response.Redirect(System.Web.HttpContext.Current.Request.RawUrl)
        End Sub
#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Clears existing children first so a repeated call rebuilds one tree; heading, content
        ''' container and dialog container are added in that order, which is also their render
        ''' order.
        ''' </summary>
        Protected Overrides Sub CreateChildControls()
            Me.Controls.Clear()

            mpnlHeading = New Panel()
            If Len(mpnlHeading.CssClass) = 0 Then
                mpnlHeading.CssClass = "UPPartEditToolbar"
            End If


            mpnlLeft = New Panel()
            With mpnlLeft
                .CssClass = "UPPartEditToolbarTitle"
                .Style.Add("float", "left")
            End With

            mlblTitle = New Label
            mpnlLeft.Controls.Add(mlblTitle)

            mpnlRight = New Panel()
            With mpnlRight
                .CssClass = "UPPartEditToolbarTasks"
                .Style.Add(HtmlTextWriterStyle.TextAlign, "right")
            End With

            mEditLink = New HyperLink
            With mEditLink
                .ID = "UserPagePartEditLink1"
                .Text = DEFAULT_EDIT_BTN_TEXT
            End With
            mpnlRight.Controls.Add(mEditLink)

            mpnlHeading.Controls.Add(mpnlLeft)
            mpnlHeading.Controls.Add(mpnlRight)
            ' The clearing div ends the left float so the content area renders below the heading
            ' bar.
            mpnlHeading.Controls.Add(New LiteralControl("<div style=""clear:both""></div>"))


            Me.Controls.Add(mpnlHeading)

            mContentTemplateContainer = New NamingPanel()
            With mContentTemplateContainer
                .ID = "UserPagePartContent1"
            End With
            Me.Controls.Add(mContentTemplateContainer)


            If ContentTemplate IsNot Nothing Then
                ContentTemplate.InstantiateIn(mContentTemplateContainer)
            End If

            ' The x-hidden class keeps the dialog markup out of view until the client script opens
            ' it.
            mDialogTemplateContainer = New NamingPanel()
            With mDialogTemplateContainer
                .ID = "UserPagePartDialog1"
                .CssClass = "x-hidden"
            End With
            Me.Controls.Add(mDialogTemplateContainer)

            ' Template content goes into an inner body panel rather than into the container
            ' itself, so the client script can treat the container as the dialog shell.
            Dim mDialogTemplateBody As NamingPanel
            mDialogTemplateBody = New NamingPanel()
            With mDialogTemplateBody
                .CssClass = "x-window-body"
                .ID = "UserPagePartDialogBody"
            End With
            mDialogTemplateContainer.Controls.Add(mDialogTemplateBody)

            If DialogTemplate IsNot Nothing Then
                DialogTemplate.InstantiateIn(mDialogTemplateBody)
            End If
        End Sub

#End Region


        ''' <summary>
        ''' The stylesheet is added before any early return, so it is registered even when no dialog
        ''' exists.
        ''' </summary>
        Private Sub UserPagesPartHeading_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

            'register the jquery style
            API.NetCommunity.Current().Pages.CurrentPage.AddStylesheet(Me.Page.ResolveUrl(JQueryCssPath))

            Dim isEditMode As Boolean = False
            ' A query-string key named after the default link text with the value "4" marks edit
            ' mode, and the link then hides even when EditEnabled is True; with EditEnabled True
            ' and no such key the link shows.
            If Me.Page.Request.QueryString(DEFAULT_EDIT_BTN_TEXT) IsNot Nothing Then
                If Me.Page.Request.QueryString(DEFAULT_EDIT_BTN_TEXT) = "4" Then
                    isEditMode = True
                End If
            End If
            mEditLink.Visible = IIf((EditEnabled = False OrElse isEditMode = True), False, True)

            ' When the dialog container holds controls it becomes the EditDialog, replacing any
            ' value set through the property.
            If (mDialogTemplateContainer IsNot Nothing AndAlso mDialogTemplateContainer.Controls.Count > 0) Then
                EditDialog = mDialogTemplateContainer
            End If

            ' Without a dialog no script is included or started, so the edit link has no client
            ' behaviour.
            If EditDialog Is Nothing Then
                Return
            End If

            If (UseExtJs) Then
                ' The include key is per type, so with several parts on one page the script file
                ' is included once.
                ScriptManager.RegisterClientScriptInclude(Me, Me.GetType(), "UserPartEditControllerExt", ResolveUrl("~/Client/Scripts/userPartEditControllerExt.js"))
            Else

                ScriptManager.RegisterClientScriptInclude(Me, Me.GetType(), "UserPartEditController", ResolveUrl("~/Client/Scripts/userPartEditController.js"))

                'Add attribute to dialog template container for JQuery Title if does not exist. This version 1.7 of jQuery uses title as the title
                If (mDialogTemplateContainer.Attributes("Title") Is Nothing) Then
                    ' Added only when absent, so a Title attribute set by the page is kept.
                    mDialogTemplateContainer.Attributes.Add("Title", Me.Title)
                End If
            End If

            ' Postback reference that targets this control with the save argument; it becomes the
            ' body of the client doEditSave function.
            Dim cbReference As String = Me.Page.ClientScript.GetPostBackEventReference(Me, Postback_EditSave)

            Dim startupScript As String = ""
            If UseExtJs Then
                ' Declares a script variable named after this control's ClientID, passing the
                ' dialog and link client IDs, height, width, and the title with apostrophes
                ' backslash-escaped so it stays inside the quoted string, e.g. Sale's becomes
                ' 'Sale\'s'.
                startupScript &= String.Format("var {0} = new MIVOTRAUserPartEditorExtJs('{1}', '{2}', {3}, {4}, '{5}');", Me.ClientID, EditDialog.ClientID, mEditLink.ClientID, IIf(String.IsNullOrEmpty(DialogHeight), "undefined", DialogHeight), IIf(String.IsNullOrEmpty(DialogWidth), "undefined", DialogWidth), Me.Title.Replace("'", "\'"))

                ' Doubled braces are literal braces in String.Format, so this emits function() {
                ' postback call }.
                startupScript &= String.Format("{0}.doEditSave = function() {{ {1} }};", Me.ClientID, cbReference)
                startupScript &= String.Format("Ext.onReady({0}.ExtJsReady);", Me.ClientID)
            Else
                ' Same wiring for the jQuery editor without the title argument, which this branch
                ' carries in the container's Title attribute.
                startupScript &= String.Format("var {0} = new MIVOTRAUserPartEditor('{1}', '{2}', {3}, {4});", Me.ClientID, EditDialog.ClientID, mEditLink.ClientID, IIf(String.IsNullOrEmpty(DialogHeight), "undefined", DialogHeight), IIf(String.IsNullOrEmpty(DialogWidth), "undefined", DialogWidth))
                startupScript &= String.Format("{0}.doEditSave = function() {{ {1} }};", Me.ClientID, cbReference)
                startupScript &= String.Format("$(document).ready({0}.jQueryReady);", Me.ClientID)
            End If


            ' Keyed by ClientID so each part registers its own startup script; True has
            ' ScriptManager wrap it in script tags.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), Me.ClientID, startupScript, True)
        End Sub

        Protected Overridable Sub OnSave(ByVal e As EventArgs)
            RaiseEvent Save(Me, e)
        End Sub

        ''' <summary>
        ''' Compares case-insensitively by upper-casing the argument, so upe_save also raises Save;
        ''' any other argument is ignored.
        ''' </summary>
        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements System.Web.UI.IPostBackEventHandler.RaisePostBackEvent
            Dim cEventType As String = eventArgument.ToUpper
            If cEventType = Postback_EditSave Then
                OnSave(New EventArgs())
            End If
        End Sub

        ''' <summary>
        ''' Renders the outer element as a div instead of the WebControl default span.
        ''' </summary>
        Protected Overrides ReadOnly Property TagKey() As System.Web.UI.HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property


    End Class

End Namespace
