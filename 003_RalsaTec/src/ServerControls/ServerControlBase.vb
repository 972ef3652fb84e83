' An abstract web control that plugs into a part host through ICustomPartDesignControl and
' INetCommunityControls, and gives derived controls a pattern for client callbacks that post back.
' A derived class supplies CallBackFunctionName, a JavaScript call ending in "()", and
' CallBackArgument. CallBackFunction turns these into a client function that posts back to this
' control, and GetCallBackScript emits a guarded call to that function. RaisePostBackEvent then
' receives the argument. The design-host members return fixed defaults or do nothing.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.ComponentModel
Imports System.Resources
Imports System.Collections.Generic


Imports System.Web.UI.Design
Imports RalsaTec.Interfaces.Parts

Namespace ServerControls
<Designer(GetType(ServerControlDesigner))> _
Public MustInherit Class ServerControlBase
    Inherits WebControl
    Implements RalsaTec.Interfaces.Parts.INetCommunityControls, RalsaTec.Interfaces.Parts.ICustomPartDesignControl, INamingContainer, IPostBackEventHandler

    ''' <summary>
    ''' Set only by Initialize and exposed to subclasses through DesignHostControl; it is Nothing
    ''' until the host calls Initialize.
    ''' </summary>
    Private mHost As RalsaTec.Interfaces.Parts.ICustomPartHost

#Region "Callback Functionality"
    Protected MustOverride ReadOnly Property CallBackFunctionName() As String

    Public MustOverride ReadOnly Property CallBackArgument() As String

#End Region

#Region " ICustomPartDesignControl Implementation "
    Protected ReadOnly Property DesignHostControl() As RalsaTec.Interfaces.Parts.ICustomPartHost
        Get
            Return mHost
        End Get
    End Property

    Public Overrides ReadOnly Property Controls() As System.Web.UI.ControlCollection
        Get
            Return MyBase.Controls
        End Get
    End Property
#End Region

#Region " Public Virtual Properties "

    ''' <summary>
    ''' Defaults to an empty array; derived controls override this and Scripts to supply script
    ''' includes and blocks.
    ''' </summary>
    Public Overridable ReadOnly Property ScriptLinks() As String() Implements INetCommunityControls.ScriptLinks
        Get
            Return New String() {}
        End Get
    End Property

    Public Overridable ReadOnly Property Scripts() As String() Implements INetCommunityControls.Scripts
        Get
            Return New String() {}
        End Get
    End Property

#End Region

#Region " Public Methods "

    Public Sub Initialize(ByVal host As RalsaTec.Interfaces.Parts.ICustomPartHost) Implements RalsaTec.Interfaces.Parts.ICustomPartDesignControl.Initialize
        mHost = host
    End Sub

    ''' <summary>
    ''' No value is assigned, so OnDeleteContent and OnSaveContent return False; these members are
    ''' not Overridable.
    ''' </summary>
    Public Function OnDeleteContent() As Boolean Implements RalsaTec.Interfaces.Parts.ICustomPartDesignControl.OnDeleteContent
    End Function

    Public Sub OnLoadContent() Implements RalsaTec.Interfaces.Parts.ICustomPartDesignControl.OnLoadContent
    End Sub

    Public Function OnSaveContent(Optional ByVal bDialogIsClosing As Boolean = True) As Boolean Implements RalsaTec.Interfaces.Parts.ICustomPartDesignControl.OnSaveContent
    End Function

    Public ReadOnly Property SelfScrolling() As Boolean Implements RalsaTec.Interfaces.Parts.ICustomPartDesignControl.SelfScrolling
        Get
            Return False
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Removes the first "(" and the character after it, so QueryChanged_qp() becomes
    ''' QueryChanged_qp and the result is if (window.QueryChanged_qp){QueryChanged_qp();}, which
    ''' skips the call when the function is not defined. Assumes the name contains "(" followed by
    ''' ")".
    ''' </summary>
    Protected Function GetCallBackScript() As String
        Dim s As String

        s = CallBackFunctionName.Remove(CallBackFunctionName.IndexOf("("), 2)

        Return "if (window." & s & "){" & CallBackFunctionName & ";}"

    End Function

    ''' <summary>
    ''' Default client function: for the name F() it yields function F(){&lt;postback call with
    ''' CallBackArgument&gt;;}, posting back a fixed argument; QueryPicker overrides this to send
    ''' values read from the page.
    ''' </summary>
    Protected Overridable Function CallBackFunction() As String
        Dim sb As New System.Text.StringBuilder

        With sb
            .Append("function " & Me.CallBackFunctionName)
            .Append("{")
            .Append(Me.Page.ClientScript.GetPostBackClientHyperlink(Me, CallBackArgument) & ";")
            .Append("}")
        End With

        Return sb.ToString

    End Function

#Region "IPostBackEventHandler Implementation"

    ''' <summary>
    ''' Empty by default; derived controls override it to act on the posted argument.
    ''' </summary>
    Public Overridable Sub RaisePostBackEvent(ByVal eventArgument As String) Implements System.Web.UI.IPostBackEventHandler.RaisePostBackEvent

    End Sub

#End Region

#Region " HelpURL "

    ''' <summary>
    ''' Implements the HelpURL property of <see cref="RalsaTec.Interfaces.Parts.ICustomPartDesignControl" />.
    ''' </summary>
    Public ReadOnly Property HelpURL() As String Implements RalsaTec.Interfaces.Parts.ICustomPartDesignControl.HelpURL
        Get
            Return Nothing
        End Get
    End Property

#End Region

End Class
End Namespace
