' Renders a button whose click runs a part-edit script built by the API's navigation service from
' the part id, part type, callback name and context, and then cancels the postback. PreRender
' builds the script each request and registers the shared api.js and ModalDialogs.js includes.
Option Explicit On
Option Strict On
Imports System.Web.UI
Imports RalsaTec.API

Namespace ServerControls
  Public Class PartEditButton
    Inherits System.Web.UI.WebControls.Button

    Private mCBName As String = ""
    Private mPartId As Integer = 0
    Private mPartTypeId As Integer = 0
    Private mCBContext As String = ""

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

    Public Property PartTypeId() As Integer
      Get
        Return mPartTypeId
      End Get
      Set(ByVal value As Integer)
        mPartTypeId = value
      End Set
    End Property

    Public Property PartId() As Integer
      Get
        Return mPartId
      End Get
      Set(ByVal value As Integer)
        mPartId = value
      End Set
    End Property

    Private Sub PartSelectButton_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
      ' The returned text is used directly as client script, with "return false;" appended so the
      ' button does not submit the form.
      Dim sUrl As String = API.NetCommunity.Current.Navigation.GetPartEditURL(PartId, PartTypeId, CallbackFunctionName, CallbackContext)
      Me.OnClientClick = sUrl & "return false;"

      ' Same type and keys as the other picker buttons, so a page that holds several of them
      ' includes each file once.
      ScriptManager.RegisterClientScriptInclude(Page, GetType(String), "API", Page.ResolveUrl("Client/Scripts/api.js"))
      ScriptManager.RegisterClientScriptInclude(Page, GetType(String), "ModalDialogs", Page.ResolveUrl("Client/Scripts/ModalDialogs.js"))

    End Sub
  End Class
End Namespace
