' Shows a dialog for choosing a SQL Server and an authentication mode, pre-filled from a
' most-recently-used list kept in the "ServerLogin" section of per-user ini settings. On load it
' reads the stored servers and authentication choice, but ServerName and IntegratedLogin, when set
' before the form loads, take precedence over the stored values. On OK it validates the input,
' copies server, login and password into fields read back through properties, and rewrites the
' list with the chosen server first. A UserIni supplied by the caller is reused and never
' disposed; otherwise a settings object is created and disposed on each load and each save.
Imports System.ComponentModel
Imports Eltelix.CoreUI.BBComHandlers

Namespace Dialogs.MSSQL
Public Class SQLServerLoginCombo
	Inherits BBDialog

	Public Sub New()
		MyBase.New()

		InitializeComponent()

		' A right click first moves focus to the control, so the context menu and the Enter
		' selection act on the control that was clicked.
		AddHandler cboSQLServer.MouseDown, AddressOf handleMouseDown
		AddHandler txtLoginName.MouseDown, AddressOf handleMouseDown
		AddHandler txtPassword.MouseDown, AddressOf handleMouseDown
	End Sub

	Private Const sMSGBOX_CAPTION As String = "Eltelix"

	Private m_sServerName As String = ""
	''' <summary>
	''' Starts True, so IntegratedLogin reports Windows authentication until OK succeeds or the
	''' caller assigns it.
	''' </summary>
	Private m_bIntegratedLogin As Boolean = True
	Private m_sLoginName As String = ""
	Private m_sPassword As String = ""

	Private Sub LoadServerMRUInfo()
		Dim mUserIni As Eltelix.Core.Settings.UserIni
		Dim i As Integer
		Dim iLocalIdx As Integer = -1
		Dim sTemp As String
		Dim iNumEntries As Integer
		Dim sCurrEntry As String
		Dim sLocalServer As String

		With cboSQLServer
			.BeginUpdate()
			.Items.Clear()

			Try
				mUserIni = GetUserIni()

				' Server list
				iNumEntries = mUserIni.GetIni("ServerLogin", "NumEntries", 0)
				If iNumEntries > 0 Then
					For i = 1 To iNumEntries
						sTemp = mUserIni.GetIni("ServerLogin", i.ToString(), "")
						' Blank numbered entries are skipped rather than added as empty items.
						If Len(sTemp) > 0 Then
							sCurrEntry = sTemp.ToLower()
							' The lowercase comparison treats "(local)", "localhost" and any
							' casing of them as the local server, which stops a second "(local)"
							' from being appended.
							If sCurrEntry = "(local)" OrElse sCurrEntry = "localhost" Then
								iLocalIdx = i - 1
							End If
							.Items.Add(sTemp)
						End If
					Next i
				End If
				' Ensures the list is never empty, so SelectedIndex = 0 below is valid. For
				' example, stored entries "SRV1" and "localhost" give items SRV1 and localhost,
				' and SRV1 is selected.
				If iLocalIdx = -1 Then .Items.Add("(local)")

				If Not mbServerOverride Then
					.SelectedIndex = 0
				Else
					sLocalServer = m_sServerName.ToLower()

					' A local override is matched only against a "(local)" item; if the list holds
					' just "localhost", no match is found and the override text is placed in the
					' edit box instead.
					If sLocalServer = "(local)" OrElse sLocalServer = "localhost" Then
						iLocalIdx = .FindStringExact("(local)")
					Else
						iLocalIdx = .FindStringExact(m_sServerName)
					End If

					If iLocalIdx > -1 Then
						.SelectedIndex = iLocalIdx
					Else
						.Text = m_sServerName
					End If
				End If

				' An explicitly set IntegratedLogin wins over the stored Authentication value, but
				' the login name is still read from the ini.
				If mbIntegratedOverride Then
					If m_bIntegratedLogin Then
						optWindowsAuth.Checked = True
					Else
						optSQLServerAuth.Checked = True
						txtLoginName.Text = mUserIni.GetIni("ServerLogin", "LoginName", "")
					End If
				Else
					' Authentication type
					If mUserIni.GetIni("ServerLogin", "Authentication", 0) = 0 Then
						optWindowsAuth.Checked = True
					Else
						optSQLServerAuth.Checked = True
						txtLoginName.Text = mUserIni.GetIni("ServerLogin", "LoginName", "")
					End If
				End If
			Catch e As Exception
				MsgBox(e.Message, MsgBoxStyle.Information, sMSGBOX_CAPTION)
			Finally
				' Only settings objects created by GetUserIni are disposed; a caller-supplied one
				' stays open for its owner.
				If ((Not mbExternalIni) AndAlso (Not (mUserIni Is Nothing))) Then
					mUserIni.Dispose()
					mUserIni = Nothing
				End If
				.EndUpdate()
			End Try
		End With
	End Sub

	Private Sub SaveServerMRUInfo()
		Dim mUserIni As Eltelix.Core.Settings.UserIni
		Dim i As Integer = 0
		Dim sCurr As String
		Dim sEntry As String

		With cboSQLServer
			Try
				mUserIni = GetUserIni()

				sCurr = .Text.ToUpper
				If (sCurr IsNot Nothing) AndAlso (sCurr.Length > 0) Then
					' The current text is written first with its original casing, then the other
					' items follow in list order, skipping case-insensitive matches. For example,
					' items A, B, C with text "b" give 1=b, 2=A, 3=C and NumEntries 3, while a
					' newly typed "D" gives D, A, B, C and NumEntries 4.
					mUserIni.PutIni("ServerLogin", "1", .Text)
					i = 1
					' Put all the others in the Internet Explorer ordering
					For Each sEntry In .Items
						' Only put those other than the current
						If sEntry.ToUpper.CompareTo(sCurr) <> 0 Then
							i += 1
							mUserIni.PutIni("ServerLogin", i.ToString(), sEntry)
						End If
					Next sEntry
				End If
				' With empty text, i stays 0, so the stored list is emptied.
				mUserIni.PutIni("ServerLogin", "NumEntries", i)

				' Save the authentication settings
				If optWindowsAuth.Checked Then
					mUserIni.PutIni("ServerLogin", "Authentication", 0)
					' The password is never written; only the mode and the login name persist.
					mUserIni.PutIni("ServerLogin", "LoginName", "")
				Else
					mUserIni.PutIni("ServerLogin", "Authentication", 1)
					mUserIni.PutIni("ServerLogin", "LoginName", txtLoginName.Text)
				End If
			Catch e As Exception
				MsgBox(e.Message, MsgBoxStyle.Information, sMSGBOX_CAPTION)
			Finally
				If ((Not mbExternalIni) AndAlso (Not (mUserIni Is Nothing))) Then
					mUserIni.Dispose()
					mUserIni = Nothing
				End If
				.EndUpdate()
			End Try
		End With
	End Sub

	Private m_oUserIni As Eltelix.Core.Settings.UserIni
	Private mbExternalIni As Boolean = False
	Private mbServerOverride As Boolean = False
	Private mbIntegratedOverride As Boolean = False

	Public Property ServerName() As String
		Get
			Return m_sServerName
		End Get
		Set(ByVal Value As String)
			If Not (Value Is Nothing) Then
				m_sServerName = Value
				' Any non-Nothing value, even an empty string, becomes an override; Nothing
				' restores the stored selection.
				mbServerOverride = True
			Else
				m_sServerName = ""
				mbServerOverride = False
			End If
		End Set
	End Property

	Public Property IntegratedLogin() As Boolean
		Get
			Return m_bIntegratedLogin
		End Get
		Set(ByVal Value As Boolean)
			m_bIntegratedLogin = Value
			' Any assignment, including True, makes the flag override the stored Authentication
			' setting.
			mbIntegratedOverride = True
		End Set
	End Property

	Public ReadOnly Property LoginName() As String
		Get
			Return m_sLoginName
		End Get
	End Property

	Public ReadOnly Property Password() As String
		Get
			Return m_sPassword
		End Get
	End Property

	Public Property UserIni() As Eltelix.Core.Settings.UserIni
		Get
			Return m_oUserIni
		End Get
		Set(ByVal Value As Eltelix.Core.Settings.UserIni)
			m_oUserIni = Value
			' Assigning Nothing makes load and save create and dispose their own settings object
			' again.
			mbExternalIni = Not (m_oUserIni Is Nothing)
		End Set
	End Property

	Private Function GetUserIni() As Eltelix.Core.Settings.UserIni
		If (m_oUserIni Is Nothing) Then
			' The settings name comes from the application domain's friendly name with backslashes
			' turned into dots, or "BB.Net" if it is empty.
			Dim sApp As String = System.AppDomain.CurrentDomain.FriendlyName

			If Len(sApp) = 0 Then
				sApp = "BB.Net"
			Else
				sApp = Replace(sApp, "\", ".")
			End If

			Dim oUserIni As New Eltelix.Core.Settings.UserIni(sApp)
			Return oUserIni
		Else
			Return m_oUserIni
		End If
	End Function

	Private Sub SQLServerLoginCombo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		LoadServerMRUInfo()
		SetupContextMenu()
	End Sub

	Private Sub lnkServerList_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkServerList.LinkClicked
		Dim sqlServerSltDlg As SQLServerSelectForm

		Try
			sqlServerSltDlg = New SQLServerSelectForm()
			With sqlServerSltDlg
				.ShowInTaskbar = False
				.ShowDialog()
				If Not .Cancelled Then
					' FindStringExact ignores case, so an existing item is selected rather than
					' duplicated; an unknown server is typed in as text.
					Dim iIndex As Integer = cboSQLServer.FindStringExact(sqlServerSltDlg.ServerName)
					If iIndex > -1 Then
						cboSQLServer.SelectedIndex = iIndex
					Else
						cboSQLServer.Text = sqlServerSltDlg.ServerName
					End If
				End If
			End With
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Information, sMSGBOX_CAPTION)
		Finally
			' The dialog variable is still Nothing if its constructor threw.
			If (Not (sqlServerSltDlg Is Nothing)) Then
				sqlServerSltDlg.Dispose()
				sqlServerSltDlg = Nothing
			End If
		End Try
	End Sub

	Private Sub SetAuthenticationEnabledState(ByVal sender As Object, ByVal e As System.EventArgs) Handles optWindowsAuth.CheckedChanged, optSQLServerAuth.CheckedChanged
		If optWindowsAuth.Checked Then
			lblLoginName.Enabled = False
			txtLoginName.Enabled = False
			lblPassword.Enabled = False
			txtPassword.Enabled = False
		Else
			lblLoginName.Enabled = True
			txtLoginName.Enabled = True
			lblPassword.Enabled = True
			txtPassword.Enabled = True
		End If
	End Sub

	Private Sub SQLServerLoginCombo_OKClick(ByVal sender As Object, ByRef e As BBDialog.BBDialogClickEventArgs) Handles MyBase.OKClick
		' Validation stops at the first failure, focusing that control and setting e.Cancel; an
		' empty password is accepted.
		If cboSQLServer.Text.Length = 0 Then
			MsgBox(Core.UtilityCode.StringLocalizer.BBString("You must select a SQL Server."), MsgBoxStyle.Information, sMSGBOX_CAPTION)
			cboSQLServer.Focus()
			e.Cancel = True
		ElseIf optSQLServerAuth.Checked AndAlso txtLoginName.Text.Length = 0 Then
			MsgBox(Core.UtilityCode.StringLocalizer.BBString("You must provide a valid SQL Server login name."), MsgBoxStyle.Information, sMSGBOX_CAPTION)
			txtLoginName.Focus()
			e.Cancel = True
		End If

		' No errors
		If Not e.Cancel Then
			' Results are copied only after validation passes, so the properties keep their
			' earlier values when OK is rejected.
			m_sServerName = cboSQLServer.Text
			If optWindowsAuth.Checked Then
				m_bIntegratedLogin = True
				m_sLoginName = ""
				m_sPassword = ""
			Else
				m_bIntegratedLogin = False
				m_sLoginName = txtLoginName.Text
				m_sPassword = txtPassword.Text
			End If

			SaveServerMRUInfo()
		End If
	End Sub

	Private Sub handleSelect(ByVal sender As Object, ByVal e As EventArgs) Handles cboSQLServer.Enter, txtPassword.Enter, txtLoginName.Enter
		If TypeOf sender Is TextBox Then
			DirectCast(sender, TextBox).SelectAll()
		Else
			' Any sender that is not a TextBox is treated as a ComboBox.
			DirectCast(sender, ComboBox).SelectAll()
		End If
	End Sub

	Private Sub handleMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
		Dim ctrl As Control = DirectCast(sender, Control)

		If e.Button = MouseButtons.Right Then
			If ctrl.CanFocus Then ctrl.Focus()
		End If

		ctrl = Nothing
	End Sub

	Private Sub SetupContextMenu()
		' Both text boxes share the same context menu instance.
		txtLoginName.ContextMenu = New BBComContextMenu(New EditComMenu(Me), "EDITCOMMENU")
		txtPassword.ContextMenu = txtLoginName.ContextMenu
	End Sub

End Class
End Namespace
