' A dialog for choosing a SQL Server name, either from servers SQLDMO finds on the network or from
' those registered on this computer, or by typing one. The list is filled on the first activation
' and reloaded on refresh or when the user switches between the two sources. Names in the
' exclusion list are left out. The text box and list box mirror each other, with flags stopping
' each update from triggering the other. On OK the name goes to ServerName and any typed text is
' saved as the most recent server, which Load reads back.
Namespace Dialogs.MSSQL
Public Class SQLServerSelectForm
    Inherits Eltelix.CoreUI.Dialogs.BBDialog

	''' <summary>
	''' Compared case-insensitively against each listed server; if set to Nothing through
	''' ExcludeServersList, nothing is excluded.
	''' </summary>
	Private moExcludeList As New System.Collections.ArrayList
	Private msServerName As String
	''' <summary>
	''' Makes the list load only on the first Activated event, not every time the form regains
	''' focus.
	''' </summary>
	Private mbActivated As Boolean
	Private mbRegistered As Boolean
	Private mbLoading As Boolean
	''' <summary>
	''' Set while code changes one of the two controls, so the other control's handler does not
	''' write back and recurse.
	''' </summary>
	Private mbInIndexChange As Boolean

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		AddHandler TextBox1.MouseDown, AddressOf Me.handleMouseDown
	End Sub

	''' <summary>
	''' A preset value preselects a matching list item; after OK it holds the chosen name, after
	''' Cancel an empty string.
	''' </summary>
	Public Property ServerName() As String
		Get
			ServerName = msServerName
		End Get
		Set(ByVal Value As String)
			msServerName = Value
		End Set
	End Property
	Public Property ExcludeServersList() As System.Collections.ArrayList
		Get
			ExcludeServersList = moExcludeList
		End Get
		Set(ByVal Value As System.Collections.ArrayList)
			moExcludeList = Value
		End Set
	End Property
	Public Property RegisteredServers() As Boolean
		Get
			RegisteredServers = mbRegistered
		End Get
		Set(ByVal Value As Boolean)
			mbRegistered = Value
		End Set
	End Property
	''' <summary>
	''' The first item that matches ServerName or the previous selection, ignoring case, is
	''' selected. For example, with items A, B, C, ServerName "c" and a previous selection of "A",
	''' item A (index 0) wins because it comes first.
	''' </summary>
	Private Sub loadSQLServers()
		Dim i As Integer
		Dim oSQLDMO As SQLDMO.Application
		Dim objSQLServerList As System.Collections.ArrayList
		Dim sCurSelection As String
		Dim slectedIx As Integer


		Try
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

			oSQLDMO = New SQLDMO.Application

			If mbRegistered = True Then
				objSQLServerList = registeredServerList(oSQLDMO)
			Else
				objSQLServerList = availableServerList(oSQLDMO)
			End If

			Try
				' Captured before Items.Clear, which would lose it.
				If SvrListBox.SelectedIndex >= 0 Then
					sCurSelection = CStr(SvrListBox.SelectedItem)
				End If
				slectedIx = -1

				With SvrListBox
					.BeginUpdate()
					.Items.Clear()
					For i = 0 To objSQLServerList.Count - 1
						If Not excludeServer(CStr(objSQLServerList(i))) Then
							.Items.Add(objSQLServerList(i))
							If slectedIx < 0 Then
								If StrComp(CStr(objSQLServerList(i)), msServerName, CompareMethod.Text) = 0 Then
									slectedIx = .Items.Count - 1
								ElseIf StrComp(CStr(objSQLServerList(i)), sCurSelection, CompareMethod.Text) = 0 Then
									slectedIx = .Items.Count - 1
								End If
							End If
						End If
					Next

					' If nothing matched, the first item is selected, but only when the list is
					' not empty.
					If slectedIx < 0 Then
						slectedIx = 0
					End If
					.EndUpdate()
					If .Items.Count > 0 Then
						.SelectedIndex = slectedIx
					End If
				End With
			Catch

			End Try

		Catch e As Exception
			' Reached for failures outside the list-filling block, such as creating
			' SQLDMO.Application or reading registered servers.
			MsgBox(e.Message, MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "Eltelix")
		End Try

	End Sub
	Private Function availableServerList(ByVal oSQLDMO As SQLDMO.Application) As System.Collections.ArrayList
		Dim objServerList As New System.Collections.ArrayList
		Dim c As Integer
		Dim oSvrList As SQLDMO.NameList

		Try
			oSvrList = oSQLDMO.ListAvailableSQLServers

			' The SQLDMO NameList is indexed from 1. On any error, whatever was collected so far,
			' possibly nothing, is returned.
			For c = 1 To oSvrList.Count
				objServerList.Add(oSvrList.Item(c))
			Next

		Catch e As Exception

		End Try

		Return objServerList
	End Function
	''' <summary>
	''' Flattens every server group into one list of names. It has no handler of its own, so errors
	''' surface in loadSQLServers' outer Catch.
	''' </summary>
	Private Function registeredServerList(ByVal oSQLDMO As SQLDMO.Application) As System.Collections.ArrayList
		Dim objRegisteredServerList As New System.Collections.ArrayList
		Dim oRegisteredSvr As SQLDMO.RegisteredServer
		Dim oSvrGroupNames As SQLDMO.ServerGroup

		For Each oSvrGroupNames In oSQLDMO.ServerGroups
			For Each oRegisteredSvr In oSvrGroupNames.RegisteredServers
				objRegisteredServerList.Add(oRegisteredSvr.Name)
			Next
		Next

		Return objRegisteredServerList
	End Function
	''' <summary>
	''' Returns False when no entry matches or the list is Nothing.
	''' </summary>
	Private Function excludeServer(ByVal sSvrName As String) As Boolean
		Dim i As Integer

		If Not moExcludeList Is Nothing Then
			For i = 0 To moExcludeList.Count - 1
				If StrComp(CStr(moExcludeList(i)), sSvrName, CompareMethod.Text) = 0 Then
					excludeServer = True
					Exit For
				End If
			Next
		End If
	End Function
	Private Sub SQLServerSelectForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim sMru As String

		Me.Title = "Select SQL Server"
		mbLoading = True
		setLinkLabel()

		' The settings object is disposed right after the read; the saved name only pre-fills the
		' text box.
		With Me.GetUserIni()
			sMru = .GetIni("", "MRUSQLServer", "")
			.Dispose()

			If Len(sMru) > 0 Then
				Me.TextBox1.Text = sMru
			End If
		End With

		Me.EnableOk()
		SetupContextMenu()
		mbLoading = False
	End Sub
	Private Sub setLinkLabel()
		If mbRegistered = True Then
			Description = "The following servers are registered on this computer."
			lnkServerList.Text = "Available servers"
		Else
			Description = "The following servers are available on your network."
			lnkServerList.Text = "Registered servers"
		End If
	End Sub
	Private Sub SQLServerSelectForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
		If mbActivated = False Then
			mbActivated = True
			Me.Refresh()
			loadSQLServers()
		End If
	End Sub
	''' <summary>
	''' Non-empty typed text overrides the list selection. The text is also used when nothing is
	''' selected, and only this branch saves the most recent server.
	''' </summary>
	Private Sub SQLServerSelectForm_OKClick(ByVal sender As Object, ByRef e As BBDialog.BBDialogClickEventArgs) Handles MyBase.OKClick
		msServerName = CStr(SvrListBox.SelectedItem)

		If Len(msServerName) = 0 Or Len(TextBox1.Text) > 0 Then
			msServerName = TextBox1.Text
			With Me.GetUserIni()
				.PutIni("", "MRUSQLServer", msServerName)
				.Dispose()
			End With
		End If

	End Sub
	''' <summary>
	''' The settings name comes from the app domain's friendly name with backslashes turned into
	''' dots, or "BB.Net" if that is empty. Callers dispose the result.
	''' </summary>
	Private Function GetUserIni() As Eltelix.Core.Settings.UserIni
		Dim sPath As String

		sPath = System.AppDomain.CurrentDomain.FriendlyName

		If Len(sPath) = 0 Then
			sPath = "BB.Net"
		Else
			sPath = Replace(sPath, "\", ".")
		End If

		GetUserIni = New Eltelix.Core.Settings.UserIni(sPath)
	End Function
	Private Sub SQLServerSelectForm_CancelClick(ByVal sender As Object, ByRef e As BBDialog.BBDialogClickEventArgs) Handles MyBase.CancelClick
		msServerName = ""
	End Sub
	Private Sub RefreshListLinkLabel_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles RefreshListLinkLabel.LinkClicked
		loadSQLServers()
	End Sub
	Private Sub lnkServerList_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkServerList.LinkClicked
		' The flag flips before reloading, so the list and then the labels reflect the new source.
		mbRegistered = Not mbRegistered
		loadSQLServers()
		setLinkLabel()
	End Sub
	Private Sub SvrListBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SvrListBox.SelectedIndexChanged
		If mbLoading = False AndAlso mbInIndexChange = False Then
			' Skipped while the user is typing, so a prefix match does not overwrite the partial
			' text.
			If TextBox1.Focused = False Then
				mbInIndexChange = True
				TextBox1.Text = CStr(SvrListBox.SelectedItem)
				mbInIndexChange = False
			End If
		End If
	End Sub
	Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
		Dim idx As Integer

		' FindString does a case-insensitive prefix match; typing "SQL" selects the first item
		' starting with "SQL". The flag keeps SelectedIndexChanged from replacing the typed text.
		idx = SvrListBox.FindString(Me.TextBox1.Text)

		If idx >= 0 AndAlso mbInIndexChange = False Then
			mbInIndexChange = True
			Me.SvrListBox.SelectedIndex = idx
			mbInIndexChange = False
		End If

		EnableOk()
	End Sub
	Private Sub EnableOk()
		' OK depends only on the text box, since OKClick takes its name from there whenever it has
		' text.
		Me.OKBtn.Enabled = Len(Me.TextBox1.Text) > 0
	End Sub
	Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
		Me.TextBox1.SelectAll()
	End Sub
	Private Sub TextBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.Click
		Me.TextBox1.SelectAll()
	End Sub
	'********************************************************************************
	' Description:  Handles the right mouse click
	'
	' Parameters:   object sender
	'               System.Windows.Forms.MouseEventArgs e
	'
	' Returns:      Nothing
	'********************************************************************************
	Private Sub handleMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		' Focusing on a right-click triggers GotFocus, which selects all, so the context menu's
		' edit commands act on this text box.
		Dim ctl As Control

		ctl = CType(sender, Control)

		If e.Button = MouseButtons.Right AndAlso ctl.CanFocus = True Then
			ctl.Focus()
		End If

		ctl = Nothing
	End Sub
	Private Sub SetupContextMenu()
		Me.TextBox1.ContextMenu = New Eltelix.CoreUI.BBComHandlers.BBComContextMenu(New Eltelix.CoreUI.BBComHandlers.EditComMenu(Me), "EDITCOMMENU")
	End Sub
End Class
End Namespace
