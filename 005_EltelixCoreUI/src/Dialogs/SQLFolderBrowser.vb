' Presents a dialog for browsing folders on a SQL Server through the embedded sdbBrowse control,
' reached either through an SQLDMO server object or an SqlConnection. SQLServer, SQLConnection and
' Path pass straight through to the control. IncludeFiles and FileFilter are only held here and
' are copied to the control when the list first loads. That load waits for the first activation,
' so callers set every property before showing the dialog. A selected path is echoed in the status
' bar, and the OK and Cancel buttons close the dialog by setting DialogResult.
Imports Eltelix.CoreUI.Controls

Namespace Dialogs

Public Class SQLFolderBrowser

#Region " Initialization "
	Public Sub New()
		InitializeComponent()
	End Sub
#End Region

#Region " Properties "
	Public WriteOnly Property SQLServer() As SQLDMO.SQLServer
		Set(ByVal Value As SQLDMO.SQLServer)
			sdbBrowse.SQLServer = Value
		End Set
	End Property

	Public WriteOnly Property SQLConnection() As System.Data.SqlClient.SqlConnection
		Set(ByVal Value As System.Data.SqlClient.SqlConnection)
			sdbBrowse.SQLConnection = Value
		End Set
	End Property
	Public Property IncludeFiles() As Boolean
		Get
			Return _IncludeFiles
		End Get
		Set(ByVal Value As Boolean)
			_IncludeFiles = Value
		End Set
	End Property
	Private _IncludeFiles As Boolean

	Public Property FileFilter() As String
		Get
			Return _FileFilter
		End Get
		Set(ByVal Value As String)
			_FileFilter = Value
		End Set
	End Property
	Private _FileFilter As String

	Public Property Path() As String
		Get
			Return sdbBrowse.Path
		End Get
		Set(ByVal Value As String)
			sdbBrowse.Path = Value
		End Set
	End Property
#End Region

#Region " Methods "
	Private Sub SQLFolderBrowser_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
		' The flag makes the folder load run only on the first activation, so switching back to
		' the dialog later does not reload the list.
		If Not bRefreshed Then
			bRefreshed = True
			RefreshList()
		End If
	End Sub

	Private bRefreshed As Boolean

	''' <summary>
	''' SQLServer is checked before SQLConnection when naming the server, so a connection is ignored
	''' for the title once a server is set; if neither is set, the caption stays unchanged.
	''' </summary>
	Private Sub RefreshList()
		If Not sdbBrowse.SQLServer Is Nothing Then
			Text = "Loading folders on " & CType(sdbBrowse.SQLServer, SQLDMO._SQLServer).Name & " ..."
		ElseIf Not sdbBrowse.SQLConnection Is Nothing Then
			Text = "Loading folders on " & sdbBrowse.SQLConnection.DataSource & " ..."
		End If
		' The repaint makes the "Loading" caption appear before sdbBrowse.RefreshList blocks the
		' UI thread.
		Refresh()
		' These must be copied before sdbBrowse.RefreshList, which reads them when it builds the
		' list.
		sdbBrowse.FileFilter = _FileFilter
		sdbBrowse.IncludeFiles = _IncludeFiles
		sdbBrowse.RefreshList()
		If Not sdbBrowse.SQLServer Is Nothing Then
			Text = "Browse folders on " & CType(sdbBrowse.SQLServer, SQLDMO._SQLServer).Name
		ElseIf Not sdbBrowse.SQLConnection Is Nothing Then
			Text = "Browse folders on " & sdbBrowse.SQLConnection.DataSource
		End If
	End Sub

	Private Sub sdbBrowse_PathSelected(ByVal sender As Object, ByVal e As SQLDirBrowse.SQLDirBrowseEventArgs) Handles sdbBrowse.PathSelected
		sbrBrowse.Text = e.Path
	End Sub

	Private Sub handleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click, cmdCancel.Click
		If sender Is cmdOK Then
			DialogResult = Windows.Forms.DialogResult.OK
		Else
			DialogResult = Windows.Forms.DialogResult.Cancel
		End If
	End Sub

	Private Function validPath() As Boolean

	End Function
#End Region

End Class

End Namespace
