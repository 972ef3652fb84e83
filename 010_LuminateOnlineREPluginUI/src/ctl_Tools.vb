' Supervisor tools page of the plugin options. It counts RE constituent records by their link
' state with LO, marks them dirty for resync, re-dirties record IDs read from a text file, opens
' the template export form and holds the debug-mode switches. Two checkboxes pick which set of
' records the count and the bulk link-and-dirty act on, and each change recounts. The partial-link
' run pulls batches of rows that were sent but never got an LO ID and looks each one up on the
' site. Each row is then either re-flagged in RE, or dirtied on LO and stamped as sent;
' failedRecordIds is shared across the batches of one run.
Imports System.Text
Imports System.IO
Imports System.Data.SqlClient
Imports System.Threading
Imports Eltelix.OpenAPI.Proxy.V1_0.Constituent
Imports Eltelix.OpenAPI.Proxy.V1_0.DTO
Imports Eltelix.PIA.RE7.COMMONUI

Partial Public Class ctl_Tools
    Inherits ctlPluginOptionBase

    ''' <summary>
    ''' Upper bound on rows one partial-link run handles. When more exist, LinkDirtyRecords stops
    ''' its loop at 19800, which with 200-row passes gives 100 passes and 20000 rows.
    ''' </summary>
    Private Const MaxRecordsDirtyCount As Integer = 20000
    ''' <summary>
    ''' Rows fetched per pass by SELECT TOP, and also the step of the pass loop in LinkDirtyRecords.
    ''' </summary>
    Private Const BatchCount As Integer = 200
    ''' <summary>
    ''' Record IDs whose batch failed during the current partial-link run. Later passes of the
    ''' same run leave them out.
    ''' </summary>
    Private failedRecordIds As New List(Of Integer)

    ''' <summary>
    ''' True when the version value read from the session is at least 795; only then is the
    ''' export-template group shown.
    ''' </summary>
    Friend ReadOnly Property AtLeastRE795 As Boolean
        Get
            Return SessionContext.VersionInfo(CType(1, Eltelix.PIA.RE7.BBInterfaces.BBVersionInfo)) >= 795
        End Get
    End Property

    ''' <summary>
    ''' Applies the rights checks, shows the current count for the selected mode and loads the
    ''' stored debug flags into the checkboxes; Save writes the same two flags back.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        lblTop.Text = "Tools"
        CheckRoleAndPluginVersion()
        CountConstituentRecordsNotLinked()
        chkEnableDebugMode.Checked = Options.IsDebugMode
        chkRemoveDebugLogs.Checked = Options.RemoveDebugLogs
    End Sub

    Public Overrides Sub Save()
        Options.IsDebugMode = chkEnableDebugMode.Checked
        Options.RemoveDebugLogs = chkRemoveDebugLogs.Checked
    End Sub

    Public Overrides Sub Closedown()
    End Sub

    Public Overrides Function IsInvalid() As Boolean
        Return False
    End Function

    Private Function ValidateCode() As Boolean
        Return True
    End Function

    Private Sub CheckRoleAndPluginVersion()
        ' Each group needs supervisor rights for the current user; the template export also needs
        ' AtLeastRE795.
        gbExportTemplate.Visible = SessionContext.Security.HasSuperVisorRights(Me.Plugin.SessionContext.CurrentUserID) And AtLeastRE795
        gbLinkAndDirty.Visible = SessionContext.Security.HasSuperVisorRights(Me.Plugin.SessionContext.CurrentUserID)
        grpDebugMode.Visible = SessionContext.Security.HasSuperVisorRights(Me.Plugin.SessionContext.CurrentUserID)
    End Sub

    ''' <summary>
    ''' Counts individual constituents (KEY_INDICATOR 'I', IS_CONSTITUENT -1) for the mode picked by
    ''' the checkboxes and appends the number to the label. Unconfirmed is tested first, so it wins
    ''' if both boxes are checked. For users without supervisor rights nothing is queried and the
    ''' label is left unchanged.
    ''' </summary>
    Private Sub CountConstituentRecordsNotLinked()
        If SessionContext.Security.HasSuperVisorRights(Me.Plugin.SessionContext.CurrentUserID) Then
            Dim recordCount As Integer
            Dim sql As New StringBuilder()
            If chkUconfirmedRecords.Checked Then
                sql.Append("SELECT Count(ID) from dbo.RECORDS(nolock) ")
                sql.Append("WHERE id  IN (SELECT recordid FROM luminaterecord(nolock) where DateSent is null  and dirty=0) ")
                sql.Append("AND KEY_INDICATOR = 'I' and IS_CONSTITUENT = -1 ")
                lblUnlinkRecords.Text = "Total unconfirmed constituent records from LO"
            ElseIf chkAllRecords.Checked Then
                sql.Append("SELECT Count(ID) from dbo.RECORDS(nolock) ")
                sql.Append("WHERE (id  IN (SELECT recordid FROM luminaterecord(nolock) where dirty=0) ")
                sql.Append("Or id  NOT IN (SELECT recordid FROM luminaterecord(nolock))) ")
                sql.Append("AND KEY_INDICATOR = 'I' and IS_CONSTITUENT = -1 ")
                lblUnlinkRecords.Text = "Total constituent records are not dirty"
            Else
                sql.Append("SELECT Count(ID) from dbo.RECORDS(nolock) ")
                sql.Append("WHERE id NOT IN (SELECT recordid FROM luminaterecord(nolock)) ")
                sql.Append("AND KEY_INDICATOR = 'I' and IS_CONSTITUENT = -1 ")
                lblUnlinkRecords.Text = "Total constituent records not linked to LO"
            End If
            Try
                Dim db As New REDataBaseAccess(Me.Plugin.SessionContext)
                ' On failure the message is shown, and the label keeps the mode text without a
                ' number.
                recordCount = CInt(db.ExecuteScalar(sql.ToString()))
                lblUnlinkRecords.Text = lblUnlinkRecords.Text & ": " & CStr(recordCount)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Plugin.SessionContext.MsgBoxCaption)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds one multi-statement batch whose last statement is a SELECT Count. ExecuteScalar
    ''' returns that count because the DECLARE, INSERT and UPDATE statements before it return no
    ''' result set. Each mode first captures the matching record IDs in a table variable, so the
    ''' final count reflects the rows captured before they were changed.
    ''' </summary>
    Private Sub LinkAndDirtyConstituentRecords()
        Dim recordCount As Integer
        Dim sql As New StringBuilder()
        If chkUconfirmedRecords.Checked Then
            sql.Append("DECLARE @UnconfirmedlinkRecords TABLE(RecordID INT NOT NULL, DATE_LAST_CHANGED DATETIME NOT NULL); ")
            sql.Append("INSERT INTO @UnconfirmedlinkRecords ")
            sql.Append("SELECT ID, DATE_LAST_CHANGED from dbo.RECORDS(nolock) ")
            sql.Append("WHERE id  IN (SELECT recordid FROM luminaterecord(nolock) where DateSent is null and dirty=0 ) ")
            sql.Append("AND KEY_INDICATOR = 'I' and IS_CONSTITUENT = -1 ")
            ' Action 0 becomes 2 and other actions are kept; REVersion is bumped on every touched
            ' row.
            sql.Append("update LuminateRecord set dirty=1, Action= ( case when LuminateRecord.Action = 0 then 2 else LuminateRecord.Action end), ")
            sql.Append("REVersion=REVersion+1 where recordid IN ( SELECT RecordID FROM @UnconfirmedlinkRecords) ")
        Else
            If chkAllRecords.Checked Then
                sql.Append("DECLARE @NotDirtyRecords TABLE(RecordID INT NOT NULL, DATE_LAST_CHANGED DATETIME NOT NULL); ")
                sql.Append("INSERT INTO @NotDirtyRecords ")
                sql.Append("SELECT ID, DATE_LAST_CHANGED from dbo.RECORDS(nolock) ")
                sql.Append("WHERE id IN (SELECT recordid FROM luminaterecord(nolock) where dirty=0)  ")
                sql.Append("AND KEY_INDICATOR = 'I' and IS_CONSTITUENT = -1 ")
                ' The CASE reads Dirty as it was before this UPDATE, so rows selected with dirty=0
                ' get Action 2. DateConfirmed and DateSent are cleared, so these rows no longer
                ' count as sent.
                sql.Append("update LuminateRecord set dirty=1, Action = (case when LuminateRecord.Dirty = 0 then 2 else LuminateRecord.Action end), ")
                sql.Append("DateConfirmed=null, DateSent=null, REVersion=REVersion+1 where recordid IN ( SELECT RecordID FROM @NotDirtyRecords) ")
            End If
            ' All mode and the default mode then create LuminateRecord rows for unlinked
            ' constituents: Dirty 1, Action 2, REVersion 1, and DateModified copied from the
            ' record's DATE_LAST_CHANGED.
            sql.Append("DECLARE @UnlinkRecords TABLE(RecordID INT NOT NULL, DATE_LAST_CHANGED DATETIME NOT NULL); ")
            sql.Append("INSERT INTO @UnlinkRecords ")
            sql.Append("SELECT ID, DATE_LAST_CHANGED from dbo.RECORDS(nolock) ")
            sql.Append("WHERE id NOT IN (SELECT recordid FROM luminaterecord(nolock)) ")
            sql.Append("AND KEY_INDICATOR = 'I' and IS_CONSTITUENT = -1 ")
            sql.Append("INSERT INTO dbo.LuminateRecord(RecordID, Dirty, DateModified,Action,REVersion) ")
            sql.Append("SELECT RecordID, 1, DATE_LAST_CHANGED,2,1 ")
            sql.Append("FROM @UnlinkRecords ")
        End If
        If chkUconfirmedRecords.Checked Then
            sql.Append("SELECT Count(RecordID) FROM @UnconfirmedlinkRecords")
        ElseIf chkAllRecords.Checked Then
            ' All mode counts the union of inserted and re-dirtied rows. A record can sit in only
            ' one of the two table variables, since one needs an existing LuminateRecord row and
            ' the other needs none.
            sql.Append("SELECT Count(RecordID) FROM   LuminateRecord where (recordid IN ( SELECT RecordID FROM @UnlinkRecords)) or (recordid IN ( SELECT RecordID FROM @NotDirtyRecords))")
        Else
            sql.Append(" SELECT Count(RecordID) FROM @UnlinkRecords")
        End If
        Try
            Cursor.Current = Cursors.WaitCursor
            Dim db As New REDataBaseAccess(Me.Plugin.SessionContext)
            recordCount = CInt(db.ExecuteScalar(sql.ToString()))
            ' Refreshes the label so it shows what remains for the current mode after the update.
            CountConstituentRecordsNotLinked()
            Dim message As String
            ' 0 and 1 both take the singular text, so 1 gives "1 record was dirtied."; the same
            ' text is logged first and then shown.
            If recordCount.Equals(1) Or recordCount.Equals(0) Then
                message = " record was dirtied."
            Else
                message = " records were dirtied."
            End If
            InsertMergeRecordLog(CStr(recordCount) & message, 6)
            MsgBox(CStr(recordCount) & message, MsgBoxStyle.OkOnly, Me.Plugin.SessionContext.MsgBoxCaption)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Plugin.SessionContext.MsgBoxCaption)
        End Try
        ' Runs after both success and the error box.
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Reads record IDs from a .txt file, one per line, and re-dirties those LuminateRecord rows in
    ''' UPDATE batches of 5000 IDs once the user confirms the total.
    ''' </summary>
    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        Dim openFileDialog1 As New OpenFileDialog()
        Dim errorMessage As String = "Cannot read file from disk. Original error: "
        openFileDialog1.InitialDirectory = "c:\"
        openFileDialog1.Filter = "txt files (*.txt)|*.txt"
        openFileDialog1.FilterIndex = 2
        openFileDialog1.RestoreDirectory = True
        Dim recordCount As Integer
        Dim line As String
        Dim ids As StringBuilder
        Dim fileName As String
        Dim batches As ArrayList
        Dim reader As StreamReader
        If openFileDialog1.ShowDialog() = DialogResult.OK Then
            Try
                recordCount = 0
                line = String.Empty
                ids = New StringBuilder()
                fileName = openFileDialog1.FileName
                ' The name only has to contain ".txt" somewhere; otherwise the method returns
                ' before reading.
                If InStr(fileName, ".txt") <= 0 Then
                    MessageBox.Show("Please only use files provided by Eltelix support. ", "Luminate Remediation")
                    Return
                End If
                ' From here on, errors are reported with this prefix instead of the file-read one.
                errorMessage = "Database error "
                batches = New ArrayList()
                If Not String.IsNullOrEmpty(fileName) Then
                    reader = New StreamReader(fileName)
                    While reader.Peek() >= 0
                        line = reader.ReadLine()
                        ' Lines that IsNumeric rejects, blank ones included, are skipped and not
                        ' counted.
                        If IsNumeric(line) Then
                            ' A new builder starts at the first ID and right after each full
                            ' batch. With 12000 IDs this gives batches of 5000, 5000 and 2000, and
                            ' the last one is added after the loop.
                            If recordCount = 0 Or recordCount Mod 5000 = 0 Then
                                ids = New StringBuilder()
                            End If
                            recordCount += 1
                            If ids.Length > 0 Then
                                ids.Append(",").Append(line)
                            Else
                                ids.Append(line)
                            End If
                            If recordCount Mod 5000 = 0 Then
                                batches.Add(ids)
                            End If
                        End If
                    End While
                    ' Adds the partly filled last batch. When the total is an exact multiple of
                    ' 5000, that batch was already added inside the loop.
                    If recordCount Mod 5000 > 0 Then
                        batches.Add(ids)
                    End If
                    reader.Close()
                End If
                ' With no numeric lines, nothing is updated.
                If recordCount = 0 Then
                    MessageBox.Show("No records found, no records will be processed. ", "Luminate Remediation")
                    Return
                End If
                If MessageBox.Show("Please make sure no other large processes are executing. " & CStr(recordCount) & " records will be processed, continue? ", "Luminate Remediation", MessageBoxButtons.YesNo) = DialogResult.Yes AndAlso recordCount > 0 AndAlso batches.Count > 0 Then
                    For Each batch As StringBuilder In batches
                        Cursor.Current = Cursors.WaitCursor
                        ' Makes the same changes as the All mode re-dirty: dirty set, Action 2 for
                        ' rows that were not dirty, sent and confirmed dates cleared, REVersion
                        ' bumped. IDs without a LuminateRecord row are only updated where a row
                        ' exists, never inserted.
                        Dim sql As String = "update LuminateRecord set dirty=1, Action = (case when LuminateRecord.Dirty = 0 then 2 else LuminateRecord.Action end),DateConfirmed=null,DateSent=null,REVersion=REVersion+1 where recordid in (" & batch.ToString() & ")"
                        Dim db As New REDataBaseAccess(Me.Plugin.SessionContext)
                        db.OpenConnection(REDataBaseAccess.EConnectionType.User)
                        ' Opens a fresh connection per batch; the 120-second timeout applies to
                        ' each UPDATE on its own.
                        Using connection As SqlConnection = db.SQLConnection
                            Using command As SqlCommand = connection.CreateCommand()
                                command.CommandTimeout = 120
                                command.CommandType = CommandType.Text
                                command.CommandText = sql
                                command.ExecuteNonQuery()
                            End Using
                        End Using
                        ' The label shows the total ID count read from the file, not the number of
                        ' rows the UPDATEs affected.
                        lblOutput.Text = CStr(recordCount) & " record id's were updated."
                    Next
                End If
                Return
            Catch ex As Exception
                ' An error stops the remaining batches, while batches already executed stay
                ' applied because each runs as its own command.
                MessageBox.Show(errorMessage & ex.Message)
                Return
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Opens the template form modally with the current session and plugin.
        Dim templateForm As New frmTemplate(SessionContext, Me.Plugin)
        templateForm.ShowDialog()
    End Sub

    Private Sub btnDirtyRecords_Click(sender As Object, e As EventArgs) Handles btnDirtyRecords.Click
        ' The link-and-dirty runs only after the user answers Yes.
        If MsgBox("Are you sure you want to dirty constituent records? This process takes time to sync to Luminate Online. Do not perform heavy processing tasks until the sync completes.", MsgBoxStyle.YesNo, Me.Plugin.SessionContext.MsgBoxCaption) = MsgBoxResult.Yes Then
            LinkAndDirtyConstituentRecords()
        End If
    End Sub

    Private Sub chkUconfirmedRecords_CheckedChanged(sender As Object, e As EventArgs) Handles chkUconfirmedRecords.CheckedChanged
        ' Keeps the two mode checkboxes exclusive. Clearing the other box fires its own handler,
        ' which also recounts, and then the count is refreshed for this box's state.
        If chkUconfirmedRecords.CheckState = CheckState.Checked And chkAllRecords.CheckState = CheckState.Checked Then
            chkAllRecords.CheckState = CheckState.Unchecked
        End If
        CountConstituentRecordsNotLinked()
    End Sub

    Private Sub chkAllRecords_CheckedChanged(sender As Object, e As EventArgs) Handles chkAllRecords.CheckedChanged
        ' Mirror of the unconfirmed handler: checking All clears Unconfirmed before the recount.
        If chkAllRecords.CheckState = CheckState.Checked And chkUconfirmedRecords.CheckState = CheckState.Checked Then
            chkUconfirmedRecords.CheckState = CheckState.Unchecked
        End If
        CountConstituentRecordsNotLinked()
    End Sub

    ''' <summary>
    ''' Writes one LuminateLog row stamped with the server time; the message is sent as a parameter,
    ''' with Nothing turned into an empty string. Any error is swallowed, so a failed log write
    ''' never interrupts the caller.
    ''' </summary>
    Private Sub InsertMergeRecordLog(message As String, type As Integer)
        Try
            Dim sql As String = "insert into LuminateLog( DateModified, Message, Type ) values( GetDate(), @Message, @Type )"
            Dim db As New REDataBaseAccess(Me.Plugin.SessionContext)
            db.OpenConnection(REDataBaseAccess.EConnectionType.User)
            Using connection As SqlConnection = db.SQLConnection
                Using command As SqlCommand = connection.CreateCommand()
                    command.CommandType = CommandType.Text
                    command.CommandText = sql
                    command.Parameters.AddWithValue("@Message", If(message, String.Empty))
                    command.Parameters.AddWithValue("@Type", type)
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies one of two updates to the comma-separated record IDs in sqlContents. With dirtyInRE,
    ''' rows are flagged dirty, their dates are cleared and REVersion is bumped; otherwise both
    ''' dates are set to now, which keeps the rows out of the partial-link query since that query
    ''' needs DateSent more than 24 hours back. Errors are rethrown so the caller can record the
    ''' batch as failed.
    ''' </summary>
    Private Sub UpdateRecordsInRE(sqlContents As String, dirtyInRE As Boolean)
        Try
            Dim sql As String = ""
            If dirtyInRE Then
                sql = "update LuminateRecord set dirty=1, DateConfirmed=null, DateSent=null, Action= ( case when LuminateRecord.Action = 0 then 2 else LuminateRecord.Action end) , REVersion= REVersion+1 where recordid in (" & sqlContents.ToString() & ")"
            Else
                sql = "update LuminateRecord set  DateConfirmed= getdate(), DateSent= getdate() where recordid in (" & sqlContents.ToString() & ")"
            End If
            Dim db As New REDataBaseAccess(Me.Plugin.SessionContext)
            db.OpenConnection(REDataBaseAccess.EConnectionType.User)
            Using connection As SqlConnection = db.SQLConnection
                Using command As SqlCommand = connection.CreateCommand()
                    command.CommandType = CommandType.Text
                    command.CommandText = sql
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub btnPartialLinkDirty_Click(sender As Object, e As EventArgs) Handles btnPartialLinkDirty.Click
        ' LinkDirtyRecords runs on the UI thread, since it reads the parent form and shows owned
        ' dialogs. The button stays disabled until the run ends.
        btnPartialLinkDirty.Enabled = False
        Try
            LinkDirtyRecords()
        Finally
            btnPartialLinkDirty.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Runs the partial-link pass loop. The failed list is reset first, so exclusions last only for
    ''' this run. Work starts only after two confirmations and a successful connection test, and
    ''' AndAlso means the test runs only when the user agreed.
    ''' </summary>
    Private Sub LinkDirtyRecords()
        failedRecordIds.Clear()
        Dim recordCount As Integer = CountPartialLinkedConstituent()
        Dim message As String = ""
        If recordCount > MaxRecordsDirtyCount Then
            message = "Partial linked records found: " & CStr(recordCount) & ". " & CStr(MaxRecordsDirtyCount) & " records can be processed at a time. Are you sure you want to continue?"
        ElseIf recordCount > 0 Then
            message = "Partial linked records found: " & CStr(recordCount) & ". Are you sure you want to process these records?"
        Else
            message = "Partial linked records not found."
        End If
        If recordCount > 0 Then
            If MsgBox(message, MsgBoxStyle.YesNo, Me.ParentForm.Text) = MsgBoxResult.Yes AndAlso MsgBox("This process takes time to dirty constituents in Luminate Online. Please do not close RE until processing completes.", MsgBoxStyle.OkCancel, Me.ParentForm.Text) = MsgBoxResult.Ok AndAlso TestConnection() Then
                InsertMergeRecordLog(DateTime.Now.ToString("MM\/dd\/yy HH:mm") & ":[Partial link dirty process start.]", 6)
                ' With 25000 rows, processed runs 0 to 19800: 100 passes of up to 200 rows. With
                ' 450 rows it runs 0, 200, 400: three passes. Each pass re-queries, so it sees
                ' only rows not yet stamped, dirtied or failed.
                For processed As Integer = 0 To If(recordCount > MaxRecordsDirtyCount, 19800, recordCount) Step BatchCount
                    ' Lets pending window messages run between passes.
                    Application.DoEvents()
                    ' True means the progress dialog was cancelled, so the start entry gets a
                    ' cancel entry and the remaining passes are skipped.
                    If DirtyPartialLinkedConstituent(recordCount, processed) Then
                        InsertMergeRecordLog(DateTime.Now.ToString("MM\/dd\/yy HH:mm") & ":[Partial link dirty process cancel.]", 6)
                        Return
                    End If
                Next
                InsertMergeRecordLog(DateTime.Now.ToString("MM\/dd\/yy HH:mm") & ":[Partial link dirty process complete.]", 6)
            End If
        Else
            MsgBox(message, MsgBoxStyle.OkOnly, Me.ParentForm.Text)
        End If
    End Sub

    ''' <summary>
    ''' Processes one batch: fetches up to 200 partial-linked rows, then inside a progress dialog
    ''' looks up each record on LO and sorts it. Records with no LO constituent are re-dirtied in
    ''' RE; the rest are dirtied on LO in one call and then stamped as sent. Returns True only when
    ''' the dialog ends with Cancel, and False without supervisor rights or after an error, so the
    ''' run moves on.
    ''' </summary>
    Private Function DirtyPartialLinkedConstituent(total_count As Integer, Processed_count As Integer) As Boolean
        Dim cancelled As Boolean = False
        If SessionContext.Security.HasSuperVisorRights(Me.Plugin.SessionContext.CurrentUserID) Then
            Try
                Dim ds As DataSet
                Dim sql As New StringBuilder()
                sql.Append(" Declare @MESSAGETIMEOUT int; ")
                sql.Append(" Set @MESSAGETIMEOUT = 24; ")
                sql.Append(" Select top " & CStr(BatchCount) & " RecordID From LuminateRecord ")
                sql.Append(" Where EXISTS( Select id From dbo.records (nolock) ")
                sql.Append(" Where id = RecordID And KEY_INDICATOR = 'I' And IS_CONSTITUENT = -1 ) ")
                ' A partial link has no LuminateID, is already sent and not dirty, and was sent
                ' more than @MESSAGETIMEOUT (24) hours ago; the oldest DateSent comes first.
                sql.Append(" And LuminateID Is null And DateSent Is Not null And dirty = 0 ")
                If failedRecordIds.Count > 0 Then
                    ' Builds one parameter name per failed ID; with three it gives "Not In
                    ' (@failed0, @failed1, @failed2)", and the loop below binds the values.
                    sql.Append(" And RecordID Not In (@failed" & String.Join(", @failed", Enumerable.Range(0, failedRecordIds.Count)) & ") ")
                End If
                sql.Append(" And datediff( hour, LuminateRecord.DateSent, getdate() ) > @MESSAGETIMEOUT Order by DateSent  ")
                Dim db As New REDataBaseAccess(Me.Plugin.SessionContext)
                db.OpenConnection(REDataBaseAccess.EConnectionType.User)
                Using cmd As SqlCommand = db.CreateSqlCommand(sql.ToString()), adapter As New SqlDataAdapter(cmd)
                    For i As Integer = 0 To failedRecordIds.Count - 1
                        cmd.Parameters.AddWithValue("@failed" & i, failedRecordIds(i))
                    Next
                    ds = New DataSet()
                    adapter.Fill(ds)
                End Using
                ' The dataset is filled and the connection closed before the dialog opens, so the
                ' lambda works on this snapshot.
                db.CloseConnection()
                Dim progress As New OpenApiProgress(
                    Sub(onStatusChange As OpenApiProgress.StatusChangeCallback, onStatusComplete As OpenApiProgress.StatusCompleteCallback)
                        Dim consIds As New List(Of Integer)
                        Dim dirtyInREIds As New List(Of Integer)
                        Dim dirtyInLOIds As New List(Of Integer)
                        For n As Integer = 0 To ds.Tables(0).Rows.Count - 1
                            Application.DoEvents()
                            Dim recordId As Object = ds.Tables(0).Rows(n)(0)
                            ' One LO lookup per record, passing the record ID as the member ID.
                            Dim consId As Integer = GetConstituentId(CInt(recordId))
                            ' On the pass with processed 400 and a total of 25000, the first row
                            ' shows "Processing 401 records out of 20000".
                            onStatusChange("Processing " & CStr(Processed_count + n + 1) & " records out of " & CStr(If(total_count > MaxRecordsDirtyCount, MaxRecordsDirtyCount, total_count)))
                            ' A zero ID, meaning not found or a failed lookup, sends the record to
                            ' RE dirtying.
                            If consId > 0 Then
                                consIds.Add(consId)
                                dirtyInLOIds.Add(CInt(recordId))
                            Else
                                dirtyInREIds.Add(CInt(recordId))
                            End If
                        Next
                        Try
                            If dirtyInREIds.Count > 0 Then
                                UpdateRecordsInRE(String.Join(",", dirtyInREIds.ToArray()), True)
                                InsertMergeRecordLog("Dirtied in RE: " & String.Join(",", dirtyInREIds.ToArray()), 6)
                            End If
                            If consIds.Count > 0 Then
                                ' One call covers every constituent found in this batch.
                                Dim result As dirtyConsByIdResult = DirtyConsById.GetResponse(Options.ConvioAPIURL, Options.ConvioAPIKey, Options.ConvioAPIUsername, Options.ConvioAPIPassword, True, consIds)
                                If result IsNot Nothing AndAlso result.success Then
                                    ' Rows are stamped only after the site reports success. After a
                                    ' failure they are left out of the later passes of this run.
                                    UpdateRecordsInRE(String.Join(",", dirtyInLOIds.ToArray()), False)
                                    InsertMergeRecordLog("Dirtied in LO: " & String.Join(",", consIds.ToArray()), 6)
                                Else
                                    failedRecordIds.AddRange(dirtyInLOIds)
                                    InsertMergeRecordLog("Dirtied in LO Failed.", 6)
                                End If
                            End If
                        Catch ex As Exception
                            ' Any exception excludes both lists from the later passes of this run,
                            ' including RE rows already updated.
                            failedRecordIds.AddRange(dirtyInREIds)
                            failedRecordIds.AddRange(dirtyInLOIds)
                            onStatusComplete(ex.Message, False)
                            Return
                        End Try
                        onStatusComplete("", True)
                    End Sub)
                Using progressForm As New ProgressForm2(progress)
                    progressForm.Title = Me.ParentForm.Text
                    progressForm.StartPosition = FormStartPosition.CenterParent
                    ' cancelled is set only by Cancel; any other dialog result lets the run
                    ' continue.
                    cancelled = progressForm.ShowDialog(Me.ParentForm) = DialogResult.Cancel
                End Using
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.ParentForm.Text)
            End Try
        End If
        Return cancelled
    End Function

    ''' <summary>
    ''' Uses the same filter as the batch query, without TOP or the failed-ID exclusion. Returns 0
    ''' without supervisor rights or after an error, which makes LinkDirtyRecords report that no
    ''' partial-linked records were found.
    ''' </summary>
    Private Function CountPartialLinkedConstituent() As Integer
        Dim recordCount As Integer = 0
        If SessionContext.Security.HasSuperVisorRights(Me.Plugin.SessionContext.CurrentUserID) Then
            Try
                Dim sql As New StringBuilder()
                sql.Append(" Declare @MESSAGETIMEOUT int; ")
                sql.Append(" Set @MESSAGETIMEOUT = 24; ")
                sql.Append(" Select Count(RecordID) From LuminateRecord ")
                sql.Append(" Where EXISTS( Select id From dbo.records (nolock) ")
                sql.Append(" Where id = RecordID And KEY_INDICATOR = 'I' And IS_CONSTITUENT = -1 ) ")
                sql.Append(" And LuminateID Is null And DateSent Is Not null And dirty = 0 ")
                sql.Append(" And datediff( hour, LuminateRecord.DateSent, getdate() ) > @MESSAGETIMEOUT ")
                Dim db As New REDataBaseAccess(Me.Plugin.SessionContext)
                recordCount = CInt(db.ExecuteScalar(sql.ToString()))
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.ParentForm.Text)
            End Try
        End If
        Return recordCount
    End Function

    ''' <summary>
    ''' Returns the LO constituent ID for the member ID, or 0 when cons_id is not positive or when
    ''' the call or the conversion throws, for example on a null record or a non-numeric cons_id.
    ''' </summary>
    Private Function GetConstituentId(member_id As Integer) As Integer
        Dim consId As Integer = 0
        Try
            Dim record As constituentRecord = GetUser.GetResponse(Options.ConvioAPIURL, Options.ConvioAPIKey, Options.ConvioAPIUsername, Options.ConvioAPIPassword, CStr(member_id))
            If CDbl(record.cons_id) > 0 Then
                consId = CInt(record.cons_id)
            End If
        Catch ex As Exception
        End Try
        Return consId
    End Function

    ''' <summary>
    ''' Probes LO with one email-validation call inside a progress dialog; a result with valid set
    ''' completes with success, anything else completes with the error text. Returns True only if
    ''' the dialog closes with OK.
    ''' </summary>
    Private Function TestConnection() As Boolean
        Dim connected As Boolean = True
        Dim progress As New OpenApiProgress(
            Sub(onStatusChange As OpenApiProgress.StatusChangeCallback, onStatusComplete As OpenApiProgress.StatusCompleteCallback)
                onStatusChange("Connecting")
                Dim result As isEmailValidResult = IsEmailValid.GetResponse(Options.ConvioAPIURL, Options.ConvioAPIKey, Options.ConvioAPIUsername, Options.ConvioAPIPassword, "test@vendor.example")
                If result IsNot Nothing AndAlso result.valid Then
                    onStatusComplete("", True)
                    Return
                End If
                onStatusComplete("A connection with Luminate Online cannot be reached. Verify that your site is up and running as expected.", False)
            End Sub)
        Using progressForm As New ProgressForm2(progress)
            progressForm.Title = Me.ParentForm.Text
            progressForm.StartPosition = FormStartPosition.CenterParent
            connected = progressForm.ShowDialog(Me.ParentForm) = DialogResult.OK
        End Using
        Return connected
    End Function
End Class
