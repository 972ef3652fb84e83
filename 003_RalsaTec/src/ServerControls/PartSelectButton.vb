' Renders a button that opens a client-side part picker through ApiSelectPart, passing a callback,
' a context string and a part type filter, and then cancels the postback. The click script and the
' shared script includes are set up in PreRender from the current property values.
Option Explicit On
Option Strict On
Imports System.Web.UI
Imports RalsaTec.API

Namespace ServerControls
  Public Class PartSelectButton
    Inherits System.Web.UI.WebControls.Button

    Private mCBName As String = "null"
    Private mPartTypeFilter As Integer = 0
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

    Public Property FilterByPartType() As Integer
      Get
        Return mPartTypeFilter
      End Get
      Set(ByVal value As Integer)
        mPartTypeFilter = value
      End Set
    End Property

    Private Sub PartSelectButton_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
      ' The callback name is inserted unquoted, and the context has backslashes escaped before
      ' quotes. For example, onPick, C:\x and 3 give "ApiSelectPart(onPick,'C:\\x',3);return
      ' false;".
      Me.OnClientClick = "ApiSelectPart(" & CallbackFunctionName & ",'" & mCBContext.Replace("\", "\\").Replace("'", "\'") & "'," & mPartTypeFilter & ");return false;"
      ' Shares its keys with the image and edit buttons, so each script file is included only once
      ' per page.
      ScriptManager.RegisterClientScriptInclude(Page, GetType(String), "API", Page.ResolveUrl("Client/Scripts/api.js"))
      ScriptManager.RegisterClientScriptInclude(Page, GetType(String), "ModalDialogs", Page.ResolveUrl("Client/Scripts/ModalDialogs.js"))
    End Sub
  End Class
End Namespace
