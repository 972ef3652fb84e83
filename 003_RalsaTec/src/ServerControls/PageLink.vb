' Lets a user pick a page through client script and keeps the pick in four hidden inputs: page
' name, page id, tab id and content type filter. On the first request SetupCurrentLink looks up
' the page name from PageID and seeds the hidden inputs. On each postback Databind copies the
' hidden values back into the properties, so picks made in the browser survive. PreRender wires
' the label and buttons to client functions and emits a per-instance JavaScript object that points
' the script at the child controls. The Remove button raises Removed and clears the pick, and
' RaisePostBackEvent raises Changed with the posted values.
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports RalsaTec.Utility
Imports Eltelix.AppFx.WebAPI

Namespace ServerControls
  <ToolboxData("<{0}:PageLink runat=server></{0}:PageLink>")> _
  Public Class PageLink
    Inherits ServerControlBase

    Protected lblPageLink As Label
    Protected lblReqFldMrkr As Label
    Protected btnChange As HtmlControls.HtmlButton
    Protected btnRemove As Button

    Protected txtPageName As HtmlControls.HtmlInputHidden
    Protected txtPageID As HtmlControls.HtmlInputHidden
    Protected txtTabID As HtmlControls.HtmlInputHidden
    Protected txtContentTypeFilterId As HtmlControls.HtmlInputHidden

    Private mi_PageId As Integer
    Private mi_TabId As Integer
    Private ms_PageName As String
    Private mb_CanDelete As Boolean
    Private mb_Required As Boolean
    Private mi_ContentTypeFilter As Integer

    Private Const TOOL_TIP As String = "Click here to browse to this page in another window"
    ''' <summary>
    ''' Used in place of the page id when no page is picked, both in the browse URL and in
    ''' REPLACE_STRING.
    ''' </summary>
    Private Const DEFAULT_PAGE_ID As Integer = 999999999

    ''' <summary>
    ''' Raised before the stored values are cleared, so handlers receive the page that is being
    ''' removed.
    ''' </summary>
    Public Event Removed(ByVal pl As PageLink, ByVal args As PageLinkArgs)

    Public Class PageLinkArgs
      Inherits EventArgs
      Public iPageID, iTabID As Integer
      Public sPageName As String

      Public Sub New(ByVal PageID As Integer, ByVal TabID As Integer, ByVal sName As String)
        Me.iPageID = PageID
        Me.iTabID = TabID
        Me.sPageName = sName
      End Sub
    End Class

    Public Event Changed(ByVal pl As PageLink, ByVal args As PageLinkArgs)

    Protected Overrides ReadOnly Property CallBackFunctionName() As String
      Get
        ' Built from ClientID, so every instance on a page gets its own notify function name.
        Return "PageLinkNotify_" & Me.ClientID & "()"
      End Get
    End Property

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      Me.EnsureChildControls()
      ' Must follow EnsureChildControls, because Databind reads and writes the hidden inputs.
      Databind()
    End Sub

    ' Remove the binding logic into this separate method so that we
    ' can prevent it from being overwritten in postbacks
    Private Sub Databind()
      If Me.Page.IsPostBack Then
        ' Store id and tabid of page.
        PageID = CInt(Val(txtPageID.Value))
        TabID = CInt(Val(txtTabID.Value))
        ContentTypeFilter = CInt(Val(txtContentTypeFilterId.Value))
        PageName = txtPageName.Value

        ' Do a check to see if the name is null(null strings have been aknowledged as
        ' OK given certain edge cases) AND the pageId is also null.
        If PageID > 0 AndAlso Len(txtPageName.Value) > 0 Then
          ' The name came back from the browser, so it is HTML-encoded before it becomes label
          ' text.
          SetupExistingPageLink(lblPageLink, Me.Page.Server.HtmlEncode(txtPageName.Value))
        Else
          ' PageId not found
          SetupNewPageLink()
        End If

        SetupEditImageVisibility(PageID > 0)
      Else
        SetupCurrentLink()
      End If
    End Sub

    Private Sub SetupCurrentLink()
      If PageID > 0 Then
        ' Runs only on the first request; later requests take the name from the hidden input and
        ' do not look it up again.
        Dim sPageName As String = DesignHostControl.API.Pages.GetName(PageID, TabID)
        SetupEditImageVisibility(True)
        SetupExistingPageLink(lblPageLink, sPageName)
      Else
        SetupNewPageLink()
      End If

      ' Initialize the link hrefs(hidden value).
      txtPageName.Value = lblPageLink.Text
      txtPageID.Value = CStr(PageID)
      txtTabID.Value = CStr(TabID)
      txtContentTypeFilterId.Value = CStr(ContentTypeFilter)
    End Sub

    Private Sub SetupExistingPageLink(ByVal oPageLink As Label, ByVal sName As String)
      With oPageLink
        .Text = sName
        ' Attributes.Add replaces any earlier onclick, so the last Setup call made in a request
        ' decides whether a click previews the page or opens the picker.
        .Attributes.Add("onclick", GetPreviewPageScript)
        .ToolTip = TOOL_TIP
      End With
    End Sub

    Private Sub SetupEditImageVisibility(ByVal bVisible As Boolean)
      ' Hides the button with CSS instead of Visible, so it is still rendered and client script
      ' can show it later.
      Dim sDisplay As String = CStr(IIf(bVisible, "inline", "none"))
      btnChange.Style.Add("display", sDisplay)
    End Sub

    Private Sub SetupDeleteImageVisibility(ByVal bVisible As Boolean)
      Dim sDisplay As String = CStr(IIf(bVisible, "inline", "none"))
      btnRemove.Style.Add("display", sDisplay)
    End Sub

    Private Sub SetupNewPageLink()
      SetupEditImageVisibility(False)
      With lblPageLink
        .Text = "Click here to select a page"
        .Attributes.Add("onclick", GetPagePickerScript)
      End With
      SetupDeleteImageVisibility(False)
    End Sub

    ' Return the script for clicking the page link to preview.
    Private Function GetPreviewPageScript() As String
      Return "previewPage('" & Me.ID & "');"
    End Function

    ' Return the script for the change link and set page link.
    Private Function GetPagePickerScript() As String
      Dim oSB As New StringBuilder
      With oSB
        ' PreRender removes the trailing "return false;" before it reuses this text on the Change
        ' button.
        .Append("SelectPage('" & Me.ID & "'); return false;")
      End With
      Return oSB.ToString
    End Function

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
      ' Add mouseover events to the page label
      With lblPageLink.Attributes
        .Add("onmouseover", "doLinkMouseOver(this)")
        .Add("onmouseout", "doLinkMouseOut(this)")
      End With

      lblPageLink.Style("cursor") = "pointer"

      ' Add a javascript onclick method to the change button (in addition to the click event below).
      btnChange.Attributes.Add("onclick", Replace(GetPagePickerScript(), "return false;", "") & GetCallBackScript() & "; return false;")

      ' Show required marker.
      lblReqFldMrkr.Visible = Required

      ' Toggle ability to delete existing link
      SetupDeleteImageVisibility(CanDelete AndAlso GetPageId() > 0)

      ' Client-Side Scripts
      ScriptManager.RegisterClientScriptInclude( _
        Page, _
        Me.GetType, _
        "PageLinkScript", _
        Page.ResolveUrl("Client/Scripts/PageLink.js"))
      ' The key includes the control ID, so each instance emits its own clientVars object; two
      ' instances with the same ID would collide.
      ScriptManager.RegisterClientScriptBlock( _
        Page, _
        Me.GetType(), _
        Me.ID & "ClientVars", _
        ClientVariables, _
        True)
    End Sub

    Private Function GetPageId() As Integer
      ' A positive property wins; otherwise the hidden input is parsed with Val, which gives 0
      ' when it is empty.
      Return CInt(IIf(PageID > 0, PageID, Val(txtPageID.Value)))
    End Function

    Private Function ClientVariables() As String
      Dim oSB As New StringBuilder
      With oSB
        .Append("var ")
        ' Produces, for example, "var pl1clientVars = {...};", which client script looks up by
        ' control ID.
        .Append(Me.ID & "clientVars = {")
        .Append("PAGE_LINK_ID:'" & lblPageLink.ClientID & "', ")
        .Append("IMG_EDIT_LINK:'" & btnChange.ClientID & "', ")
        .Append("IMG_DELETE_LINK:'" & btnRemove.ClientID & "', ")
        .Append("TOOL_TIP:'" & TOOL_TIP & "', ")
        .Append("TXT_PAGENAME:'" & txtPageName.ClientID & "', ")
        .Append("TXT_PAGEID:'" & txtPageID.ClientID & "', ")
        .Append("TXT_TABID:'" & txtTabID.ClientID & "', ")
        .Append("TXT_CONTENTTYPEFILTERID:'" & txtContentTypeFilterId.ClientID & "', ")
        ' The page name is passed through ReplaceSpecialChars before it is placed inside a quoted
        ' JavaScript string.
        .Append("PAGE_LINK_PAGENAME:'" & SharedUtilities.ReplaceSpecialChars(txtPageName.Value) & "', ")
        ' The numeric ids are emitted as quoted strings, not numbers.
        .Append("PAGE_LINK_PAGEID:'" & CInt(Val(txtPageID.Value)) & "', ")
        .Append("PAGE_LINK_PAGE_TABID:'" & CInt(Val(txtTabID.Value)) & "', ")
        .Append("PAGE_LINK_CONTENTTYPEFILTERID:'" & CInt(Val(txtContentTypeFilterId.Value)) & "', ")
        ' Lowercases "True" or "False" into a JavaScript boolean literal.
        .Append("mbCanDelete:" & LCase(CanDelete.ToString()) & ", ")
        Dim iPgid As Integer
        If PageID > 0 Then
          iPgid = PageID
        Else
          iPgid = DEFAULT_PAGE_ID
        End If
        .Append("msBrowseUrl:'" & DesignHostControl.API.Pages.BuildStandardLink(iPgid, 0) & "', ")
        ' With PageID 0 this emits "pid=999999999", which matches the pid in the browse URL built
        ' with the same value.
        .Append("REPLACE_STRING:'pid=" & iPgid & "'")
        .Append("};")
      End With
      Return oSB.ToString
    End Function

    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      RaiseEvent Removed(Me, New PageLinkArgs(PageID, TabID, PageName))
      ' The hidden inputs and properties are reset so that the next postback's Databind sees no
      ' page.
      SetupNewPageLink()
      ' Set initial values for text boxes.
      txtPageName.Value = ""
      txtPageID.Value = "0"
      txtTabID.Value = "0"
      With Me
        .PageID = 0
        .PageName = ""
        .TabID = 0
      End With
    End Sub

#Region "Property Declarations"

    ''' <summary>
    ''' DefaultValue is designer metadata only; the backing field starts as False.
    ''' </summary>
    <Description("Allow pages to be removed."), _
     DefaultValue("True"), _
     EditorBrowsable(EditorBrowsableState.Always), _
     Browsable(True)> _
     Public Property CanDelete() As Boolean
      Get
        Return mb_CanDelete
      End Get
      Set(ByVal Value As Boolean)
        mb_CanDelete = Value
      End Set
    End Property

    <Description("Allows the page link grid to be filtered automatically based on the contentype ID set in this property."), _
      DefaultValue("-1"), _
      EditorBrowsable(EditorBrowsableState.Always), _
      Browsable(True)> _
      Public Property ContentTypeFilter() As Integer
      Get
        Return mi_ContentTypeFilter
      End Get
      Set(ByVal Value As Integer)
        mi_ContentTypeFilter = Value
      End Set
    End Property

    <Description("Selected Page ID."), _
      DefaultValue("-1"), _
      EditorBrowsable(EditorBrowsableState.Always), _
      Browsable(False)> _
      Public Property PageID() As Integer
      Get
        Return mi_PageId
      End Get
      Set(ByVal Value As Integer)
        mi_PageId = Value
      End Set
    End Property

    <Description("Selected Page Name."), _
    DefaultValue("None"), _
    EditorBrowsable(EditorBrowsableState.Always), _
    Browsable(False)> _
    Public Property PageName() As String
      Get
        Return ms_PageName
      End Get
      Set(ByVal Value As String)
        ms_PageName = Value
      End Set
    End Property

    <Description("Specifies whether the Page link is reqquired."), _
      EditorBrowsable(EditorBrowsableState.Always), _
      Browsable(True)> _
      Public Property Required() As Boolean
      Get
        Return mb_Required
      End Get
      Set(ByVal Value As Boolean)
        mb_Required = Value
      End Set
    End Property

    <Description("Selected Page Tab ID."), _
    EditorBrowsable(EditorBrowsableState.Always), _
    DefaultValue("None"), _
    Browsable(False)> _
    Public Property TabID() As Integer
      Get
        Return mi_TabId
      End Get
      Set(ByVal Value As Integer)
        mi_TabId = Value
      End Set
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
      Public Overrides ReadOnly Property Scripts() As String()
      Get
        ' The scripts are registered through ScriptManager in PreRender, so nothing is supplied
        ' here.
        Return Nothing
      End Get
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
      Public Overrides ReadOnly Property ScriptLinks() As String()
      Get
        Return Nothing
      End Get
    End Property

    Protected Overrides Sub CreateChildControls()
      ' The IDs assigned below make up the ClientIDs that ClientVariables passes to client script.
      lblPageLink = New Label
      With lblPageLink
        .ID = "lblPageLink"
      End With

      lblReqFldMrkr = New Label
      With lblReqFldMrkr
        .ID = "lblReqFldMrkr"
        .CssClass = "RequiredFieldMarker"
        .Text = "*"
      End With

      btnChange = New HtmlControls.HtmlButton
      With btnChange
        .ID = "btnChangePageLink"
        .Attributes.Add("class", "CommandButton")
        .InnerHtml = "Change"
      End With

      btnRemove = New Button
      With btnRemove
        .ID = "btnRemovePageLink"
        .CssClass = "CommandButton"
        .Text = "Remove"
        ' The handler is attached on every request, because the child controls are rebuilt each
        ' time.
        AddHandler btnRemove.Click, AddressOf btnRemove_Click
      End With


      txtPageName = New HtmlControls.HtmlInputHidden
      With txtPageName
        .ID = "txtPageName"
      End With

      txtPageID = New HtmlControls.HtmlInputHidden
      With txtPageID
        .ID = "txtPageID"
      End With

      txtTabID = New HtmlControls.HtmlInputHidden
      With txtTabID
        .ID = "txtTabID"
      End With

      txtContentTypeFilterId = New HtmlControls.HtmlInputHidden
      With txtContentTypeFilterId
        .ID = "txtContentTypeFilterId"
      End With

      With Controls
        .Add(lblPageLink)
        .Add(lblReqFldMrkr)
        .Add(btnChange)
        .Add(btnRemove)
        .Add(txtPageName)
        .Add(txtPageID)
        .Add(txtTabID)
        .Add(txtContentTypeFilterId)
      End With
    End Sub

    Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
      ' The hidden inputs are written outside the table, before it.
      txtPageName.RenderControl(output)
      txtPageID.RenderControl(output)
      txtTabID.RenderControl(output)
      txtContentTypeFilterId.RenderControl(output)
      ' Lays out one table row with three cells: the link label with its required marker, then
      ' Change, then Remove. The marker writes nothing when Required is False.
      With output
        .AddAttribute(HtmlTextWriterAttribute.Width, "100%", False)
        .AddAttribute(HtmlTextWriterAttribute.Border, "0", False)
        .RenderBeginTag(HtmlTextWriterTag.Table)
        .RenderBeginTag(HtmlTextWriterTag.Tr)
        .RenderBeginTag(HtmlTextWriterTag.Td)
        lblPageLink.RenderControl(output)
        lblReqFldMrkr.RenderControl(output)
        .RenderEndTag()

        .AddAttribute(HtmlTextWriterAttribute.Width, "60px", False)
        .RenderBeginTag(HtmlTextWriterTag.Td)
        btnChange.RenderControl(output)
        .RenderEndTag()

        .AddAttribute(HtmlTextWriterAttribute.Width, "60px", False)
        .RenderBeginTag(HtmlTextWriterTag.Td)
        btnRemove.RenderControl(output)
        .RenderEndTag()

        .RenderEndTag()
        .RenderEndTag()
      End With
    End Sub

#End Region

    Public Overrides ReadOnly Property CallBackArgument() As String
      Get
        Return "PageLink"
      End Get
    End Property

    Public Overrides Sub RaisePostBackEvent(ByVal eventArgument As String)
      ' The hidden values are converted with CInt, not Val, and eventArgument is not used.
      RaiseEvent Changed(Me, New PageLinkArgs(CInt(txtPageID.Value), CInt(txtTabID.Value), txtPageName.Value))
    End Sub

    Protected Overrides Function CallBackFunction() As String
      Return Nothing
    End Function
  End Class
End Namespace
