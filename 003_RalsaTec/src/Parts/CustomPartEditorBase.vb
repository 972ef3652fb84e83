Imports RalsaTec.Interfaces.Parts
Imports System.Web
Imports System.Web.UI

Namespace Parts
Public Class CustomPartEditorBase
  Inherits UserControl
  Implements ICustomPartDesignControl, INetCommunityControls

  Private mo_Host As ICustomPartHost
  Private mValidationGroup As String
#Region "Custom Properties"
  Protected ReadOnly Property DesignHostControl() As ICustomPartHost
    Get
      Return mo_Host
    End Get
  End Property

  Protected ReadOnly Property Content() As ICurrentContent
    Get
      ' Read through the host, so it is unusable before Initialize.
      Return DesignHostControl.Content
    End Get
  End Property  

  Protected ReadOnly Property API() As API.NetCommunity
    Get
      Return mo_Host.API
    End Get
  End Property

  <Obsolete("The recommended alternative is the API property.", False)>
  Protected ReadOnly Property NetCommunity() As Interfaces.INetCommunity
    Get
      Return DesignHostControl.NetCommunity
    End Get
  End Property

#End Region

#Region "Interface Implementation"
  Public Overridable Sub Initialize(ByVal host As Interfaces.Parts.ICustomPartHost) Implements Interfaces.Parts.ICustomPartDesignControl.Initialize
    mo_Host = host
    ' Shares the per-request "bbncapi" slot with display parts.
    HttpContext.Current.Items("bbncapi") = mo_Host.API

    'Add support for child controls implementing the interface ICustomPartDesignControl
    HandleChildDesignControls(Me)
  End Sub

  Private Sub HandleChildDesignControls(ByVal ParentControl As Control)
    For Each c As Control In ParentControl.Controls
      ' Depth-first: a child's subtree is initialized before the child itself. Only controls
      ' already present now are reached.
      If c.HasControls Then HandleChildDesignControls(c)
      Dim cDC As Interfaces.Parts.ICustomPartDesignControl = TryCast(c, Interfaces.Parts.ICustomPartDesignControl)
      If cDC IsNot Nothing Then
        ' A child that is itself a CustomPartEditorBase re-walks its own subtree in Initialize, so
        ' its descendants get Initialize twice.
        cDC.Initialize(mo_Host)
      End If
    Next
  End Sub

  ''' <summary>
  ''' If a part implements this procedure and returns true, then the part's record will be "removed" upon save.
  ''' </summary>
  ''' <returns>True/False. True = part record deleted; false = part record is not deleted.</returns>
  ''' <remarks>Ensure that you call the base method in your method to ensure future compatibility
  ''' with future releases.</remarks>
  Public Overridable Function OnDeleteContent() As Boolean Implements Interfaces.Parts.ICustomPartDesignControl.OnDeleteContent
  End Function

#Region "Content SAVE # Load Events"
  Public Overridable Sub OnLoadContent() Implements Interfaces.Parts.ICustomPartDesignControl.OnLoadContent
  End Sub
  ''' <summary>
  ''' Returns False unless overridden, since the function has no Return.
  ''' </summary>
  Public Overridable Function OnSaveContent(Optional ByVal bDialogIsClosing As Boolean = True) As Boolean Implements Interfaces.Parts.ICustomPartDesignControl.OnSaveContent
  End Function
  Public Overridable Sub PostSaveContent()
  End Sub
#End Region

#Region "Script Management"
  ''' <summary>
  ''' Pass in a string array of URLs.
  ''' Recommended alternative is to the script management methods of System.Web.UI.ScriptManager.
  ''' </summary>
  <Obsolete("Recommended alternative is to the script management methods of System.Web.UI.ScriptManager")>
  Public Overridable ReadOnly Property ScriptLinks() As String() Implements Interfaces.Parts.INetCommunityControls.ScriptLinks
    Get
      ' Nothing rather than an empty array. PreRender checks for Nothing before looping.
      Return Nothing
    End Get
  End Property
  ''' <summary>
  ''' Pass in a string array of scripts to load.
  ''' </summary>
  ''' <remarks>Recommended alternative is to the script management methods of System.Web.UI.ScriptManager.</remarks>
  <Obsolete("Recommended alternative is to the script management methods of System.Web.UI.ScriptManager")>
  Public Overridable ReadOnly Property Scripts() As String() Implements Interfaces.Parts.INetCommunityControls.Scripts
    Get
      Return Nothing
    End Get
  End Property
#End Region

  Public Overridable ReadOnly Property SelfScrolling() As Boolean Implements Interfaces.Parts.ICustomPartDesignControl.SelfScrolling
    Get
      Return False
    End Get
  End Property

  Public Overridable ReadOnly Property HelpURL() As String Implements Interfaces.Parts.ICustomPartDesignControl.HelpURL
    Get
      Return Nothing
    End Get
  End Property
#End Region

  Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
#Region "Script Registration"
    ' mo_Host is read without a Nothing check, so Initialize must run before PreRender.
    If Not mo_Host.Content.InDesignMode Then
      Dim msm As ScriptManager = scriptmanager.GetCurrent(Page), cnt As Integer = 1
      If Scripts IsNot Nothing Then
        For Each s As String In Scripts
          ' Same key scheme as the display base: ClientID plus a 1-based counter per instance.
          ScriptManager.RegisterClientScriptBlock(Page, Me.GetType, "Script" & ClientID & cnt.ToString, s, True)
          cnt += 1
        Next
      End If
      cnt = 1
      If ScriptLinks IsNot Nothing Then
        For Each s As String In ScriptLinks
          ScriptManager.RegisterClientScriptInclude(Page, Me.GetType, "ScriptLink" & ClientID & cnt.ToString, s)
          cnt += 1
        Next
      End If
    End If
#End Region
  End Sub

  Public Property ValidationGroup As String
    Get
      Return mValidationGroup
    End Get
    Set(value As String)
      mValidationGroup = value
    End Set
  End Property

End Class
End Namespace
