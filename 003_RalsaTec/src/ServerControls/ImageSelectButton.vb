' Renders a button that opens a client-side image picker through ApiSelectImage, plus a hidden
' input that carries the chosen image id across postbacks. The hidden field is created as a child
' control during Init, read back by SelectedImageId, and written just before the button in Render.
' PreRender builds the click script from the current properties and registers the script files
' that the click relies on.
Option Explicit On
Option Strict On
Imports System.Web.UI

Namespace ServerControls
  Public Class ImageSelectButton
    Inherits System.Web.UI.WebControls.Button
    Implements INamingContainer

    ''' <summary>
    ''' Inserted into the click script without quotes, so it must be a valid JavaScript expression;
    ''' the default makes the script pass the literal null.
    ''' </summary>
    Private mCBName As String = "null"
    Private mSelectedImageId As Integer = 0
    Private mSelectedImageUrl As String
    Private mbShowProps As Boolean
    Private mCBContext As String = ""

    ''' <summary>
    ''' Created in CreateChildControls; any member that touches it must run after
    ''' EnsureChildControls.
    ''' </summary>
    Protected hdnId As System.Web.UI.HtmlControls.HtmlInputHidden

    Public Property CallbackFunctionName() As String
      Get
        Return mCBName
      End Get
      Set(ByVal value As String)
        mCBName = value
      End Set
    End Property

    Public Property CallbackContext() As String
      Get
        Return mCBContext
      End Get
      Set(ByVal value As String)
        mCBContext = value
      End Set
    End Property

    Public Property SelectedImageId() As Integer
      Get
        ' A numeric value in the hidden field overrides the stored id. Otherwise the last id set is returned,
        ' which is 0 by default.
        If hdnId IsNot Nothing AndAlso Not String.IsNullOrEmpty(hdnId.Value) AndAlso IsNumeric(hdnId.Value) Then
          mSelectedImageId = CInt(hdnId.Value)
        End If
        Return mSelectedImageId
      End Get
      Set(ByVal value As Integer)
        ' Before child controls exist only the field is set; the hidden input picks the id up
        ' later only if nothing else writes it.
        If hdnId IsNot Nothing Then
          hdnId.Value = value.ToString
        End If
        mSelectedImageId = value
      End Set
    End Property

    Public Property SelectedImageUrl() As String
      Get
        If SelectedImageId > 0 Then
          ' The URL is always rebuilt from the id; for example, id 42 resolves "view.image?id=42"
          ' against the application root, and id 0 or below gives an empty string.
          mSelectedImageUrl = Page.ResolveUrl("view.image?id=" & SelectedImageId.ToString)
        Else
          mSelectedImageUrl = String.Empty
        End If
        Return mSelectedImageUrl
      End Get
      Set(ByVal value As String)
        mSelectedImageUrl = value
      End Set
    End Property

    Public Property ShowImageProperties() As Boolean
      Get
        Return mbShowProps
      End Get
      Set(ByVal value As Boolean)
        mbShowProps = value
      End Set
    End Property

    ''' <summary>
    ''' Creating the hidden field this early lets it receive posted form data, which SelectedImageId
    ''' then reads.
    ''' </summary>
    Private Sub ImageSelectButton_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
      Me.EnsureChildControls()
    End Sub

    Private Sub PartSelectButton_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
      ' Backslashes are escaped before quotes so the backslashes added for quotes are not doubled;
      ' for example, a context of a'b\c becomes 'a\'b\\c'. The trailing return false stops the
      ' button from posting back.
      OnClientClick = String.Format("ApiSelectImage({0},'{1}',{2},{3},'{4}');return false;", CallbackFunctionName, CallbackContext.Replace("\", "\\").Replace("'", "\'"), SelectedImageId, ShowImageProperties.ToString.ToLower, hdnId.ClientID)

      ' The type and keys match those used by the part buttons, so each script is included only
      ' once per page however many of these buttons it holds.
      ScriptManager.RegisterClientScriptInclude(Page, GetType(String), "API", Page.ResolveUrl("Client/Scripts/api.js"))
      ScriptManager.RegisterClientScriptInclude(Page, GetType(String), "ModalDialogs", Page.ResolveUrl("Client/Scripts/ModalDialogs.js"))
    End Sub

    Protected Overrides Sub CreateChildControls()
      hdnId = New HtmlControls.HtmlInputHidden()
      hdnId.ID = "hdnImgId"

      Controls.Add(hdnId)

      MyBase.CreateChildControls()
    End Sub

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
      ' Make sure we call EnsureChildControls
      ' For composite and templated controls, 
      '     this is usually done by overriding Control.DataBind.
      EnsureChildControls()

      ' The hidden input is written immediately before the button's own markup.
      hdnId.RenderControl(writer)
      MyBase.Render(writer)
    End Sub

  End Class
End Namespace
