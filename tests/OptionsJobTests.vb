Imports System.Reflection
Imports LuminateOnlineREPluginUI
Imports Xunit

''' <summary>
''' The options dialog as the dashboard opens it (Plugin.EditOptions), its pages, the supervisor
''' tools and the hidden commands of the transaction list, on a fresh host database and the online
''' service's stand-in; the dialogs they open are answered as a user would answer them.
''' </summary>
Public Class OptionsJobTests
    Inherits PluginUi

    ''' <summary>
    ''' Holds the online service's base URL, shared by every test in the class. It is Nothing until
    ''' ServiceUrl first starts the service.
    ''' </summary>
    Private Shared _serviceUrl As String

    ''' <summary>The online service's stand-in, started once, over a copy of its data file.</summary>
    Private Shared Function ServiceUrl() As String
        If _serviceUrl Is Nothing Then
            ' The service is given a temp copy of OnlineService.json rather than the file in the
            ' output folder.
            Dim dataFile = IO.Path.GetTempFileName()
            IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OnlineService.json"), dataFile, True)
            ' Port 0 lets the system pick a free loopback port. The listener is stopped at once
            ' and the server started on that port.
            Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            listener.Start()
            Dim port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
            listener.Stop()
            Dim server As New OnlineService.Server()
            server.Start(port, dataFile)
            _serviceUrl = server.BaseUrl
        End If
        Return _serviceUrl
    End Function

    ''' <summary>Opens the options as the dashboard's options panel does and runs the steps on them.</summary>
    Private Sub EditOptions(steps As Action, Optional plugin As Plugin = Nothing, Optional closeAtEnd As Boolean = True)
        ' Another plug-in can be passed so the options open for a different session.
        Dim p = If(plugin, _plugin)
        ' EditOptions is not public, so it is invoked by reflection inside RunOn, with frm_Options
        ' as the form type.
        RunOn(Of frm_Options)(Sub() GetType(Plugin).GetMethod("EditOptions", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(p, Nothing), steps, closeAtEnd:=closeAtEnd)
    End Sub

    ''' <summary>Selects the page of that caption in the options tree and returns it.</summary>
    Private Function Page(caption As String) As ctlPluginOptionBase
        Dim tree = Find(Of Eltelix.CoreUI.Controls.BBTreeView)("mNavTree")
        ' The caption must match exactly, or First throws.
        tree.SelectedNode = tree.Nodes.Cast(Of Eltelix.CoreUI.Controls.BBTreeView.BBTreeNode)().First(Function(n) n.Text = caption)
        ' Exactly one option page must be visible after the selection, or Single throws.
        Return GetAll(_form).OfType(Of ctlPluginOptionBase)().Single(Function(c) c.Visible)
    End Function

    Private Shared Function Field(Of T As Control)(parent As Control, name As String) As T
        ' Searches all nested controls and takes the first match. An unknown name throws because
        ' the result is empty.
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function MessageText(dialog As Form) As String
        ' msgbox_text is a private field. For a form type without it, the null-conditional gives
        ' Nothing, which AnswerMessage uses to tell message boxes apart from other windows.
        Return CStr(dialog.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)?.GetValue(dialog))
    End Function

    ''' <summary>Answers the next message box with the button and keeps its text (a progress
    ''' window showing meanwhile is left to finish).</summary>
    Private Sub AnswerMessage(messages As List(Of String), Optional button As String = "OK")
        ' The lambda puts itself back on the queue, so it is declared before it is assigned.
        Dim answer As Action(Of Form) = Nothing
        answer = Sub(d)
                     ' A form that is not a message box is passed over, and this answer is
                     ' re-queued for the next dialog.
                     If MessageText(d) Is Nothing Then
                         _answers.Enqueue(answer)
                         Return
                     End If
                     ' Texts are kept in the order the boxes appear, which is how the tests index
                     ' messages.
                     messages.Add(MessageText(d))
                     ClickButton(d, button)
                 End Sub
        _answers.Enqueue(answer)
    End Sub

    ''' <summary>Answers the next file dialog with the path.</summary>
    Private Sub AnswerFileDialog(path As String, button As String)
        ' Mono's file dialog opens in the desktop folder when the folder it remembers (~/.mono/mwf_config)
        ' is gone, and then refuses every name while that folder does not exist either.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", IO.Path.GetTempPath())
        _answers.Enqueue(Sub(d)
                             ' The file name box is the first combo box whose style allows typed
                             ' text.
                             GetAll(d).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                             ClickButton(d, button)
                         End Sub)
    End Sub

    Private Shared Sub SetConnection(page As Control, url As String, key As String)
        ' The fixed user name and password are the values the save test looks for in the stored
        ' options.
        Field(Of TextBox)(page, "txtUrl").Text = url
        Field(Of TextBox)(page, "txtApiKey").Text = key
        Field(Of TextBox)(page, "txtUsername").Text = "apiuser"
        Field(Of TextBox)(page, "txtPassword").Text = "apipass"
    End Sub

    <Fact>
    Public Sub OkSavesTheConnectionWithKeyAndPasswordEncryptedAndReopeningShowsThem()
        Dim db = OpenDatabase(0, 0)
        EditOptions(Sub()
                        SetConnection(Page("Constituent Merge Connection"), "http://127.0.0.1:8471/", "test-api-key")
                        ' OK closes the dialog, hence closeAtEnd:=False.
                        ClickButton(_form, "btn_OK")
                    End Sub, closeAtEnd:=False)
        Dim stored = CStr(db.Scalar("SELECT Data FROM LuminateOptions WHERE ID = 1"))
        ' The stored options XML flags encryption and keeps the user name readable, while neither
        ' the key nor the password appears in plain text.
        Assert.Contains("<IsEncrypted>true</IsEncrypted>", stored)
        Assert.Contains("<ConvioAPIUsername>apiuser</ConvioAPIUsername>", stored)
        Assert.DoesNotContain("test-api-key", stored)
        Assert.DoesNotContain("apipass", stored)

        ' A new session reads them back from the database.
        Dim sc = _plugin.SessionContext
        _plugin = New Plugin(sc)
        _plugin.Init(sc)
        EditOptions(Sub()
                        Dim url = Page("Constituent Merge Connection")
                        Assert.Equal("test-api-key", Field(Of TextBox)(url, "txtApiKey").Text)
                        Assert.Equal("apipass", Field(Of TextBox)(url, "txtPassword").Text)
                    End Sub)
    End Sub

    <Fact>
    Public Sub TestConnectionAsksTheOnlineServiceAndAWrongSettingIsRefused()
        OpenDatabase(0, 0)
        Dim messages As New List(Of String)
        EditOptions(Sub()
                        Dim url = Page("Constituent Merge Connection")
                        Dim test = Field(Of LinkLabel)(url, "lnkTestConnection")
                        ' OnLinkClicked is protected, so the click is raised by reflection with
                        ' the label's first link.
                        Dim clickTest = Sub() GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(test, {New LinkLabelLinkClickedEventArgs(test.Links(0))})
                        ' Four settings are tried in turn, each with its message answer queued
                        ' before the click: the right key, a wrong key, port 1 on loopback, and an
                        ' ftp URL.
                        SetConnection(url, ServiceUrl(), "test-api-key")
                        AnswerMessage(messages)
                        clickTest()
                        SetConnection(url, ServiceUrl(), "wrong-key")
                        AnswerMessage(messages)
                        clickTest()
                        SetConnection(url, "http://127.0.0.1:1/", "test-api-key")
                        AnswerMessage(messages)
                        clickTest()
                        SetConnection(url, "ftp://127.0.0.1/", "test-api-key")
                        AnswerMessage(messages)
                        clickTest()
                    End Sub)
        ' messages(0) to messages(3) follow that order. The last one is the scheme check's
        ' refusal.
        Assert.Equal("Luminate Online responded successfully.", messages(0))
        Assert.Equal("Luminate Online responded with the following error:" & vbCrLf & "Invalid API key, user name or password.", messages(1))
        Assert.StartsWith("Connection to Luminate Online could not be established.", messages(2))
        Assert.Equal("URL must start with http:// or https://", messages(3))
    End Sub

    <Fact>
    Public Sub AboutShowsThePluginVersionAndTheWebServiceVersionOfTheSavedURLEachTimeItOpens()
        OpenDatabase(0, 0)
        Dim abouts As New List(Of String)
        EditOptions(Sub()
                        ' The URL is saved first because the About box reports the version of the
                        ' saved URL's web service.
                        SetConnection(Page("Constituent Merge Connection"), ServiceUrl(), "test-api-key")
                        ClickButton(_form, "btn_OK")
                    End Sub, closeAtEnd:=False)
        Dim answer As Action(Of Form) = Nothing
        ' If the info text does not yet hold both version lines, the answer re-queues itself
        ' instead of recording the text.
        answer = Sub(d)
                     Dim about = Field(Of TextBox)(d, "txtInfo").Text
                     If Not (about.Contains("Plug-in version") AndAlso about.Contains("Web service version")) Then
                         _answers.Enqueue(answer)
                         Return
                     End If
                     abouts.Add(about)
                     ClickButton(d, "OK")
                 End Sub
        EditOptions(Sub()
                        ' Each of the five clicks gets its own queued answer, so five texts are
                        ' expected.
                        For i = 1 To 5
                            _answers.Enqueue(answer)
                            Click(Find(Of LinkLabel)("lnk_About"))
                        Next
                    End Sub)
        Assert.Equal(5, abouts.Count)
        For Each about In abouts
            ' Each text must show the plug-in assembly's own version and web service version
            ' 2.1.0, with no error.
            Assert.Contains("Plug-in version: " & GetType(Plugin).Assembly.GetName().Version.ToString(), about)
            Assert.Contains("Web service version: 2.1.0", about)
            Assert.DoesNotContain("Error", about)
        Next
    End Sub

    <Fact>
    Public Sub WithAnotherUserSignedInThePagesAreReadOnlyAndANonSupervisorGetsNoTools()
        Dim db = OpenDatabase(0, 0)
        ' User 3, named Editor, is not a supervisor.
        db.Execute("INSERT INTO USERS (ID, NAME, SUPERVISOR) VALUES (3, 'Editor', 0)")
        ' The first plug-in takes the master lock. A second plug-in, signed in as Editor, takes it
        ' too and opens the options.
        _plugin.IncrementMasterLock()
        Dim sc = New HostStandIn.ShellHost("Editor").SessionContext
        Dim editor As New Plugin(sc)
        editor.Init(sc)
        editor.IncrementMasterLock()
        Dim users As String() = Nothing
        ' Queued before the options open, this answer takes the first dialog: the list of
        ' signed-in users, both on this machine.
        _answers.Enqueue(Sub(d)
                             users = Field(Of ListBox)(d, "ListBoxUsers").Items.Cast(Of String)().ToArray()
                             ClickButton(d, "OK")
                         End Sub)
        EditOptions(Sub()
                        ' OK is hidden and both pages are disabled, and this non-supervisor gets
                        ' no Tools node.
                        Assert.False(Find(Of Button)("btn_OK").Visible)
                        Assert.False(Page("Constituent Merge Connection").Enabled)
                        Assert.False(Page("Transaction logging").Enabled)
                        Dim tree = Find(Of Eltelix.CoreUI.Controls.BBTreeView)("mNavTree")
                        Assert.DoesNotContain(tree.Nodes.Cast(Of Eltelix.CoreUI.Controls.BBTreeView.BBTreeNode)(), Function(n) n.Text = "Tools")
                    End Sub, editor)
        Assert.Equal({"Supervisor on " & Environment.MachineName, "Editor on " & Environment.MachineName}, users)
    End Sub

    <Fact>
    Public Sub ToolsMarkRecordsDirtyBySqlAndFromAFileOfRecordIDs()
        Dim db = OpenDatabase(0, 0)
        ' Of three records, only record 3 is linked, with REVersion 1, so the Tools page counts
        ' two unlinked records.
        db.Execute("INSERT INTO RECORDS (ID, CONSTITUENT_ID, KEY_INDICATOR, LAST_NAME, DATE_LAST_CHANGED) VALUES (1, '1', 'I', 'Lee', GETDATE()), (2, '2', 'I', 'Kim', GETDATE()), (3, '3', 'I', 'Doe', GETDATE())")
        db.Execute("INSERT INTO LuminateRecord (RecordID, LuminateID, Dirty, Action, REVersion, DateModified) VALUES (3, '1003', 0, 0, 1, GETDATE())")
        ' GetTempFileName creates a file without the .txt ending, so this .txt path is a new file.
        ' It holds one record ID and one line that is not an ID.
        Dim ids = IO.Path.GetTempFileName() & ".txt"
        IO.File.WriteAllLines(ids, {"3", "not an id"})
        Dim messages As New List(Of String)
        EditOptions(Sub()
                        Dim tools = Page("Tools")
                        Assert.Equal("Total constituent records not linked to LO: 2", Field(Of Label)(tools, "lblUnlinkRecords").Text)
                        ' Dirtying asks for confirmation and then reports a count; their texts
                        ' become messages(0) and messages(1).
                        AnswerMessage(messages, "Yes")
                        AnswerMessage(messages)
                        Field(Of Button)(tools, "btnDirtyRecords").PerformClick()
                        Assert.Equal("Total constituent records not linked to LO: 0", Field(Of Label)(tools, "lblUnlinkRecords").Text)
                        ' The file dialog is answered first, then the confirmation, whose text
                        ' becomes messages(2).
                        AnswerFileDialog(ids, "Open")
                        AnswerMessage(messages, "Yes")
                        Field(Of Button)(tools, "Button1").PerformClick()
                        ' Only record 3, from the valid line, is counted.
                        Assert.Equal("1 record id's were updated.", Field(Of Label)(tools, "lblOutput").Text)
                    End Sub)
        Assert.Equal("2 records were dirtied.", messages(1))
        Assert.Contains(" 1 records will be processed", messages(2))
        ' Records 1 and 2 now have dirty rows with action 2 and REVersion 1. Record 3, already
        ' linked, is dirtied and its REVersion goes from 1 to 2.
        Assert.Equal({"1:True:2:1", "2:True:2:1", "3:True:2:2"}, db.Query("SELECT RecordID, Dirty, Action, REVersion FROM LuminateRecord ORDER BY RecordID").Rows.Cast(Of DataRow)().Select(Function(r) String.Join(":", r.ItemArray)))
    End Sub

    <Fact>
    Public Sub ToolsBuildTheExportTemplateOnceEveryPhoneTypeIsChosen()
        Dim db = OpenDatabase(0, 0)
        ' Two phone-type entries in code table 5014, Business and Email, for the wizard's grid.
        db.Execute("INSERT INTO TABLEENTRIES (TABLEENTRIESID, CODETABLESID, LONGDESCRIPTION, SHORTDESCRIPTION, PHONETYPE) VALUES (501402, 5014, 'Business', 'Business', 1), (501403, 5014, 'Email', 'Email', 3)")
        Dim messages As New List(Of String)
        Dim result As String = Nothing
        _answers.Enqueue(Sub(d)
                             ' The second Next is refused while a phone type is unchosen, so its
                             ' message answer is queued just before that click.
                             ClickButton(d, "btnNext")
                             AnswerMessage(messages)
                             ClickButton(d, "btnNext")
                             ' The refused Next leaves the focus in the grid, on the page that the next Next removes.
                             Dim grid = CType(CType(Field(Of AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper)(d, "AxSuperGrid70Ex1").GetOcx(), Control).Controls(0), DataGridView)
                             For Each row As DataGridViewRow In grid.Rows
                                 ' Column 1 of the first two rows is set to Email, and of the
                                 ' remaining rows to Business.
                                 row.Cells(1).Value = If(row.Index < 2, "Email", "Business")
                             Next
                             ClickButton(d, "btnNext")
                             ' The selected tab's only label holds the result. The final Next
                             ' closes the wizard.
                             result = Field(Of TabControl)(d, "TabControl2").SelectedTab.Controls.OfType(Of Label)().Single().Text
                             ClickButton(d, "btnNext")
                         End Sub)
        EditOptions(Sub() Field(Of Button)(Page("Tools"), "Button2").PerformClick())
        Assert.Equal("Required Field Missing: Primary Email", messages(0))
        Assert.Equal("RELO export template created successfully.", result)
        Assert.Equal("Luminate Online - RELO Export", db.Scalar("SELECT EXP_NAME FROM EXPORT"))
        ' One filter value per row, in group order: Email's 501403 twice, then Business's 501402
        ' four times.
        Assert.Equal({"501403", "501403", "501402", "501402", "501402", "501402"}, db.Query("SELECT VALUE FROM EXPORT_FILTERS ORDER BY GROUP_ID").Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))))
    End Sub

    <Fact>
    Public Sub HiddenCommandsRefreshCheckInAllShowTheRawDataAndTheTransactionGrids()
        Dim db = OpenDatabase(2, 0)
        ' Transaction 1001 is checked out by user 3, and a deleted transaction 1009 is added.
        db.Execute("UPDATE LuminateTransaction SET CheckedOutUserID = 3, CheckedOutDate = GETDATE() WHERE LuminateID = '1001'")
        db.Execute("INSERT INTO LuminateTransaction (TransactionType, Data, DownloadDate, LuminateID, IsDeleted) VALUES (@p0, '', GETDATE(), '1009', 1)", CONSTITUENTS)
        Dim messages As New List(Of String)
        Dim rawData As String = Nothing, deletedRows = -1
        Run(CONSTITUENTS,
            Sub()
                ' Keys reach the form through its protected OnKeyUp, called by reflection.
                Dim press = Sub(keys As Keys) GetType(Control).GetMethod("OnKeyUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(_form, {New KeyEventArgs(keys)})
                ' Ctrl+Alt+F6 confirms and then reports, so two answers are queued. Afterwards row
                ' 1 shows Not Checked Out.
                AnswerMessage(messages)
                AnswerMessage(messages)
                press(Keys.Control Or Keys.Alt Or Keys.F6)
                Assert.Contains("Not Checked Out", Grid("GridTransactions").getText(1, 3))
                AddTransaction(CONSTITUENTS, Constituent("Dan", "New"), "1010")
                ' F5 reloads three rows: the two seeded rows plus 1010. The deleted 1009 stays
                ' out.
                press(Keys.F5)
                Assert.Equal(3, Grid("GridTransactions").RowCount)
                ' Ctrl+Alt+F8 shows the message kept as messages(2) and makes the transaction data
                ' item available.
                AnswerMessage(messages)
                press(Keys.Control Or Keys.Alt Or Keys.F8)
                Assert.True(Find(Of ToolStripMenuItem)("TransactionDataToolStripMenuItem").Available)
                DoubleClickRow(Grid("GridTransactions"), 1)
                ' The raw data window for row 1 is read, then dismissed by setting DialogResult.
                _answers.Enqueue(Sub(d)
                                     rawData = Field(Of RichTextBox)(d, "RichTextBoxNotes").Text
                                     d.DialogResult = DialogResult.Cancel
                                 End Sub)
                Find(Of ToolStripMenuItem)("TransactionDataToolStripMenuItem").PerformClick()
                ' Counts the window's rows without the empty new row, or gives 0 when the grid is
                ' hidden. The expected 1 is transaction 1009.
                _answers.Enqueue(Sub(d)
                                     Dim rows = Field(Of DataGridView)(d, "DataGridView1")
                                     deletedRows = If(rows.Visible, rows.Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow), 0)
                                     d.Close()
                                 End Sub)
                Find(Of ToolStripMenuItem)("DeletedToolStripMenuItem").PerformClick()
                ' deletedRows stays -1 until the answer runs, so events are pumped for up to five
                ' seconds.
                Dim until = Now.AddSeconds(5)
                Do While deletedRows < 0 AndAlso Now < until
                    Application.DoEvents()
                Loop
                AnswerMessage(messages)
                ' Ctrl+Alt+F12 shows the message kept as messages(3).
                press(Keys.Control Or Keys.Alt Or Keys.F12)
            End Sub)
        Assert.Equal("Are you sure you want to check in all unprocessed transactions?", messages(0))
        Assert.Equal("2 unprocessed transactions have been checked in.", messages(1))
        Assert.Contains("<First_Name", rawData)
        Assert.Equal(1, deletedRows)
        Assert.Equal("Initialize Console", messages(3))
    End Sub

    <Fact>
    Public Sub TransactionLogListsTheNewestMessagesFirstAndExportsThem()
        Dim db = OpenDatabase(0, 0)
        ' Both entries are inserted in one statement, and the list shows the second one first.
        db.Execute("INSERT INTO LuminateLog (DateModified, Message, Type) VALUES (GETDATE(), 'Dirtied in LO: 1001', 6), (GETDATE(), 'Merged 1002 into 1001', 6)")
        Dim export = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        EditOptions(Sub()
                        Dim log = Page("Transaction logging")
                        Assert.Equal({"Merged 1002 into 1001", "Dirtied in LO: 1001"}, Field(Of ListBox)(log, "ListBox1").Items.Cast(Of String)())
                        ' The Save dialog is answered with a unique temp path, and the export
                        ' writes the list's lines in the same order.
                        AnswerFileDialog(export, "Save")
                        Field(Of Button)(log, "ButtonExport").PerformClick()
                    End Sub)
        Assert.Equal({"Merged 1002 into 1001", "Dirtied in LO: 1001"}, IO.File.ReadAllLines(export))
    End Sub

End Class
