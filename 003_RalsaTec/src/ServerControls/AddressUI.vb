' Wraps the address user control loaded from ~/admin/common/addressui.ascx in a server control and
' forwards address loading, reading, validation group and validator setup to it.
' CreateChildControls adds the inner control under a fixed ID. WrappedControl finds it again by
' that ID after calling EnsureChildControls, so any member can be used before the control tree has
' been built. The CSS class indexer reaches the inner control through late binding.
Imports System.Web.UI
Imports RalsaTec.Interfaces.Parts
Imports RalsaTec.API.DataObjects
Namespace ServerControls
''' <summary>
''' Wrapper UserControl for the existing AddressUI control.  This provides a common interface (see IAddressUIControl)
''' so you don't have to code from a user control base type directly, and also provides some supporting 
''' methods that make it easier to code against the control.
''' </summary>
<ToolboxData("<{0}:AddressUI runat=server></{0}:AddressUI>")>
Public Class AddressUI
  Inherits ServerControlBase
  Implements Interfaces.Parts.IAddressUIControl

  ''' <summary>
  ''' CreateChildControls assigns this ID and WrappedControl looks the control up by it, so both
  ''' must use the same value.
  ''' </summary>
  Private Const WRAPPER_CTL_ID As String = "AddressUIControlWrapper1"

  Protected Overrides ReadOnly Property CallBackFunctionName() As String
    Get
      Return String.Empty
    End Get
  End Property
  Public Overrides ReadOnly Property CallBackArgument() As String
    Get
      Return String.Empty
    End Get
  End Property

  Protected Overrides Sub CreateChildControls()
    ' Skips loading if a control with this ID is already present, so repeated child creation never
    ' adds a second copy.
    If FindControl(WRAPPER_CTL_ID) Is Nothing Then
      Dim o As Control = Utility.SharedUtilities.HostPage(Me).LoadControl("~/admin/common/addressui.ascx")
      o.ID = WRAPPER_CTL_ID
      Controls.Add(o)
    End If
    ' Validators are set up only when the host page is posting back; the first render skips this
    ' call.
    If Utility.SharedUtilities.HostPage(Me).IsPostBack Then SetupValidators()
  End Sub
  Private ReadOnly Property WrappedControl() As IAddressUIControl
    Get
      EnsureChildControls()
      ' FindControl returns a Control that is converted implicitly to IAddressUIControl, so a
      ' loaded control without that interface fails here with an invalid cast.
      Return FindControl(WRAPPER_CTL_ID)
    End Get
  End Property

  Default Public Property CSSClass(component As AddressCSS) As String
    Get
      ' The indexer is resolved at runtime on the loaded control's actual type, not through
      ' IAddressUIControl.
      Return CObj(WrappedControl).CSSClass(component)
    End Get
    Set(value As String)
      CObj(WrappedControl).CSSClass(component) = value
    End Set
  End Property

  ''' <summary>
  ''' Initialize the control.
  ''' </summary>
  ''' <param name="InitialValues">Optionally pass in a Address to initialize the control with values</param>
  <System.ComponentModel.Description("Loads the address control with default values or optionally pass in an API.DataObjects.Address class to initialize the control with values")>
  <System.ComponentModel.Browsable(True)>
  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
  Public Sub LoadAddressControl(Optional ByVal InitialValues As Address = Nothing) Implements IAddressUIControl.LoadAddressControl
    ' With no argument, Nothing is passed through and the inner control chooses its own default
    ' values.
    WrappedControl.LoadAddressControl(InitialValues)
  End Sub

  <System.ComponentModel.Browsable(True)>
  <System.ComponentModel.Description("Returns current address as a API.DataObjects.Address object")>
  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
  Public Function ProcessAddress() As Address Implements IAddressUIControl.ProcessAddress
    Return WrappedControl.ProcessAddress
  End Function

  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
  <System.ComponentModel.Browsable(True)>
  <System.ComponentModel.Description("You may optionally assign a validation group to the child controls")>
  Public Property ValidationGroup() As String Implements IAddressUIControl.ValidationGroup
    Get
      Return WrappedControl.ValidationGroup
    End Get
    Set(ByVal value As String)
      WrappedControl.ValidationGroup = value
    End Set
  End Property
  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
  Public Sub SetupValidators() Implements IAddressUIControl.SetupValidators
    WrappedControl.SetupValidators()
  End Sub
End Class
End Namespace
