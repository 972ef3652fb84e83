' A web control that shows the chosen query as a label with Change and Remove buttons, and keeps
' the query's id, name, type and system in hidden inputs that browser script can edit. Clicking
' Change runs a client SelectQuery script. The generated QueryChanged_ function then reads the
' hidden inputs, packs them into one tagged string and posts back, where RaisePostBackEvent parses
' it and raises Changed. Remove posts back through its own click handler, raises Removed and
' resets to the all-records text. Settings and the selection travel through view state, and Load
' builds the child controls before DataBind fills them.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Collections
Imports System.Text
Imports System.ComponentModel
Imports System.Web.Script.Serialization
Imports System.Resources
Imports System.Web.HttpUtility
Imports System.Collections.Generic

Imports System.Web.UI.Design
Imports Eltelix.AppFx.WebAPI


Namespace ServerControls

<ToolboxData("<{0}:QueryPicker runat=server></{0}:QueryPicker>"), DefaultProperty("AllRecordsText")> _
Public Class QueryPicker
    Inherits ServerControlBase

#Region " Important Declarations "
    ''' <summary>
    ''' The m-prefixed fields hold server-side values while the hidden inputs hold browser values;
    ''' the QueryId and QueryName getters let a non-empty hidden value win, but QueryType reads only
    ''' its field.
    ''' </summary>
    Private mi_QueryID As Integer
    Private ms_QueryName As String
    Private mi_QueryType As Integer
    Private mb_CanDelete As Boolean
    Private mb_Required As Boolean
    Private mAllRecordsText As String
    Private m_iBBSystem As EBBSystem
    Private mMultiUse As Boolean
    Private m_iEEQueryTypes() As Integer
    Private mb_ShowBBSystemOption As Boolean

    ' preserve existing values until new query is picked
    'Hold this value when preserving state so we know not to restore a default value
    Private mb_PrimaryLoad As Boolean = True

#End Region

    ''' <summary>
    ''' These tags mark the fields in the postback argument built by CallBackFunction, and
    ''' ParsePostBackArgument finds each one with IndexOf. None of the four is a substring of
    ''' another, so each search lands on its own tag.
    ''' </summary>
    Const QUERY_ID_TAG As String = "queryId"
    Const QUERY_NAME_TAG As String = "queryName"
    Const QUERY_TYPE_TAG As String = "queryType"
    Const QUERY_SYSTEM_TAG As String = "querySystem"


    ''' <summary>
    ''' The underlying values 0 and 1 are what pass through the hidden system input and view state;
    ''' RE, 0, is the default.
    ''' </summary>
    Enum EBBSystem
        RE
        EE
    End Enum

#Region " Properties "

    ''' <summary>
    ''' Includes the parentheses so it can be written as a call; GetCallBackScript strips them, and
    ''' callbackfunctionNameWithoutParens gives the bare name that SelectQuery receives as a
    ''' function reference.
    ''' </summary>
    Protected Overrides ReadOnly Property CallBackFunctionName() As String
        Get
            Return "QueryChanged_" & Me.ClientID & "()"
        End Get
    End Property

    Private Function callbackfunctionNameWithoutParens() As String
        Return "QueryChanged_" & Me.ClientID
    End Function

#End Region

#Region " Events "

    ''' <summary>
    ''' Both events carry a QueryPickerArgs built from the values current when they are raised.
    ''' </summary>
    Public Event Removed(ByVal ql As QueryPicker, ByVal args As QueryPickerArgs)
    Public Event Changed(ByVal ql As QueryPicker, ByVal args As QueryPickerArgs)

#End Region

#Region " ControlCollection "

    ''' <summary>
    ''' Calling EnsureChildControls here means any access to Controls builds the buttons and hidden
    ''' inputs first.
    ''' </summary>
    Public Overrides ReadOnly Property Controls() As ControlCollection
        Get
            EnsureChildControls()
            Return MyBase.Controls
        End Get
    End Property

#End Region

#Region " Actual properties "

#Region " Id "
    <Description("The ID of the query selected from the Query List form."), EditorBrowsable(EditorBrowsableState.Always), DefaultValue(GetType(Integer), "0"), Browsable(False)> _
    Public Property QueryId() As Integer
        Get
            ' A non-empty hidden value overrides the field, so after a client change the property
            ' reports the posted id; Val reads leading digits, so "12abc" gives 12 and a
            ' non-numeric value gives 0.
            If Not txtQueryId Is Nothing Then
                If Len(txtQueryId.Value) > 0 Then
                    mi_QueryID = Val(txtQueryId.Value)
                End If
            End If
            Return mi_QueryID
        End Get
        Set(ByVal Value As Integer)
            mi_QueryID = Value
            ' Writes through only once the child controls exist; earlier sets reach the input
            ' later through SetupCurrentLink or DataBind.
            If Not txtQueryId Is Nothing Then
                txtQueryId.Value = Value.ToString
            End If
        End Set
    End Property
#End Region

#Region " Name "

    <Description("The name of the query selected from the Query List form."), EditorBrowsable(EditorBrowsableState.Always), DefaultValue("N/A"), Browsable(False)> _
    Public Property QueryName() As String
        Get
            ' Same rule as QueryId: a non-empty posted name replaces the stored one, while an
            ' empty input leaves the field as it was.
            If Not txtQueryName Is Nothing Then
                If Len(txtQueryName.Value) > 0 Then
                    ms_QueryName = txtQueryName.Value
                End If
            End If

            Return ms_QueryName
        End Get
        Set(ByVal Value As String)
            ms_QueryName = Value
            If Not txtQueryName Is Nothing Then
                txtQueryName.Value = Value
            End If
        End Set
    End Property
#End Region

#Region " Type "
    <Description("The name of the query selected from the Query List form."), EditorBrowsable(EditorBrowsableState.Always), DefaultValue(GetType(Integer), "0"), Browsable(False)> _
    Public Property QueryType() As Integer
        Get
            ' Never reads the hidden input; DataBind and ParsePostBackArgument copy the type in
            ' explicitly.
            Return mi_QueryType
        End Get
        Set(ByVal Value As Integer)
            mi_QueryType = Value
        End Set
    End Property
#End Region

#Region " Removable "
    ''' <summary>
    ''' PreRender combines this with a positive id to show Remove, and ClientVariables sends it to
    ''' the client as mbCanDelete.
    ''' </summary>
    <Description("Allows query to be deleted."), EditorBrowsable(EditorBrowsableState.Always), DefaultValue(GetType(Boolean), "False"), Browsable(True)> _
    Public Property CanDelete() As Boolean
        Get
            Return mb_CanDelete
        End Get
        Set(ByVal Value As Boolean)
            mb_CanDelete = Value
        End Set
    End Property
#End Region

#Region " Required "
    <Description("Requires a query to be selected."), EditorBrowsable(EditorBrowsableState.Always), DefaultValue(GetType(Boolean), "False"), Browsable(True)> _
    Public Property Required() As Boolean
        Get
            Return mb_Required
        End Get
        Set(ByVal Value As Boolean)
            mb_Required = Value
        End Set
    End Property

#End Region

#Region " All Records "
    ''' <summary>
    ''' Shown when no query is chosen; ParsePostBackArgument also refuses to store a posted name
    ''' equal to this text.
    ''' </summary>
    <Description("Default text displayed when all records of a certain type are chosen."), EditorBrowsable(EditorBrowsableState.Always), DefaultValue(""), Browsable(True)> _
    Public Property AllRecordsText() As String
        Get
            Return mAllRecordsText
        End Get
        Set(ByVal Value As String)
            mAllRecordsText = Value
        End Set
    End Property
#End Region

#Region " MultiUse "
    <Description("Only used for email lists."), EditorBrowsable(EditorBrowsableState.Always), DefaultValue(GetType(Boolean), "False"), Browsable(True)> _
    Public Property MultiUse() As Boolean
        Get
            Return mMultiUse
        End Get
        Set(ByVal Value As Boolean)
            mMultiUse = Value
        End Set
    End Property
#End Region

#Region " BBSystem "
    <Description("Back office system to use."), EditorBrowsable(EditorBrowsableState.Always), DefaultValue(GetType(EBBSystem), "0"), Browsable(False)> _
    Public Property BBSystem() As EBBSystem
        Get
            Return m_iBBSystem
        End Get
        Set(ByVal Value As EBBSystem)
            m_iBBSystem = Value
        End Set
    End Property
#End Region

#Region " IncludeEEQueryTypes "
    ''' <summary>
    ''' Nothing or an empty array means GetQueryPickerScript passes no type list to SelectQuery.
    ''' </summary>
    <Description("EE query types to include in search."), EditorBrowsable(EditorBrowsableState.Always), Browsable(False)> _
    Public Property IncludeEEQueryTypes() As Integer()
        Get
            Return m_iEEQueryTypes
        End Get
        Set(ByVal Value As Integer())
            m_iEEQueryTypes = Value
        End Set
    End Property
#End Region

#Region " ShowBBSystemOption "
    ''' <summary>
    ''' When True, GetQueryPickerScript passes an empty system argument instead of BBSystem.
    ''' </summary>
    <Description("Show back office system drop down list as search criteria."), EditorBrowsable(EditorBrowsableState.Always), Browsable(True)> _
    Public Property ShowBBSystemOption() As Boolean
        Get
            Return mb_ShowBBSystemOption
        End Get
        Set(ByVal Value As Boolean)
            mb_ShowBBSystemOption = Value
        End Set
    End Property
#End Region

#End Region

#Region " Render Web Control "

    ''' <summary>
    ''' Writes the hidden inputs ahead of a one-row table: link label plus required marker, then the
    ''' Change and Remove cells at 60px each. Relies on CreateChildControls having run, which Load
    ''' ensures through EnsureChildControls.
    ''' </summary>
    Protected Overrides Sub Render(ByVal output As HtmlTextWriter)
        txtQueryName.RenderControl(output)
        txtQueryId.RenderControl(output)
        txtQueryType.RenderControl(output)
        txtAllRecordText.RenderControl(output)
        txtQuerySystem.RenderControl(output)
        With output
            .AddAttribute(HtmlTextWriterAttribute.Width, "100%", False)
            .AddAttribute(HtmlTextWriterAttribute.Border, "0", False)
            .RenderBeginTag(HtmlTextWriterTag.Table)

            .RenderBeginTag(HtmlTextWriterTag.Tr)

            .AddAttribute(HtmlTextWriterAttribute.Wrap, "False", False)
            .RenderBeginTag(HtmlTextWriterTag.Td)
            queryLink.RenderControl(output)
            lblReqFldMarker.RenderControl(output)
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

#Region " CreateChildControls "

    Protected btnRemove As System.Web.UI.WebControls.Button
    Protected btnChange As System.Web.UI.HtmlControls.HtmlButton
    Protected queryLink As System.Web.UI.WebControls.Label
    Protected txtQueryName As HtmlInputHidden
    Protected txtQueryId As HtmlInputHidden
    Protected txtAllRecordText As HtmlInputHidden
    Protected txtQuerySystem As HtmlInputHidden
    Protected txtQueryType As HtmlInputHidden

    Protected lblReqFldMarker As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Fixed IDs give stable ClientIDs that ClientVariables and CallBackFunction write into script.
    ''' Only Remove gets a server Click handler; Change is a client-side HtmlButton whose onclick is
    ''' set in PreRender.
    ''' </summary>
    Protected Overrides Sub CreateChildControls()
        btnChange = New HtmlControls.HtmlButton
        With btnChange
            .Attributes.Add("class", "CommandButton")
            .InnerHtml = "Change"
            .ID = "bntChange"
        End With

        btnRemove = New System.Web.UI.WebControls.Button
        With btnRemove
            .ID = "btnRemove"
            ' Removing a query is not held up by validators elsewhere on the page.
            .CausesValidation = False
            .Text = "Remove"
            .CssClass = "CommandButton"
            AddHandler .Click, AddressOf btnRemove_Click
        End With

        queryLink = New Label
        With queryLink
            .Width = New Unit(275, UnitType.Pixel)
            .ID = "queryLink"
        End With

        txtQueryName = New HtmlInputHidden
        With txtQueryName
            .ID = "txtQueryName"
        End With

        txtQueryId = New HtmlInputHidden
        With txtQueryId
            .ID = "txtQueryId"
        End With

        txtQueryType = New HtmlInputHidden
        With txtQueryType
            .ID = "txtQueryType"
        End With

        txtAllRecordText = New HtmlInputHidden
        With txtAllRecordText
            .ID = "txtAllRecordText"
        End With

        txtQuerySystem = New HtmlInputHidden
        With txtQuerySystem
            .ID = "txtQuerySystem"
        End With

        lblReqFldMarker = New Label
        lblReqFldMarker.Text = "*"
        lblReqFldMarker.CssClass = "RequiredFieldMarker"

        ' Adding the children gives each a ClientID under this naming container and lets the
        ' hidden inputs load posted values; Render, not this order, fixes the layout.
        Controls.Add(btnChange)
        Controls.Add(btnRemove)
        Controls.Add(queryLink)
        Controls.Add(txtQueryName)
        Controls.Add(txtQueryId)
        Controls.Add(txtQueryType)
        Controls.Add(txtAllRecordText)
        Controls.Add(txtQuerySystem)

        Controls.Add(lblReqFldMarker)

    End Sub
#End Region

#Region " Setup control "
    ''' <summary>
    ''' HtmlEncode makes a name containing markup display as text.
    ''' </summary>
    Private Sub SetupExistingQueryLink(ByVal oQueryLink As Label, ByVal sName As String)
        oQueryLink.Text = HttpUtility.HtmlEncode(sName)
    End Sub

    Private Sub SetupEditImageVisibility(ByVal bVisible As Boolean)
        bVisible = True
        Dim sVisible As String = IIf(bVisible, "inline", "none")
        btnChange.Style.Add("display", sVisible)
    End Sub

    ''' <summary>
    ''' Uses the CSS display style rather than Visible, so the button is still rendered and client
    ''' script can show it later.
    ''' </summary>
    Private Sub SetupDeleteImageVisibility(ByVal bVisible As Boolean)
        Dim sVisible As String = IIf(bVisible, "inline", "none")
        btnRemove.Style.Add("display", sVisible)
    End Sub

    ''' <summary>
    ''' Puts the control in its empty state: the link shows AllRecordsText and Remove is hidden.
    ''' </summary>
    Private Sub SetupNewqueryLink()
        SetupEditImageVisibility(False)
        With queryLink
            .Text = HttpUtility.HtmlEncode(AllRecordsText)
        End With
        SetupDeleteImageVisibility(False)
    End Sub

    ''' <summary>
    ''' Used when mb_PrimaryLoad is True. An id of 0 means no query, so the all-records text fills
    ''' both the label and the name input; otherwise the current name is shown. Every hidden input
    ''' is then refreshed from the properties, so client script starts from the server's values.
    ''' </summary>
    Private Sub SetupCurrentLink()
        Dim sLinkText As String
        If mi_QueryID = 0 Then
            SetupNewqueryLink()
            sLinkText = AllRecordsText
        Else
            'always enable it so it can be clicked on to change qs around
            SetupEditImageVisibility(True)

            sLinkText = QueryName
            queryLink.Text = HttpUtility.HtmlEncode(sLinkText)
        End If

        txtQueryName.Value = sLinkText
        txtQueryId.Value = QueryId
        txtQueryType.Value = QueryType
        txtQuerySystem.Value = BBSystem
        txtAllRecordText.Value = AllRecordsText
    End Sub

    ''' <summary>
    ''' With ShowBBSystemOption on, bbSys stays Nothing and formats as an empty string. For ClientID
    ''' qp and IncludeEEQueryTypes {1,4} the result is SelectQuery('qp','',new
    ''' Array('1','4'),null,QueryChanged_qp);return false;. Without types the array part is left out
    ''' entirely.
    ''' </summary>
    Private Function GetQueryPickerScript() As String
        Dim bbSys As String = Nothing

        If Not mb_ShowBBSystemOption Then
            bbSys = BBSystem
        End If
        Dim sb As New System.Text.StringBuilder
        Dim iqt As Integer

        If Not IncludeEEQueryTypes Is Nothing AndAlso IncludeEEQueryTypes.Length > 0 Then
            sb.Append(",new Array(")

            For Each iqt In IncludeEEQueryTypes
                sb.AppendFormat("'{0}',", iqt)
            Next

            With sb
                ' Drops the comma after the last element; valid only because the guard above
                ' ensures at least one element was appended.
                .Length = .Length - 1
                .Append(")")
            End With
        End If

        Return String.Format("SelectQuery('{0}','{1}'{2},null,{3});return false;", _
                                           Me.ClientID, bbSys, sb.ToString, callbackfunctionNameWithoutParens)

    End Function

    ''' <summary>
    ''' Emits a per-instance object named from the ClientID, for example var qpclientVars =
    ''' {QUERY_LINK_ID:'qp_queryLink', ... mbCanDelete:true};, which holds this instance's element
    ''' IDs. LCase turns Boolean's "True" into a JavaScript literal.
    ''' </summary>
    Private Function ClientVariables() As String
        Dim sb As New System.Text.StringBuilder

        With sb
            .Append("var ")
            .Append(Me.ClientID & "clientVars = {")
            .Append("QUERY_LINK_ID:'" & queryLink.ClientID & "', ")
            .Append("IMG_EDIT_LINK:'" & btnChange.ClientID & "', ")
            .Append("IMG_DELETE_LINK:'" & btnRemove.ClientID & "', ")
            .Append("TXT_QUERYNAME:'" & txtQueryName.ClientID & "', ")
            .Append("TXT_QUERYID:'" & txtQueryId.ClientID & "', ")
            .Append("TXT_QUERYTYPE:'" & txtQueryType.ClientID & "', ")
            .Append("TXT_QUERYSYSTEM:'" & txtQuerySystem.ClientID & "', ")
            .Append("mbCanDelete:" & LCase(CanDelete.ToString))
            .Append("};")
        End With

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Returns the client variables block first and the callback function second, the same two
    ''' blocks PreRender registers.
    ''' </summary>
    Public Overrides ReadOnly Property Scripts() As String()
        Get
            Dim res(1) As String

            res(0) = ClientVariables()
            res(1) = CallBackFunction()

            Return res
        End Get
    End Property

    Public Overrides ReadOnly Property ScriptLinks() As String()
        Get
            Dim res(0) As String
            res(0) = Page.ResolveUrl("Client/Scripts/queryLink.js")
            Return res
        End Get
    End Property

    ''' <summary>
    ''' When mb_PrimaryLoad is True, SetupCurrentLink builds everything from the properties.
    ''' Otherwise MultiUse decides which side wins: either the properties are pushed into the hidden
    ''' inputs, or the posted hidden values are read back into the properties, with the system taken
    ''' only when it is non-empty. The label then shows the name when the id is positive and the
    ''' name non-empty; otherwise it shows AllRecordsText.
    ''' </summary>
    Public Overrides Sub DataBind()
        If mb_PrimaryLoad = False Then
            If mMultiUse Then
                txtQueryId.Value = QueryId.ToString
                txtQueryType.Value = QueryType.ToString
                txtQueryName.Value = QueryName
                txtQuerySystem.Value = CInt(BBSystem).ToString
            Else
                QueryId = Val(txtQueryId.Value)
                QueryType = Val(txtQueryType.Value)
                QueryName = txtQueryName.Value
                If Len(txtQuerySystem.Value) > 0 Then
                    BBSystem = CInt(txtQuerySystem.Value)
                End If
            End If

            ' An empty AllRecordsText is recovered from its hidden input.
            If Len(AllRecordsText).Equals(0) Then AllRecordsText = txtAllRecordText.Value

            If QueryId > 0 AndAlso Len(QueryName) > 0 Then
                queryLink.Text = HttpUtility.HtmlEncode(QueryName)
            Else
                queryLink.Text = HttpUtility.HtmlEncode(AllRecordsText)
            End If
            SetupEditImageVisibility(mi_QueryID > 0)

        Else
            SetupCurrentLink()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' EnsureChildControls must come before DataBind, which writes to the child controls directly.
    ''' </summary>
    Private Sub MIVOTRAQueryPicker_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        EnsureChildControls()
        DataBind()
    End Sub

    ''' <summary>
    ''' The event args are read from the posted inputs before clearing, so handlers see the query
    ''' being removed. After that, the label, inputs and properties are reset to the no-query state:
    ''' id 0, type 0 and an empty name and system.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent Removed(Me, New QueryPickerArgs(CInt(txtQueryId.Value), txtQueryName.Value, Val(txtQueryType.Value)))
        SetupNewqueryLink()
        txtQueryName.Value = ""
        txtQueryId.Value = "0"
        txtQuerySystem.Value = ""
        txtQueryType.Value = "0"
        QueryId = 0
        QueryName = ""
    End Sub

    ''' <summary>
    ''' Expects the order built by CallBackFunction (id, type, system, name) with the id tag at
    ''' position 0, which is why IdLength equals TypeStart. For
    ''' "queryId12queryType3querySystem1queryNameSales" the starts are 0, 9, 19 and 31. Removing the
    ''' tags then leaves "12", "3", "1" and "Sales".
    ''' </summary>
    Private Sub ParsePostBackArgument(ByVal Args As String)
        Dim IdStart As Integer = Args.IndexOf(QUERY_ID_TAG)
        Dim NameStart As Integer = Args.IndexOf(QUERY_NAME_TAG)
        Dim TypeStart As Integer = Args.IndexOf(QUERY_TYPE_TAG)
        Dim SystemStart As Integer = Args.IndexOf(QUERY_SYSTEM_TAG)
        Dim IdLength As Integer
        Dim TypeLength As Integer
        Dim SystemLength As Integer
        Dim NameLength As Integer

        IdLength = TypeStart
        TypeLength = SystemStart - TypeStart
        SystemLength = NameStart - SystemStart
        NameLength = Args.Length - NameStart

        Dim IdArg As String = Args.Substring(IdStart, IdLength)
        Dim NameArg As String = Args.Substring(NameStart, NameLength)
        Dim TypeArg As String = Args.Substring(TypeStart, TypeLength)
        Dim SystemArg As String = Args.Substring(SystemStart, SystemLength)

        Dim sID As String = IdArg.Replace(QUERY_ID_TAG, "")
        Dim sName As String = NameArg.Replace(QUERY_NAME_TAG, "")
        Dim sType As String = TypeArg.Replace(QUERY_TYPE_TAG, "")
        Dim sSystem As String = SystemArg.Replace(QUERY_SYSTEM_TAG, "")

        ' A non-positive id or type, or a name that is empty or equals AllRecordsText, leaves the
        ' current value untouched.
        If CInt(Val(sID)) > 0 Then
            txtQueryId.Value = CInt(Val(sID))
            QueryId = CInt(Val(sID))
        End If

        If Len(sName) > 0 AndAlso sName <> AllRecordsText Then
            txtQueryName.Value = sName
            QueryName = sName
        End If

        If CInt(Val(sType)) > 0 Then
            QueryType = CInt(Val(sType))
            txtQueryType.Value = CInt(Val(sType))
        End If


        ' Unlike the other fields, the system is always assigned; an empty segment parses to 0,
        ' which is RE.
        BBSystem = CInt(Val(sSystem))

    End Sub

    ''' <summary>
    ''' Handles the posted callback string. After parsing, a non-empty hidden system input overrides
    ''' the parsed system and the label is redrawn from the resulting values. Changed is raised
    ''' last, so handlers see the updated properties.
    ''' </summary>
    Public Overrides Sub RaisePostBackEvent(ByVal eventArgument As String)
        ParsePostBackArgument(eventArgument)
        If Len(txtQuerySystem.Value) > 0 Then
            BBSystem = CInt(txtQuerySystem.Value)
        End If
        If Len(AllRecordsText).Equals(0) Then AllRecordsText = txtAllRecordText.Value
        ' The name is shown only when an id is set and the posted name input has text.
        If QueryId > 0 AndAlso Len(txtQueryName.Value) > 0 Then
            SetupExistingQueryLink(queryLink, QueryName)
        Else
            SetupExistingQueryLink(queryLink, AllRecordsText)
        End If
        SetupEditImageVisibility(QueryId > 0)

        ' notify anyone who's listening that UI has changed
        RaiseEvent Changed(Me, New QueryPickerArgs(QueryId, QueryName, QueryType))
    End Sub

    ''' <summary>
    ''' Runs after postback handling, so Remove's visibility reflects any change or removal in this
    ''' request. Script blocks are keyed by control ID, so each instance registers its own variables
    ''' and callback, while the include is shared under one key.
    ''' </summary>
    Private Sub QueryPicker_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        lblReqFldMarker.Visible = Required

        SetupDeleteImageVisibility(CanDelete AndAlso GetQueryId() > 0)

        ' Combines the picker call with the guarded callback call from GetCallBackScript.
        btnChange.Attributes.Add("Onclick", GetQueryPickerScript() & GetCallBackScript())

        ScriptManager.RegisterClientScriptInclude(Page, Me.GetType, "QueryPickerScript", Page.ResolveUrl("Client/Scripts/queryLink.js"))

        ScriptManager.RegisterClientScriptBlock(Page, Me.GetType, Me.ID & "ClientVars", Me.ClientVariables, True)
        ScriptManager.RegisterClientScriptBlock(Page, Me.GetType, Me.ID & "CallBack", Me.CallBackFunction, True)

    End Sub

    ''' <summary>
    ''' Falls back to the raw hidden value when the property is not positive.
    ''' </summary>
    Private Function GetQueryId() As Integer
        Return IIf(QueryId > 0, QueryId, Val(txtQueryId.Value))
    End Function

    ''' <summary>
    ''' Returns a two-element array with the base state at index 0 and a Hashtable of this control's
    ''' settings and selection at index 1; LoadViewState relies on this layout.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        Dim bases(1) As Object

        Dim ht As New Hashtable

        With ht
            .Add("CanDelete", CanDelete)
            .Add("Required", Required)
            .Add("AllRecordsText", AllRecordsText)
            .Add("BBSystem", BBSystem)
            .Add("QueryTypes", IncludeEEQueryTypes)
            .Add("ShowBBSystemOption", ShowBBSystemOption)
            .Add("MultiUse", MultiUse)
            .Add("QueryID", QueryId)
            .Add("QueryName", QueryName)
            .Add("QueryType", QueryType)
            .Add("PrimaryLoad", mb_PrimaryLoad)
        End With

        bases(0) = MyBase.SaveViewState()
        bases(1) = ht

        Return bases

    End Function

    ''' <summary>
    ''' Accepts only the array layout from SaveViewState; any other state goes straight to the base.
    ''' AllRecordsText and QueryName are replaced only when the saved value is non-empty, so values
    ''' set in markup survive. The QueryId and QueryName setters also write to the hidden inputs if
    ''' the children exist by then.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)

        If Not savedState Is Nothing AndAlso TypeOf savedState Is Array Then

            Dim arr As Array = savedState

            If arr.GetLength(0) > 1 Then
                With CType(arr(1), Hashtable)
                    CanDelete = .Item("CanDelete")
                    Required = .Item("Required")
                    If Len(.Item("AllRecordsText")) > 0 Then
                        AllRecordsText = .Item("AllRecordsText").ToString
                    End If
                    BBSystem = .Item("BBSystem")
                    IncludeEEQueryTypes = .Item("QueryTypes")
                    ShowBBSystemOption = .Item("ShowBBSystemOption")
                    MultiUse = .Item("MultiUse")
                    QueryId = .Item("QueryID")
                    If Len(.Item("QueryName")) > 0 Then
                        QueryName = .Item("QueryName").ToString
                    End If
                    QueryType = .Item("QueryType")
                    mb_PrimaryLoad = .Item("PrimaryLoad")
                End With
            End If

            MyBase.LoadViewState(arr(0))

        Else
            MyBase.LoadViewState(savedState)
        End If
    End Sub

#Region "Call Back functionality"

    ''' <summary>
    ''' The literal "argument" is a placeholder: CallBackFunction cuts "'argument')" out of the
    ''' generated postback call and passes the client-built args instead, so the two must match.
    ''' </summary>
    Public Overrides ReadOnly Property CallBackArgument() As String
        Get
            Return New String("argument")
        End Get
    End Property

    Private Sub QueryPicker_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        'Set to false so that we don't continue to preserve proper functionality through the call back loop
        mb_PrimaryLoad = False
    End Sub

    ''' <summary>
    ''' Generates QueryChanged_&lt;ClientID&gt;(), which reads the four hidden inputs and posts back
    ''' a string such as "queryId12queryType3querySystem1queryNameSales". The postback hyperlink
    ''' ends in the placeholder argument; removing that tail leaves an open call that the appended
    ''' "args);" completes.
    ''' </summary>
    Protected Overrides Function CallBackFunction() As String
        Dim PageHuh As String = Me.Page.ClientScript.GetPostBackClientHyperlink(Me, CallBackArgument)
        PageHuh = PageHuh.Replace("'argument')", "")

        Dim sb As New System.Text.StringBuilder

        sb.AppendFormat("function {0}{1}", Me.CallBackFunctionName, vbCrLf)
        sb.AppendLine("{")

        sb.AppendFormat("var queryId = document.getElementById('{0}').value{1}", txtQueryId.ClientID, vbCrLf)
        sb.AppendFormat("var queryName = document.getElementById('{0}').value{1}", txtQueryName.ClientID, vbCrLf)
        sb.AppendFormat("var queryType = document.getElementById('{0}').value{1}", txtQueryType.ClientID, vbCrLf)
        sb.AppendFormat("var querySystem = document.getElementById('{0}').value{1}", txtQuerySystem.ClientID, vbCrLf)

        sb.AppendFormat("var args = '{0}' + queryId + '{1}' + queryType + '{2}' + querySystem + '{3}' + queryName{4}", _
                         QUERY_ID_TAG, QUERY_TYPE_TAG, QUERY_SYSTEM_TAG, QUERY_NAME_TAG, vbCrLf)

        sb.AppendFormat("{0}{1}args);return killEvent();{2}", vbTab, PageHuh, vbCrLf)

        sb.AppendLine("};")

        Return sb.ToString

    End Function

#End Region

    ''' <summary>
    ''' Carries the id, name and type handed to Removed and Changed handlers; the system value is
    ''' not included.
    ''' </summary>
    Public Class QueryPickerArgs
        Inherits EventArgs

        Public QueryID As Integer
        Public QueryName As String
        Public QueryType As Integer

        Public Sub New(ByVal lID As Integer, ByVal sName As String, ByVal Type As Integer)
            MyBase.New()
            QueryID = lID
            QueryName = sName
            QueryType = Type
        End Sub

    End Class

End Class
End Namespace
