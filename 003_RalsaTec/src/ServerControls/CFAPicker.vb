' Supplies a picker by loading a user control from a fixed path and adding it as this control's
' only child. It exposes that child's members as its own through late-bound pass-through
' properties and holds no values itself. EnsureControl is reached both from CreateChildControls
' and from every property access through WrapperControl. It first looks up the child by its fixed
' ID, so one instance is reused across these calls. The child's "Changed" event is attached by
' reflection to WrapperChanged, which raises this control's own Changed event.
Imports System.ComponentModel
Imports System.Web.UI

Namespace ServerControls
    <ToolboxData("<{0}:CFAPicker runat=server></{0}:CFAPicker>")> _
    Public Class CFAPicker
        Inherits ServerControlBase


#Region "Enumerations"
        ''' <summary>
        ''' SearchType passes these values unchanged to the inner control's searchType member.
        ''' </summary>
        Public Enum RecordSearchType
            Campaign = 5
            Fund = 6
            Appeal = 7
        End Enum


#End Region

#Region "Events"


#End Region


        'Must be public.
        Public Event Changed(sender As Object, e As EventArgs)

        ''' <summary>
        ''' The same ID is assigned to the loaded control and used to find it, so later
        ''' EnsureControl calls reuse that instance instead of loading a second one.
        ''' </summary>
        Private Const WRAPPER_CTL_ID As String = "CFAPickerControlWrapper1"
        ''''' <summary> Web user control or non-version-compatible control outside the dll. </summary>
        Protected WithEvents mWrapperControl As Control

        ''' <summary>
        ''' Both callback overrides return empty strings, so no callback argument or function name
        ''' is supplied.
        ''' </summary>
        Public Overrides ReadOnly Property CallBackArgument As String
            Get
                Return String.Empty
            End Get
        End Property

        Protected Overrides ReadOnly Property CallBackFunctionName As String
            Get
                Return String.Empty
            End Get
        End Property

        Protected Overrides Sub CreateChildControls()
            EnsureControl()
        End Sub

        Private Sub EnsureControl()
            ' This lookup succeeds once the control has been added under WRAPPER_CTL_ID, so the
            ' load below runs only when no such child exists yet.
            If mWrapperControl Is Nothing Then mWrapperControl = FindControl(WRAPPER_CTL_ID)

            If mWrapperControl Is Nothing Then
                Dim oDelegate As [Delegate]
                Dim oEvent As System.Reflection.EventInfo
                Dim oHandlerType As Type
                Dim oPage As System.Web.UI.Page = Me.Page
                ' Me.Page is Nothing until this control sits in a page's tree; the current request
                ' handler, cast to Page, is used instead. If the handler is not a Page, oPage
                ' stays Nothing.
                If oPage Is Nothing Then oPage = TryCast(System.Web.HttpContext.Current.Handler, System.Web.UI.Page)
                mWrapperControl = oPage.LoadControl("~\admin\Common\CFAPicker.ascx")
                mWrapperControl.ID = WRAPPER_CTL_ID

                '--- Used to wire up events that may come from the control post back in callBacks
                oEvent = mWrapperControl.GetType().GetEvent("Changed")
                ' The loaded control must expose a public event named "Changed"; otherwise
                ' GetEvent returns Nothing and this line throws.
                oHandlerType = oEvent.EventHandlerType
                ' Binds this instance's WrapperChanged method by name, so its signature must match
                ' the event's handler type.
                oDelegate = [Delegate].CreateDelegate(oHandlerType, Me, "WrapperChanged")
                Dim oTarget As Object = mWrapperControl
                ' Removing before adding keeps WrapperChanged from being attached twice to the
                ' same instance; removing a handler that is not attached changes nothing.
                oEvent.RemoveEventHandler(oTarget, oDelegate)
                oEvent.AddEventHandler(oTarget, oDelegate)

                Me.Controls.Add(mWrapperControl) 'Implicitly calls EnsureChildControls(), which calls CreateChildControls(): inf-loop
            End If
        End Sub


        ''' <summary>
        ''' Creates the inner control on demand, so the pass-through properties work even before
        ''' CreateChildControls has run.
        ''' </summary>
        Protected ReadOnly Property WrapperControl() As Control
            Get
                EnsureControl()
                Return mWrapperControl
            End Get
        End Property

        ''' <summary>
        ''' Typed as Object so member access on it is late-bound and resolved by name at run time; a
        ''' member the user control lacks throws only when it is accessed.
        ''' </summary>
        Private ReadOnly Property ObjectControl As Object
            Get
                Return WrapperControl
            End Get
        End Property


        'Handle the event from the inner control
        Public Sub WrapperChanged(sender As Object, e As EventArgs)
            ' Raises with this control as sender and Nothing as args, so handlers never see the
            ' inner control's sender or event data.
            RaiseEvent Changed(Me, Nothing)
        End Sub


#Region "CFAPicker Properties"

        ''' <summary>
        ''' Each property in this region reads and writes the inner control directly. The
        ''' DefaultValue attributes only inform the designer; actual starting values come from the
        ''' inner control.
        ''' </summary>
        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)> _
        <DefaultValueAttribute("True")>
        <Description("Indicates if the UI should show the required field marker.")> _
        Public Property Required As Boolean
            Get
                Return ObjectControl.Required
            End Get
            Set(value As Boolean)
                ObjectControl.Required = value
            End Set
        End Property

        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)> _
        <Description("ClientID of the Select button.")> _
        Public ReadOnly Property ButtonClientId As String
            Get
                Return ObjectControl.ButtonClientId
            End Get
        End Property

        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)> _
        <DefaultValue("")>
        <Description("Primary key of the selected CFA.")> _
        Public Property CFAId As String
            Get
                Return ObjectControl.CFAId
            End Get
            Set(value As String)
                ObjectControl.CFAId = value
            End Set
        End Property

        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)> _
        <DefaultValue("")>
        <Description("Description of the selected CFA.")> _
        Public Property Description As String
            Get
                ' Lower-case member names such as description still resolve because Visual Basic
                ' late binding matches names case-insensitively.
                Return ObjectControl.description
            End Get
            Set(value As String)
                ObjectControl.description = value
            End Set
        End Property

        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)> _
        <DefaultValueAttribute("True")>
        <Description("Indicates if the Control is enabled.")> _
        Public Property Enabled As Boolean
            Get
                Return ObjectControl.enabled
            End Get
            Set(value As Boolean)
                ObjectControl.enabled = value
            End Set
        End Property


        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)> _
        <Description("List of primary key values to exclude from the search.")> _
        Public Property ExcludeIds As Integer()
            Get
                Return ObjectControl.excludeIds
            End Get
            Set(value As Integer())
                ObjectControl.excludeIds = value
            End Set
        End Property

        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)> _
        <DefaultValueAttribute("False")>
        <Description("Indicates if the control is being used in a grid/repeater type control.")> _
        Public Property InGrid As Boolean
            Get
                Return ObjectControl.inGrid
            End Get
            Set(value As Boolean)
                ObjectControl.inGrid = value
            End Set
        End Property

        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)> _
        <Description("ClientID of the CFA description field.")> _
        Public ReadOnly Property LabelClientId As String
            Get
                Return ObjectControl.LabelClientId
            End Get
        End Property

        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)> _
        <Description("ClientID of the CFA required field.")> _
        Public ReadOnly Property RequiredLabelClientId As String
            Get
                Return ObjectControl.RequiredLabelClientID
            End Get
        End Property

        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)> _
        <Description("What to search.")> _
        Public Property SearchType As RecordSearchType
            Get
                Return ObjectControl.searchType
            End Get
            Set(value As RecordSearchType)
                ObjectControl.searchType = value
            End Set
        End Property

        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)> _
        <Description("Context is the search being done.")> _
        Public Property SearchContext As eCFAContext
            Get
                Return ObjectControl.searchContext
            End Get
            Set(value As eCFAContext)
                ObjectControl.searchContext = value
            End Set
        End Property

        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)> _
        <Description("Infinity designation id.")> _
        Public Property DesignationId As Guid
            Get
                Return ObjectControl.DesignationID
            End Get
            Set(value As Guid)
                ObjectControl.DesignationID = value
            End Set
        End Property

        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)> _
        <Description("Infinity designation id.")> _
        Public Property AppealId As Guid
            Get
                Return ObjectControl.AppealID
            End Get
            Set(value As Guid)
                ObjectControl.AppealID = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Unknown = 0 is what an unset eCFAContext variable holds.
        ''' </summary>
        Public Enum eCFAContext
            Unknown = 0
            Donation = 1
            FundRaiser = 2
            Membership = 3
            [Event] = 4
            Filter = 5
        End Enum
    End Class
End Namespace
