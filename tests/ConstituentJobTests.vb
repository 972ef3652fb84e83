Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports HostStart
Imports LuminateOnlineREPluginUI
Imports Newtonsoft.Json.Linq
Imports Xunit
Imports Options = Eltelix.WebServices.Adapter.RE.LO.Options

''' <summary>
''' Constituent updates and merges on the start's seeded host database (stubs/HostStart/Seed.sql: records 1-3 linked
''' to the online constituents 1001-1003) with the online service's stand-in running in-process:
''' one constituent update processed in its editor from the list, and the host's merge events.
''' </summary>
Public Class ConstituentJobTests
    Inherits PluginUi
    Implements IDisposable

    ''' <summary>
    ''' Path of this test's copy of the online service's seed data; the service works on it, and
    ''' Online() reads it back so the tests can check what the service calls changed.
    ''' </summary>
    Private _dataFile As String
    ''' <summary>
    ''' Started by StartHost and stopped in Dispose; xUnit disposes the test class after each test,
    ''' so each test's server is stopped when that test ends.
    ''' </summary>
    Private _server As OnlineService.Server

    ''' <summary>The start's seeded host database without its transactions, the online service on a
    ''' copy of its data and the plug-in's options pointing at it.</summary>
    Private Function StartHost() As HostDatabase.Database
        ' A new GUID in the file name gives every test its own host database file, so no test sees
        ' another's rows.
        Program.OpenHostDatabase(IO.Path.Combine(IO.Path.GetTempPath(), "constituentjob-" & Guid.NewGuid().ToString("N") & ".db"))
        ' Emptying the transactions leaves only what the test itself adds, which is why the tests
        ' can open row 1 and count processed rows without filtering.
        HostDatabase.Database.Current.Execute("DELETE FROM LuminateTransaction")
        _dataFile = IO.Path.GetTempFileName()
        ' The overwrite flag is needed because GetTempFileName has already created the file empty,
        ' and Copy without it would throw.
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OnlineService.json"), _dataFile, True)
        ' Binding to port 0 makes the system pick a free loopback port; the port is read and the
        ' listener stopped so that the service can bind it next.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        _server = New OnlineService.Server()
        _server.Start(port, _dataFile)
        ' The options are saved before the plug-in is created and initialised below, and Save
        ' replaces the single stored options row, so the service's URL and these credentials are
        ' the only stored options.
        Call New Options(Nothing) With {.ConvioAPIURL = _server.BaseUrl, .ConvioAPIKey = "test-api-key", .ConvioAPIUsername = "apiuser", .ConvioAPIPassword = "apipass"}.Save()
        ' One session context, from a shell host signed in as "Supervisor", is given both to the
        ' plug-in's constructor and to Init.
        Dim sc = New HostStandIn.ShellHost("Supervisor").SessionContext
        _plugin = New Plugin(sc)
        _plugin.Init(sc)
        Return HostDatabase.Database.Current
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The null-conditional call covers a test that fails before StartHost has created the
        ' server.
        _server?.Stop()
    End Sub

    Private Function Online() As JObject
        ' The whole file is parsed again on each call, so each read shows the data as the service
        ' last left it; the tests look up its "constituents" and "links" arrays.
        Return JObject.Parse(IO.File.ReadAllText(_dataFile))
    End Function

    ''' <summary>A constituent update the online service left for a host record (0: none); with
    ''' details an address, an e-mail, a spouse, a business and an attribute (type 1) with a comment.</summary>
    Private Sub AddUpdate(recordId As Integer, luminateId As String, first As String, last As String, Optional details As Boolean = True, Optional deleteSpouse As Boolean = False)
        ' System_ID carries the host record's ID as text, so an update for no host record carries
        ' "0".
        Dim t = Constituent(first, last)
        t.DeleteSpouse = deleteSpouse
        t.Data.Biographical.System_ID = CStr(recordId)
        t.Data.Biographical.Last_Name.Selected = True
        ' With details False the update carries only the names, so only name changes and the
        ' spouse flag reach the editor.
        If details Then
            t.Data.Address.Preferred_Address = New AddressData With {.Addrline1 = "5 Oak Rd", .City = "Springfield", .ZIP = "12345",
                .Phones = {New PhoneData With {.Phone_type = "Email", .Phone_number = first.ToLower() & "@example.com"}}}
            ' The spouse takes the constituent's last name, which is why the first test expects
            ' "Tom Smith-Jones".
            t.Data.Spouse.Biographical = New BioData With {.First_Name = "Tom", .Last_Name = last}
            t.Data.Primary_Business_information = New PrimaryBusinessData With {.Org_Name = "Acme Ltd", .Position = "Clerk"}
            ' Data type "1" is text, matching the TYPEOFDATA 1 attribute type that the first test
            ' inserts before adding the update.
            t.Data.Attributes = {New AttributeData With {.AttributeTypeID = 1, .AttributeDataType = "1", .Value = "Gardening", .Comments = "Roses"}}
        End If
        ' The UPDATE that follows finds the row by its online ID, so each luminateId must differ
        ' from the test's other updates.
        AddTransaction(CONSTITUENTS, t, luminateId)
        ' As the download leaves it: linked updates one version ahead of the host's record.
        HostDatabase.Database.Current.Execute("UPDATE LuminateTransaction SET RecordID = @p0, OriginalRecordID = @p0, OriginalLuminateID = LuminateID, UniversalVersion = 1, LocalVersion = 2 WHERE LuminateID = @p1", recordId, luminateId)
    End Sub

    Private ReadOnly Property Editor As Control
        Get
            ' Single throws unless exactly one constituent editor is in the right panel, so a row
            ' must have been opened first.
            Return Find(Of SplitContainer)("SplitContainer1").Panel2.Controls.OfType(Of ctrl_TransactionProcessor_Constituent)().Single()
        End Get
    End Property

    ''' <summary>A tool strip button or menu item of the control, by name.</summary>
    Private Shared Function Item(control As Control, name As String) As ToolStripItem
        ' The drop-down children of each item are appended to the same list while it is walked by
        ' index, so nested menus at any depth are searched; a For Each over a growing list would
        ' throw.
        Dim items = GetAll(control).OfType(Of ToolStrip)().SelectMany(Function(ts) ts.Items.Cast(Of ToolStripItem)()).ToList()
        Dim i = 0
        While i < items.Count
            If TypeOf items(i) Is ToolStripDropDownItem Then items.AddRange(CType(items(i), ToolStripDropDownItem).DropDownItems.Cast(Of ToolStripItem)())
            i += 1
        End While
        ' First throws when no item has the name; with duplicate names the item found first wins,
        ' top-level items before those in their menus.
        Return items.First(Function(it) it.Name = name)
    End Function

    Private Sub Process()
        ' PerformButtonClick fires the split button's main action, not its drop-down.
        CType(Item(Editor, "ToolStripButton_Profile_Complete"), ToolStripSplitButton).PerformButtonClick()
    End Sub

    ''' <summary>The text of a message box (Mono's message box form keeps it in a field).</summary>
    Private Shared Function MessageText(box As Form) As String
        ' GetField gives Nothing where the form type has no such field, and GetValue then throws,
        ' so this only works on a runtime whose message box keeps its text there.
        Return CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(box))
    End Function

    <Fact>
    Public Sub Complete_ShowsTheOnlineChangesBesideTheRecordAndWritesThemToIt()
        Dim db = StartHost()
        ' Attribute type 1 is made a constituent (RECORDTYPE 1) text (TYPEOFDATA 1) type, matching
        ' the attribute AddUpdate attaches.
        db.Execute("INSERT INTO ATTRIBUTETYPES (ATTRIBUTETYPESID, DESCRIPTION, RECORDTYPE, TYPEOFDATA) VALUES (1, 'Interest', 1, 1)")
        ' Record 3 is seeded linked to 1003, so this update belongs to an existing linked record.
        AddUpdate(3, "1003", "Ann", "Smith-Jones")
        Run(CONSTITUENTS,
            Sub()
                DoubleClickRow(Grid("GridTransactions"), 1)
                Dim grids = GetAll(Editor).OfType(Of AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper)().ToDictionary(Function(g) g.Name)
                ' Only what differs from the record: the first name is the same.
                Dim bio = grids("grd_BioBefore")
                ' Each row is joined as field|online value|host value from columns 2 to 4; the
                ' seeded last name is Smith, and the empty host value of the e-mail row means the
                ' record has none.
                Assert.Equal({"Last name|Smith-Jones|Smith", "Phone type: Email|ann@example.com|"}, Enumerable.Range(1, bio.RowCount).Select(Function(r) bio.getText(r, 2) & "|" & bio.getText(r, 3) & "|" & bio.getText(r, 4)))
                ' One tab for each part the update carries; with details, AddUpdate sets all four
                ' beyond the biographical one.
                Assert.Equal({"Biographical", "Preferred Address", "Spouse", "Primary Business", "Constituent Attributes"}, GetAll(Editor).OfType(Of TabControl)().Single(Function(t) t.Name = "TabControl1").TabPages.Cast(Of TabPage)().Select(Function(t) t.Text))
                Assert.Equal("Springfield", grids("grd_Address").getText(2, 3))
                Assert.Equal("Gardening", grids("grd_Attributes").getText(1, 3))
                ' The update is processed while the window is up; the database checks follow once
                ' Run returns.
                Process()
            End Sub)
        Assert.Equal("Smith-Jones", db.Scalar("SELECT LAST_NAME FROM RECORDS WHERE ID = 3"))
        ' The new spouse is joined to the record: its relationship is the record's spouse.
        Assert.Equal("Tom Smith-Jones", db.Scalar("SELECT S.FULL_NAME FROM RECORDS R JOIN CONSTIT_RELATIONSHIPS C ON C.ID = R.SPOUSE_ID AND C.CONSTIT_ID = R.ID AND C.IS_SPOUSE <> 0 JOIN RECORDS S ON S.ID = C.RELATION_ID WHERE R.ID = 3"))
        Assert.Equal({"Gardening", "Roses"}, db.Query("SELECT TEXT, COMMENTS FROM CONSTITUENTATTRIBUTES WHERE PARENTID = 3 AND ATTRIBUTETYPESID = 1").Rows(0).ItemArray)
        ' Exactly one processed transaction for record 3 shows that the update was marked
        ' processed and not processed twice.
        Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE ProcessedDate IS NOT NULL AND RecordID = 3")))
    End Sub

    <Fact>
    Public Sub DeleteSpouse_EndsTheSpouseRelationshipAndUnsharesBothAddresses()
        Dim db = StartHost()
        ' Jon Doe (record 2) and his spouse Jane as adding one leaves them: the spouse relationship
        ' named by SPOUSE_ID, both preferred addresses shared, her phone shared with him.
        db.Execute("INSERT INTO RECORDS (ID, KEY_INDICATOR, IS_CONSTITUENT, FIRST_NAME, LAST_NAME, FULL_NAME) VALUES (10, 'I', 0, 'Jane', 'Doe', 'Jane Doe')")
        ' IS_SPOUSE -1 stores true as the host's boolean columns do; the checks test such columns
        ' with <> 0.
        db.Execute("INSERT INTO CONSTIT_RELATIONSHIPS (ID, CONSTIT_ID, RELATION_ID, RELATION_TYPE, IS_SPOUSE) VALUES (20, 2, 10, 'I', -1)")
        db.Execute("INSERT INTO CONSTIT_ADDRESS (ID, CONSTIT_ID, ADDRESS_BLOCK, PREFERRED, SHARED, SEND_MAIL) VALUES (30, 2, '5 Oak Rd', -1, -1, 0), (31, 10, '5 Oak Rd', -1, -1, 0)")
        db.Execute("INSERT INTO CONSTIT_ADDRESS_PHONES (CONSTITADDRESSPHONESID, CONSTIT_ADDRESS_ID, PHONE_TYPE, NUMBER1, SHARE_STATUS) VALUES (40, 31, 'Home', '555-0100', 'Shared with spouse')")
        ' SPOUSE_ID is set only after relationship 20 exists, pointing the record at it.
        db.Execute("UPDATE RECORDS SET SPOUSE_ID = 20 WHERE ID = 2")
        ' Only the names and the spouse removal travel, so the spouse grid is the one to check.
        AddUpdate(2, "1002", "Jon", "Doe", False, deleteSpouse:=True)
        Run(CONSTITUENTS,
            Sub()
                DoubleClickRow(Grid("GridTransactions"), 1)
                Dim spouse = GetAll(Editor).OfType(Of AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper)().Single(Function(g) g.Name = "grd_Spouse")
                Assert.Equal("(Remove Spouse Relationship)", spouse.getText(1, 2))
                Process()
            End Sub)
        ' The query joins one row of each table, so Rows(0) exists only while relationship 20
        ' does: the relationship stays, no longer a spouse, and SPOUSE_ID is cleared.
        Assert.Equal({DBNull.Value, 0}, db.Query("SELECT R.SPOUSE_ID, C.IS_SPOUSE FROM RECORDS R, CONSTIT_RELATIONSHIPS C WHERE R.ID = 2 AND C.ID = 20").Rows(0).ItemArray)
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM QSPOUSE WHERE CONSTIT_ID = 2")))
        ' No address of any record stays shared, both 30 and 31 included.
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM CONSTIT_ADDRESS WHERE SHARED <> 0")))
        Assert.Equal("Not shared", db.Scalar("SELECT SHARE_STATUS FROM CONSTIT_ADDRESS_PHONES WHERE CONSTITADDRESSPHONESID = 40"))
        Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE ProcessedDate IS NOT NULL AND RecordID = 2")))
    End Sub

    <Fact>
    Public Sub RejectDeletesTheUpdate_CreateNewMakesARecordLinkedToTheOnlineConstituent()
        Dim db = StartHost()
        AddUpdate(3, "1003", "Ann", "Smith-Jones")
        ' Record ID 0 makes this an update for the new online constituent 1004, with no host
        ' record.
        AddUpdate(0, "1004", "Mary", "Major")
        Run(CONSTITUENTS,
            Sub()
                DoubleClickRow(Grid("GridTransactions"), 1)
                ' The answer is queued before the click because the confirmation box blocks until
                ' it is answered.
                _answers.Enqueue(Sub(d) ClickButton(d, "Yes"))
                Item(Editor, "ToolStripButton_Profile_DeleteTran").PerformClick()
                ' Only Mary Major's update is left, so row 1 now opens it.
                Assert.Equal(1, Grid("GridTransactions").RowCount)
                DoubleClickRow(Grid("GridTransactions"), 1)
                Item(Editor, "ToolStripMenuItem_Profile_CreateNewAndProcess").PerformClick()
            End Sub)
        ' Rejecting flags the row as deleted rather than removing it.
        Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE IsDeleted = 1 AND LuminateID = '1003'")))
        ' CInt throws if no such record was made, so this also checks that one was created.
        Dim newId = CInt(db.Scalar("SELECT ID FROM RECORDS WHERE FIRST_NAME = 'Mary' AND LAST_NAME = 'Major'"))
        Assert.Equal("1004", db.Scalar("SELECT LuminateID FROM LuminateRecord WHERE RecordID = @p0", newId))
        Assert.Equal(newId, CInt(db.Scalar("SELECT RecordID FROM LuminateTransaction WHERE ProcessedDate IS NOT NULL AND LuminateID = '1004'")))
    End Sub

    <Fact>
    Public Sub Unlink_UnlinksOnlineAndProcessesTheUpdateIntoANewRecord()
        Dim db = StartHost()
        AddUpdate(3, "1003", "Ann", "Smith-Jones")
        Run(CONSTITUENTS,
            Sub()
                DoubleClickRow(Grid("GridTransactions"), 1)
                _answers.Enqueue(Sub(d) ClickButton(d, "Yes"))
                Item(Editor, "ToolStripMenuItem_Profile_Unlink").PerformClick()
                ' After the unlink, processing has no linked record to write to, so it makes a new
                ' one, as the checks below find.
                Process()
            End Sub)
        Assert.DoesNotContain(Online()("links"), Function(l) CInt(l("consId")) = 1003)
        ' If the row were gone, Scalar would give Nothing and IsDBNull would be False, so record 3
        ' keeps its row with the ID cleared.
        Assert.True(IsDBNull(db.Scalar("SELECT LuminateID FROM LuminateRecord WHERE RecordID = 3")))
        ' 1003 now names a different record, the one processing created.
        Dim newId = CInt(db.Scalar("SELECT RecordID FROM LuminateRecord WHERE LuminateID = '1003'"))
        Assert.Equal("Smith-Jones", db.Scalar("SELECT LAST_NAME FROM RECORDS WHERE ID = @p0", newId))
        Assert.Equal(newId, CInt(db.Scalar("SELECT RecordID FROM LuminateTransaction WHERE ProcessedDate IS NOT NULL")))
    End Sub

    <Fact>
    Public Sub Find_LinksTheRecordChosenOnTheSearchScreen_LinkingNoChoiceIsRefused()
        Dim db = StartHost()
        ' Two constituents whose last name matches the update's, for the search to list.
        db.Execute("INSERT INTO RECORDS (ID, CONSTITUENT_ID, FIRST_NAME, LAST_NAME, FULL_NAME, SORT_NAME) VALUES (4, '4', 'Marie', 'Major', 'Marie Major', 'Major, Marie'), (5, '5', 'Mary', 'Major', 'Mary Major', 'Major, Mary')")
        ' A relationship's record (a spouse, say) is no constituent: the search does not offer it.
        db.Execute("INSERT INTO RECORDS (ID, IS_CONSTITUENT, FIRST_NAME, LAST_NAME, FULL_NAME, SORT_NAME) VALUES (6, 0, 'Mark', 'Major', 'Mark Major', 'Major, Mark')")
        ' Without details only the name differs from Mary Major's record, and the check below
        ' finds her first name replaced by it.
        AddUpdate(0, "1004", "Maryann", "Major", details:=False)
        ' Set inside the dialog's callbacks on the UI thread and checked once Run returns.
        Dim refusal As String = Nothing, found As String() = Nothing
        Run(CONSTITUENTS,
            Sub()
                DoubleClickRow(Grid("GridTransactions"), 1)
                ' The search screen is worked after the answer returns, so that its message boxes get answered.
                _answers.Enqueue(Sub(d) d.BeginInvoke(New Action(
                    Sub()
                        ' The search screen hosts its own constituent control inside the dialog,
                        ' so it is found there and not through Editor.
                        Dim search = GetAll(d).OfType(Of ctrl_TransactionProcessor_Constituent)().Single()
                        Dim matches = GetAll(search).OfType(Of AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper)().Single(Function(g) g.Name = "Grid_Matching")
                        GetAll(search).OfType(Of Button)().Single(Function(b) b.Name = "ButtonSearch").PerformClick()
                        ' Column 1 of each match; the check below expects Marie and Mary but not
                        ' Mark, whose record is no constituent.
                        found = Enumerable.Range(1, matches.RowCount).Select(Function(r) matches.getText(r, 1)).ToArray()
                        ' This answer is queued ahead of the first LinkSelected click, which is
                        ' made with no row chosen and gets the refusal.
                        _answers.Enqueue(Sub(m)
                                             refusal = MessageText(m)
                                             ClickButton(m, "OK")
                                         End Sub)
                        Item(search, "ToolStripButton_LinkSelected").PerformClick()
                        ' This chooses Mary Major; the checks below find record 5 linked to 1004.
                        ClickCell(matches, 1, 2, 1)
                        Item(search, "ToolStripButton_LinkSelected").PerformClick()
                    End Sub)))
                ' Find opens the search dialog, which the queued answer works.
                Item(Editor, "ToolStripMenuItem_Profile_Find").PerformClick()
                ' The editor shows the chosen record linked: it offers Unlink.
                Assert.True(Item(Editor, "ToolStripMenuItem_Profile_Unlink").Enabled)
                Process()
            End Sub)
        Assert.Equal({"Major, Marie", "Major, Mary"}, found)
        Assert.Equal("Please select a constituent from the list and try again.", refusal)
        Assert.Equal("1004", db.Scalar("SELECT LuminateID FROM LuminateRecord WHERE RecordID = 5"))
        Assert.Equal("Maryann", db.Scalar("SELECT FIRST_NAME FROM RECORDS WHERE ID = 5"))
        Assert.Equal(5, CInt(db.Scalar("SELECT RecordID FROM LuminateTransaction WHERE ProcessedDate IS NOT NULL")))
    End Sub

    ''' <summary>Raises the host's merge events for the two records through the plug-in the host
    ''' loaded, answering the message boxes it shows; gives whether the merge went ahead.</summary>
    Private Function Merge(fromId As Integer, toId As Integer, Optional messages As List(Of String) = Nothing) As Boolean
        ' The plug-in is loaded for "Supervisor" as the host loads it, apart from the one
        ' StartHost built.
        Dim plugin = Program.LoadPlugin("Supervisor")
        Dim merged As Boolean
        ' A forms timer ticks on the UI thread's message loop, which a modal message box keeps
        ' running, so it can answer boxes while RaiseMerge waits on them.
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       ' The last visible box of that type is the one most
                                       ' recently opened.
                                       Dim box = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = "MessageBoxForm")
                                       If box Is Nothing Then Return
                                       messages?.Add(MessageText(box))
                                       ClickButton(box, "OK")
                                   End Sub
            timer.Start()
            merged = Program.RaiseMerge(plugin, fromId, toId)
        End Using
        ' The Using block has disposed the timer by now, so no more boxes get answered.
        Return merged
    End Function

    <Fact>
    Public Sub Merge_WithOnlyOneRecordLinked_IsRefusedAndTheOtherIsMarkedDirtyOnline()
        Dim db = StartHost()
        ' Record 2 loses its link only on the host; online, 1002 stays linked.
        db.Execute("UPDATE LuminateRecord SET LuminateID = NULL WHERE RecordID = 2")
        Dim messages As New List(Of String)
        ' Record 2 is merged into record 1.
        Assert.False(Merge(2, 1, messages))
        Assert.Equal({"The merge cannot be completed, due to one of the constituent not linked with Luminate Online."}, messages)
        ' Record 2 is still linked online (to 1002), so that constituent is marked for a new download.
        Assert.True(CBool(Online()("constituents").Single(Function(c) CInt(c("consId")) = 1002)("dirty")))
    End Sub

    <Fact>
    Public Sub Merge_OfTwoLinkedRecords_MergesOnlineUpdatesTheHostAndMovesPendingGiftsToTheKeptID()
        Dim db = StartHost()
        ' A pending gift of 1002, the record that is merged away, to see where the merge moves it.
        AddTransaction(GIFTS, New GiftTransaction With {.LuminateID = "1002", .Origin = New OriginInformation With {.TransactionDate = Now}, .Gift = New GiftInformation With {.Amount = 25}}, "1002")
        Assert.True(Merge(2, 1))
        Dim data = Online()
        ' 1002 is gone online, and record 1's constituent 1001 is still linked with member ID "1".
        Assert.DoesNotContain(data("constituents"), Function(c) CInt(c("consId")) = 1002)
        Assert.Contains(data("links"), Function(l) CInt(l("consId")) = 1001 AndAlso CStr(l("memberId")) = "1")
        Assert.Equal(2, CInt(db.Scalar("SELECT REVersion FROM LuminateRecord WHERE RecordID = 1")))
        ' Contains matches a substring, so the log message may carry more text around the merge
        ' line.
        Assert.Contains("FromLumID:1002, ToLumID:1001, RecId:1[Success]", CStr(db.Scalar("SELECT Message FROM LuminateLog")))
        ' Rows(0) is the gift, the only transaction since StartHost emptied the table.
        Dim gift = db.Query("SELECT RecordID, LuminateID, Data FROM LuminateTransaction").Rows(0)
        ' Both the record ID and the online ID of the gift moved to the kept record, 1 and 1001.
        Assert.Equal({"1", "1001"}, {CStr(gift(0)), CStr(gift(1))})
        ' The gift's payload is stored encrypted; it is decrypted with the key from the session
        ' context and read back from XML to show that the ID inside it moved too, not only the
        ' columns.
        Dim xml = Eltelix.WebServices.Adapter.RE.LO.Common.DecryptString(CStr(gift(2)), New CyneVik.RELOEncryption().GetEncryptionKey(_plugin.SessionContext))
        Assert.Equal("1001", CType(XData.ObjectFromXML(GetType(GiftTransaction), xml), GiftTransaction).LuminateID)
    End Sub
End Class
