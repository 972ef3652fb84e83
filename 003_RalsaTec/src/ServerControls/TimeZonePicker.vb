' Wraps a time zone picker user control as a server control by loading an .ascx file as a child
' and forwarding each public property to it. EnsureControl builds the wrapper on demand, first
' looking for an existing child under a fixed ID, so CreateChildControls and every property access
' share one instance. Forwarding goes through a value typed Object, so each property call is
' late-bound and resolved at run time against the members of the loaded user control.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Namespace ServerControls
<ToolboxData("<{0}:TimeZonePicker runat=server></{0}:TimeZonePicker>")> _
Public Class TimeZonePicker
    Inherits ServerControlBase
    ''' <summary>
    ''' Cached wrapper instance; filled by EnsureControl and read through WrapperControl.
    ''' </summary>
    Protected WithEvents mWrapperControl As Control
    ''' <summary>
    ''' The fixed ID lets FindControl recover a wrapper that is already in Controls, so repeated
    ''' EnsureControl calls do not add a second copy.
    ''' </summary>
    Const WRAPPER_CTL_ID As String = "TimeZonePickerControlWrapper1"
    Public Overrides ReadOnly Property CallBackArgument() As String
        Get
            Return String.Empty
        End Get
    End Property

    Protected Overrides ReadOnly Property CallBackFunctionName() As String
        Get
            Return String.Empty
        End Get
    End Property

    Protected Overrides Sub CreateChildControls()
        EnsureControl()
    End Sub

    Private Sub EnsureControl()
        If mWrapperControl Is Nothing Then mWrapperControl = FindControl(WRAPPER_CTL_ID)
        ' The .ascx is loaded only when neither the field nor the child collection holds a
        ' wrapper.
        If mWrapperControl Is Nothing Then
            ' Before this control is on a page, the page handling the current request loads the
            ' wrapper.
            mWrapperControl = Utility.SharedUtilities.HostPage(Me).LoadControl("~\admin\Common\TimeZonePicker.ascx")
            ' The ID is set before Add so that later lookups by WRAPPER_CTL_ID find this instance.
            mWrapperControl.ID = WRAPPER_CTL_ID
            Controls.Add(mWrapperControl)
        End If
    End Sub

    ''' <summary>
    ''' Every read goes through EnsureControl, so the properties below work even when they are used
    ''' before CreateChildControls has run.
    ''' </summary>
    Protected ReadOnly Property WrapperControl() As Control
        Get
            EnsureControl()
            Return mWrapperControl
        End Get
    End Property

    ''' <summary>
    ''' Because the wrapper is typed as Object, each member access is late-bound: a member the
    ''' loaded control lacks fails at run time, not at compile time.
    ''' </summary>
    Private ReadOnly Property ObjectControl() As Object
        Get
            Return WrapperControl
        End Get
    End Property

    ''' <summary>
    ''' Nothing is stored on this control. Get and set go straight to the wrapper, so the value
    ''' lives only as long as the wrapper keeps it.
    ''' </summary>
    <System.ComponentModel.DefaultValue("False") _
    , System.ComponentModel.Description("Indicates if the UI should show the required field marker.") _
    , System.ComponentModel.Browsable(True) _
    , System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
    Public Property Required() As Boolean
        Get
            Return ObjectControl.Required
        End Get
        Set(ByVal Value As Boolean)
            ObjectControl.Required = Value
        End Set
    End Property
     <System.ComponentModel.Description("Indicates if the control is in design mode.") _
     , System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always) _
     , System.ComponentModel.Browsable(True) _
     , System.ComponentModel.DefaultValue("False")> _
    Public Property DesignDisplay() As Boolean
        Get
            Return ObjectControl.DesignDisplay
        End Get
        Set(ByVal Value As Boolean)
            ObjectControl.DesignDisplay = Value
        End Set
    End Property
    <System.ComponentModel.Description("Indicates if the control is going to override its postback.") _
    , System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always) _
    , System.ComponentModel.Browsable(True) _
    , System.ComponentModel.DefaultValue("False")> _
    Public Property OverridePostback() As Boolean
        Get
            Return ObjectControl.OverridePostback
        End Get
        Set(ByVal Value As Boolean)
            ObjectControl.OverridePostback = Value
        End Set
    End Property
    Public Property OnClickScript() As String
        Get
            Return ObjectControl.OnClickScript
        End Get
        Set(ByVal Value As String)
            ObjectControl.OnClickScript = Value
        End Set
    End Property

    ''' <summary>
    ''' The wrapper's Value comes back late-bound and is converted to Integer on return.
    ''' </summary>
    <System.ComponentModel.Description("Id of the TimeZone.") _
    , System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always) _
    , System.ComponentModel.Browsable(True) _
    > _
Public Property Value() As Integer
        Get
            Return ObjectControl.Value
        End Get
        Set(ByVal Value As Integer)
            ObjectControl.Value = Value
        End Set
    End Property
End Class

End Namespace
