' Presents a dialog for choosing a SQL Server through SQLDMO, signing in with Windows or SQL
' authentication, and picking one of that server's databases. On the first activation the server
' combo is filled from either the registered or the network-available server list. Connecting
' fills the parallel lists moDBList and cboDatabase, and DatabaseInfo reads the selected entry
' back by index. The ExcludeList and IncludeFilesList properties filter which servers and database
' files are shown. Status text goes out through ServerComboFormMessage while a connection is
' attempted.
Imports Eltelix.Core.MSSQL
Imports System.IO

Namespace Dialogs.MSSQL

	Public Class SQLServerCombo

		''' <summary>
		''' Raised only by tryConnect: first "Connecting to server...", then a failure text or an
		''' empty string that tells listeners to clear their status.
		''' </summary>
		Public Event ServerComboFormMessage(ByVal sender As Object, ByVal e As ServerComboFormEventArgs)

		Public Sub New()
			MyBase.New()
			InitializeComponent()
		End Sub

#Region " Public Properties "

		''' <summary>
		''' Read by loadSQLServers to preselect a server. OK replaces it with the selected item,
		''' Cancel sets it to "", and changing the server selection updates it.
		''' </summary>
		Public Property ServerName() As String
			Get
				Return msServerName
			End Get
			Set(ByVal Value As String)
				msServerName = Value
			End Set
        End Property

		''' <summary>
		''' Its entries are matched two ways: as whole server names in excludeServer, and as
		''' "server\logical file name" keys in excludeDatabase.
		''' </summary>
		Public Property ExcludeList As ArrayList
			Get
				Return moExcludeList
			End Get
            Set(ByVal Value As ArrayList)
				moExcludeList = Value
			End Set
        End Property

		''' <summary>
		''' Holds bare physical file names without a directory. A Nothing or empty list lets every
		''' database file through.
		''' </summary>
		Public Property IncludeFilesList As ArrayList
			Get
				Return moIncludeFilesList
			End Get
            Set(ByVal Value As ArrayList)
				moIncludeFilesList = Value
			End Set
        End Property

		''' <summary>
		''' Chooses the source of the server list, and the server-list link flips it.
		''' </summary>
		Public Property RegisteredServers() As Boolean
			Get
				Return mbRegistered
			End Get
			Set(ByVal Value As Boolean)
				mbRegistered = Value
			End Set
        End Property

		''' <summary>
		''' When True, the server combo is locked and the first activation connects quietly and
		''' focuses the database combo.
		''' </summary>
		Public Property SelectDatabase() As Boolean
			Get
				Return mbSelectDatabase
			End Get
			Set(ByVal Value As Boolean)
				mbSelectDatabase = Value
			End Set
        End Property

		''' <summary>
		''' Backed by the two radio buttons, so False checks the SQL option rather than just
		''' clearing the Windows one.
		''' </summary>
		Public Property IntegratedLogin() As Boolean
			Get
                Return optUseWinNT.Checked
			End Get
			Set(ByVal Value As Boolean)
				If Value Then
                    optUseWinNT.Checked = True
				Else
                    optUseSQL.Checked = True
				End If
			End Set
        End Property

		Public Property LoginName() As String
			Get
                Return LoginNameTextBox.Text
			End Get
			Set(ByVal Value As String)
                LoginNameTextBox.Text = Value
			End Set
		End Property


        Public ReadOnly Property Password() As String
            Get
                Return PasswordTextBox.Text
            End Get
        End Property

		''' <summary>
		''' The index lookup works only because loadDatabases adds items to cboDatabase in the same
		''' order as moDBList. With no selection the getter returns Nothing.
		''' </summary>
		Public ReadOnly Property DatabaseInfo() As SQLDatabases.SQLDBInfo
			Get
				If cboDatabase.SelectedIndex >= 0 Then
                    Return moDBList(cboDatabase.SelectedIndex)
				End If
			End Get
        End Property

#End Region

#Region " Private Member Variables "
        Private moExcludeList As New ArrayList
		Private moIncludeFilesList As New ArrayList
		Private msServerName As String
		''' <summary>
		''' Makes the server load in the Activated handler run once, even though the form can be
		''' activated many times.
		''' </summary>
		Private mbActivated As Boolean
		Private mbRegistered As Boolean
		Private mbSelectDatabase As Boolean
		Private msDatabaseName As String
		Private msDatabasePath As String
		''' <summary>
		''' Stays Nothing until the first connect attempt, and enableControls keeps OK disabled
		''' while it is Nothing. It is reused for later attempts and closed when the form closes.
		''' </summary>
		Private moConnection As SQLDMO.SQLServer
        Private moToolTip As New ToolTip
		''' <summary>
		''' Holds SQLDBInfo entries, kept in step with the cboDatabase items.
		''' </summary>
		Private moDBList As New ArrayList
#End Region

#Region " Private Procedures "

#Region " Control Events "

        ''' <summary>
        ''' Any change to the authentication mode or the credentials re-evaluates which controls are
        ''' usable.
        ''' </summary>
        Private Sub handlesEnableControls(ByVal sender As Object, ByVal e As System.EventArgs) Handles optUseSQL.CheckedChanged, optUseWinNT.CheckedChanged, PasswordTextBox.TextChanged, LoginNameTextBox.TextChanged
            enableControls()
        End Sub

        ''' <summary>
        ''' Under SQL authentication, Test needs a non-empty login name; under Windows
        ''' authentication it is always enabled. OK needs a connection object and a selected
        ''' database.
        ''' </summary>
        Private Sub enableControls()
            If Me.optUseSQL.Checked Then
                Me.TestLinkLabel.Enabled = Len(Me.LoginNameTextBox.Text) > 0
            Else
                Me.TestLinkLabel.Enabled = True
            End If
            Me.LoginLabel.Enabled = Me.optUseSQL.Checked
            Me.LoginNameTextBox.Enabled = Me.optUseSQL.Checked
            Me.PasswordLabel.Enabled = Me.optUseSQL.Checked
            Me.PasswordTextBox.Enabled = Me.optUseSQL.Checked
            If moConnection Is Nothing Then
                Me.OKBtn.Enabled = False
            Else
                Me.OKBtn.Enabled = Me.cboDatabase.SelectedIndex >= 0
            End If
            ' This method never re-enables these two controls, so the lock lasts for the life of
            ' the form.
            If mbSelectDatabase Then
                Me.cboServers.Enabled = False
                Me.lnkServerList.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' A second OKClick/CancelClick handler pair further down also updates msServerName. Both
        ''' pairs run for the same click.
        ''' </summary>
        Private Sub SQLServerCombo_CancelClick(ByVal sender As Object, ByRef e As BBDialogClickEventArgs) Handles Me.CancelClick
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End Sub

        Private Sub SQLServerCombo_OKClick(ByVal sender As Object, ByRef e As BBDialogClickEventArgs) Handles Me.OKClick
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End Sub

#End Region


        ''' <summary>
        ''' The first listed item that matches either msServerName or the prior selection wins,
        ''' compared without regard to case. For example, with items "A","C","B", msServerName "b"
        ''' and prior selection "C", index 1 ("C") is selected. Excluded servers are skipped, so
        ''' they never become the selection.
        ''' </summary>
        Private Sub loadSQLServers()
            Cursor.Current = Cursors.WaitCursor
			Dim i As Integer
			Dim l As Integer
			Dim osDMO As SQLDMO.Application = New SQLDMO.ApplicationClass
			Dim oSvrList As ArrayList
			If mbRegistered Then
				oSvrList = registeredServerList(osDMO)
			Else
				oSvrList = availableServerList(osDMO)
			End If
			Dim iSel As Integer = -1
			Dim sSel As String
			Try
				With cboServers
					If .SelectedIndex >= 0 Then
						sSel = .SelectedItem
					End If
					.BeginUpdate()
					.Items.Clear()
					For i = 0 To oSvrList.Count - 1
						If Not excludeServer(oSvrList(i)) Then
							.Items.Add(oSvrList(i))
							If iSel < 0 Then
                                If StrComp(oSvrList(i), msServerName, CompareMethod.Text) = 0 Then
                                    iSel = .Items.Count - 1
                                Else
                                    If StrComp(oSvrList(i), sSel, CompareMethod.Text) = 0 Then
                                        iSel = .Items.Count - 1
                                    End If
                                End If
                            End If
						End If
					Next
					' With no match, the first server is chosen so that a selection exists
					' whenever the list has items.
					If iSel < 0 Then
						iSel = 0
					End If
					If iSel >= 0 And .Items.Count > 0 Then
						.SelectedIndex = iSel
					End If
					.Select()
					.EndUpdate()
                End With
			Catch
			End Try
			' This line is outside the Try, so the wait cursor is reset even when filling the
			' combo fails.
			Cursor.Current = Cursors.Default
		End Sub

        ''' <summary>
        ''' SQLDMO NameList items are 1-based, hence the loop from 1 to Count. Any failure returns
        ''' the names gathered so far, which may be none.
        ''' </summary>
        Private Function availableServerList(ByVal oSQLDMO As SQLDMO.Application) As ArrayList
            Dim oSvrList As New ArrayList
            Try
                Dim ol As SQLDMO.NameList = oSQLDMO.ListAvailableSQLServers
                For i As Integer = 1 To ol.Count
                    oSvrList.Add(ol.Item(i))
                Next
            Catch
            End Try
            Return oSvrList
        End Function

        ''' <summary>
        ''' Flattens every server group into one list, so a server registered in two groups appears
        ''' twice. This function has no error handling of its own.
        ''' </summary>
        Private Function registeredServerList(ByVal oSQLDMO As SQLDMO.Application) As ArrayList
            Dim oSvr As SQLDMO.RegisteredServer
            Dim oSvrGrp As SQLDMO.ServerGroup
            Dim oSvrList As New ArrayList
            For Each oSvrGrp In oSQLDMO.ServerGroups
                For Each oSvr In oSvrGrp.RegisteredServers
                    oSvrList.Add(oSvr.Name)
                Next
            Next
            Return oSvrList
        End Function

        Private Function excludeServer(ByVal sSvrName As String) As Boolean
            If Not moExcludeList Is Nothing Then
                Dim i As Integer
                For i = 0 To moExcludeList.Count - 1
                    ' An entry matches when it equals the server name, compared without regard to
                    ' case. For example, server "SRV" is hidden by entry "SRV" but not by entry
                    ' "SRV\Sales". With no match, the function returns its default False.
                    If StrComp(moExcludeList(i), sSvrName, CompareMethod.Text) = 0 Then
                        Return True
                    End If
                Next
            End If
        End Function

        ''' <summary>
        ''' Example: server " SRV " and logical file "Sales_Data" give the key "SRV\Sales_Data".
        ''' ArrayList.Contains uses String.Equals, so this match is case-sensitive, unlike
        ''' excludeServer. Without a match the function returns its default False.
        ''' </summary>
        Private Function excludeDatabase(ByVal sServer As String, ByVal sName As String) As Boolean
            If Not moExcludeList Is Nothing Then
                If moExcludeList.Count = 0 Then Return False
                If moExcludeList.Contains(Trim(sServer) & "\" & Trim(sName)) Then Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Only the file name is compared, so "C:\Data\Sales.mdf" is checked as "Sales.mdf". A
        ''' non-empty list without a match falls through to the default False.
        ''' </summary>
        Private Function includeDatabase(ByVal sPhysicalFile As String) As Boolean
            If Not moIncludeFilesList Is Nothing Then
                If moIncludeFilesList.Count = 0 Then Return True
                If moIncludeFilesList.Contains(Path.GetFileName(Trim(sPhysicalFile))) Then Return True
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' The link names the other list, the one a click will switch to.
        ''' </summary>
        Private Sub setLinkLabel()
            If mbRegistered Then
                Me.lnkServerList.Text = "Available servers"
            Else
                Me.lnkServerList.Text = "Registered servers"
            End If
        End Sub

        Private Sub SQLServerCombo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            setLinkLabel()
            enableControls()
        End Sub

        ''' <summary>
        ''' Refresh paints the form before the blocking server enumeration starts.
        ''' </summary>
        Private Sub SQLServerComboForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
            If Not mbActivated Then
                mbActivated = True
                Me.Refresh()
                loadSQLServers()
                If Me.mbSelectDatabase Then
                    tryConnect(True)
                    Me.cboDatabase.Focus()
                Else
                    Me.cboServers.Focus()
                End If
            End If
        End Sub

        Private Sub SQLServerComboForm_OKClick(ByVal sender As Object, ByRef e As BBDialogClickEventArgs) Handles Me.OKClick
            Me.msServerName = cboServers.SelectedItem
        End Sub

        Private Sub SQLServerComboForm_CancelClick(ByVal sender As Object, ByRef e As BBDialogClickEventArgs) Handles Me.CancelClick
            Me.msServerName = ""
        End Sub

        ''' <summary>
        ''' Flips the source first, so both the reload and the new label reflect the new mode.
        ''' </summary>
        Private Sub lnkServerList_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkServerList.LinkClicked
            mbRegistered = Not mbRegistered
            loadSQLServers()
            setLinkLabel()
        End Sub

        ''' <summary>
        ''' For an online non-system database, each data file that passes both filters adds one
        ''' entry, so a database with two such files is listed twice under the same name. An offline
        ''' database adds one entry with empty paths, because its files are not read. Each database
        ''' is processed in its own Try, so one that fails is skipped instead of stopping the load.
        ''' </summary>
        Private Sub loadDatabases()
            moDBList.Clear()
            Dim db As SQLDMO.Database
            Dim sqf As SQLDMO.FileGroup
            Dim dbf As SQLDMO.DBFile
            Dim i As Integer
            For i = 0 To moConnection.Databases.Count
                Try
                    db = moConnection.Databases.Item(i)
                    If Not db.SystemObject Then
                        If Not db.DBOption.Offline Then
                            For Each sqf In db.FileGroups
                                For Each dbf In sqf.DBFiles
                                    If includeDatabase(dbf.PhysicalName) And Not excludeDatabase(cboServers.Text, dbf.Name) Then
                                        Dim dbi As New SQLDatabases.SQLDBInfo
                                        With dbi
                                            .FileName = Path.GetFileName(Trim(dbf.PhysicalName))
                                            ' FilePath and FullPath both receive the full physical
                                            ' path.
                                            .FilePath = Trim(dbf.PhysicalName)
                                            .FullPath = Trim(dbf.PhysicalName)
                                            .ID = db.ID
                                            .Name = Trim(db.Name)
                                            moDBList.Add(dbi)
                                        End With
                                    End If
                                Next
                            Next
                        Else
                            Dim dbi As New SQLDatabases.SQLDBInfo
                            With dbi
                                .FileName = ""
                                .FilePath = ""
                                .FullPath = ""
                                .ID = db.ID
                                .Name = Trim(db.Name)
                                moDBList.Add(dbi)
                            End With
                        End If
                    End If
                Catch
                End Try
            Next
            ' Items must be added in moDBList order, because DatabaseInfo and the tooltip handler
            ' map a combo index straight to a list entry.
            With Me.cboDatabase
                .Items.Clear()
                Dim dbi As SQLDatabases.SQLDBInfo
                For Each dbi In moDBList
                    .Items.Add(dbi.Name)
                Next
                If .Items.Count > 0 Then
                    .SelectedIndex = 0
                End If
            End With
        End Sub

        ''' <summary>
        ''' The tooltip shows the full physical path, which is empty for an offline database.
        ''' </summary>
        Private Sub handlescboDatabaseChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDatabase.SelectedIndexChanged
            With Me.cboDatabase
                If .SelectedIndex >= 0 Then
                    Me.moToolTip.SetToolTip(Me.cboDatabase, CType(moDBList(.SelectedIndex), SQLDatabases.SQLDBInfo).FullPath)
                End If
                enableControls()
            End With
        End Sub

        Private Sub TestLinkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles TestLinkLabel.LinkClicked
            ' Not quiet, so a successful login is confirmed with a message box.
            tryConnect(False)
        End Sub

        ''' <summary>
        ''' Quiet suppresses only the success message; failure message boxes still appear. A new
        ''' connect attempt happens only when serverIsConnected reports no live connection. The
        ''' database lists are cleared first, so a failed attempt leaves them empty and OK disabled.
        ''' </summary>
        Private Sub tryConnect(ByVal Quiet As Boolean)
            If moConnection Is Nothing Then
                moConnection = New SQLDMO.SQLServerClass
            Else
                Try
                    moConnection.DisConnect()
                Catch

                End Try
            End If
            Cursor.Current = Cursors.WaitCursor
            RaiseEvent ServerComboFormMessage(Me, New ServerComboFormEventArgs("Connecting to server..."))
            If Me.serverIsConnected() Then

            Else
                moDBList.Clear()
                Me.cboDatabase.Items.Clear()
                enableControls()
                With moConnection
                    Try
                        ' Windows authentication is used whenever the SQL option is not checked;
                        ' the login fields are still passed to Connect.
                        .LoginSecure = Not Me.optUseSQL.Checked
                        .Connect(cboServers.Text, LoginNameTextBox.Text, PasswordTextBox.Text)
                        loadDatabases()
                        If Not Quiet Then MsgBox("Login to server '" & cboServers.Text & "' successful", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, Me.Text)
                    Catch ex As System.Runtime.InteropServices.COMException
                        ' On this error code the server named in the combo is started and the
                        ' connect is retried. A failure in the retry reports that the server
                        ' cannot be reached.
                        If ex.ErrorCode = -2147221504 Then
                            Try
                                .Start(False, cboServers.Text)
                                .Connect(cboServers.Text, Me.LoginNameTextBox.Text, PasswordTextBox.Text)
                                loadDatabases()
                                If Not Quiet Then MsgBox("Login to server '" & cboServers.Text & "' successful", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, Me.Text)
                            Catch
                                MsgBox("Unable to connect to server '" & cboServers.Text & "'", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, Me.Text)
                            End Try
                        ElseIf ex.ErrorCode = -2147203048 Then
                            MsgBox("Login failed for user '" & Me.LoginNameTextBox.Text & "'", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, Me.Text)
                            RaiseEvent ServerComboFormMessage(Me, New ServerComboFormEventArgs("Login failed for this user."))
                        Else
                            MsgBox("Unable to connect to server '" & cboServers.Text & "'", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, Me.Text)
                            RaiseEvent ServerComboFormMessage(Me, New ServerComboFormEventArgs(""))
                        End If
                    Finally
                        Cursor.Current = Cursors.Default
                        ' Runs after every branch, so any status text raised above is cleared once
                        ' the attempt ends.
                        RaiseEvent ServerComboFormMessage(Me, New ServerComboFormEventArgs(""))
                    End Try
                End With
            End If
        End Sub

        ''' <summary>
        ''' SQLDMO throws when ConnectionID is read without a live connection, so a successful read
        ''' counts as connected.
        ''' </summary>
        Private Function serverIsConnected() As Boolean
            Try
                Dim lID As Long = moConnection.ConnectionID
                Return True
            Catch
                Return False
            End Try
        End Function

        Private Sub cboDatabase_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDatabase.DropDown
            ' Static keeps the last connected server between drop-downs, so reopening the list for
            ' the same server does not reconnect. It is stored only after a successful connection,
            ' so a failed server is retried on the next drop-down.
            Static sLastServer As String
            If StrComp(sLastServer, cboServers.Text, CompareMethod.Text) <> 0 Then
                tryConnect(True)
                If serverIsConnected() Then sLastServer = cboServers.Text
            End If
        End Sub

		Private Sub cboServers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboServers.SelectedIndexChanged
			' Connects quietly only when a server name was already known and differs from the new
			' selection; the name is then recorded for the next comparison.
			If (msServerName <> cboServers.Text) And Len(msServerName) > 0 Then
				tryConnect(True)
			End If
			msServerName = cboServers.Text
        End Sub

        ''' <summary>
        ''' Releases the SQLDMO connection when the dialog closes, whether it closes through OK or
        ''' Cancel.
        ''' </summary>
        Private Sub SQLServerCombo_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
            If moConnection Is Nothing = False Then
                moConnection.Close()
            End If
        End Sub

#End Region

	End Class

End Namespace
