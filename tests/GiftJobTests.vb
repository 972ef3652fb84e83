Imports Eltelix.Web.Content.Common.Encryption
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports LuminateOnlineREPluginUI
Imports Xunit

''' <summary>
''' Gifts and registrations as the user processes them: the gift editor's Complete and bulk
''' processing from the list, read back from the host's batch, tribute, bank and event tables.
''' </summary>
Public Class GiftJobTests
    Inherits PluginUi

    Private Const REGISTRATIONS As String = "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1"

    ''' <summary>A host with the Events and Tribute modules, donor John Doe (record 1), a fund, an
    ''' appeal and an event.</summary>
    Private Function Seed() As HostDatabase.Database
        Dim db = OpenDatabase(0, 0)
        db.Execute("INSERT INTO PRODUCTS (ID, NAME, INSTALLED) VALUES (2, 'Events', 1), (3, 'Tribute', 1)")
        db.Execute("INSERT INTO RECORDS (ID, CONSTITUENT_ID, KEY_INDICATOR, FIRST_NAME, LAST_NAME, FULL_NAME) VALUES (1, '1', 'I', 'John', 'Doe', 'John Doe')")
        db.Execute("INSERT INTO FUND (ID, LOOKUP_ID, DESCRIPTION, DEFAULT_APPEAL, DEFAULT_CAMPAIGN) VALUES (5, 'F5', 'General Fund', 'Spring Appeal', 'Annual')")
        db.Execute("INSERT INTO APPEAL (ID, LOOKUP_ID, DESCRIPTION) VALUES (7, 'A7', 'Spring Appeal')")
        db.Execute("INSERT INTO SPECIAL_EVENT (ID, NAME) VALUES (9, 'Fun Run')")
        Return db
    End Function

    ''' <summary>A cash gift of John Doe (online ID 1001) to fund 5 and appeal 7, online gift ID G-amount;
    ''' like the start's seeded gifts, its donor comes with no address.</summary>
    Private Shared Function Gift(amount As Decimal, Optional tribute As GiftInformation.TributeInformation = Nothing) As GiftTransaction
        Return New GiftTransaction With {.Origin = New OriginInformation With {.TransactionDate = Now}, .RERecordID = 1, .LuminateID = "1001",
            .Gift = New GiftInformation With {.Amount = amount, .GiftDate = New Date(2025, 3, 2), .FundID = 5, .AppealID = 7, .LuminateGiftID = "G-" & amount, .PaymentMethod = GiftInformation.EPaymentMethod.Cash, .Tribute = tribute},
            .Donor = New DonorInformation With {.BackOfficeID = 1, .FirstName = "John", .LastName = "Doe"}}
    End Function

    Private Shared Function Registration(fee As Decimal) As TeamRaiserRegistrationTransaction
        Return New TeamRaiserRegistrationTransaction With {.Origin = New OriginInformation With {.TransactionDate = Now}, .LuminateID = "1001", .REEventID = 9, .LOEventName = "Fun Run 5K",
            .RegistrationID = "R-77", .TeamName = "Doe Team", .RegistrationFee = Gift(fee)}
    End Function

    ''' <summary>Adds the transaction as the online service leaves it: linked to record 1, or from a
    ''' donor with no record and no online account yet.</summary>
    Private Sub Add(type As String, data As Object, Optional linked As Boolean = True)
        AddTransaction(type, data, If(linked, "1001", Nothing))
        If linked Then HostDatabase.Database.Current.Execute("UPDATE LuminateTransaction SET RecordID = 1 WHERE ID = (SELECT MAX(ID) FROM LuminateTransaction)")
    End Sub

    ''' <summary>Answers the message boxes and prompts that open: No where offered, else OK.</summary>
    Private Sub AnswerNo(count As Integer)
        For i = 1 To count
            _answers.Enqueue(AddressOf AnswerNoOrOk)
        Next
    End Sub

    Private Sub AnswerNoOrOk(d As Form)
        ' The bulk dialog stays open while it processes; its own answer is already running.
        If d.Name = "frm_Bulk_Processing" Then
            _answers.Enqueue(AddressOf AnswerNoOrOk)
        Else
            ClickButton(d, If(GetAll(d).OfType(Of Button)().Any(Function(b) b.Text.Replace("&", "") = "No"), "No", "OK"))
        End If
    End Sub

    ''' <summary>Opens the first listed transaction in the gift editor, marks the tribute for
    ''' creation when asked, and clicks Complete.</summary>
    Private Function OpenAndComplete(Optional createTribute As Boolean = False) As Control
        DoubleClickRow(Grid("GridTransactions"), 1)
        Dim editor = Find(Of SplitContainer)("SplitContainer1").Panel2.Controls(0)
        If createTribute Then Member(Of ToolStripButton)(editor, "ToolStripButton_CreateNewTribute").PerformClick()
        AnswerNo(3)
        Member(Of ToolStripSplitButton)(editor, "ToolStripButton_Complete").PerformButtonClick()
        Return editor
    End Function

    Private Shared Function Member(Of T)(o As Object, name As String) As T
        Return CType(o.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(o), T)
    End Function

    ''' <summary>The batch's cells of row 1 (or the given one) by gift field number (attributes by their type's name).</summary>
    Private Shared Function BatchRow(db As HostDatabase.Database, Optional row As Integer = 1) As Dictionary(Of String, String)
        Return db.Query("SELECT f.METAOBJECTID, f.FIELDNUMBER, t.DESCRIPTION, d.DATA FROM BATCHDATA d JOIN BATCHFIELD f ON f.BATCHHEADERID = d.BATCHHEADERID AND f.SEQUENCE = d.COL " &
                        "LEFT JOIN ATTRIBUTETYPES t ON t.ATTRIBUTETYPESID = d.OBJECTID AND f.METAOBJECTID = 723 WHERE d.ROWNUM = @p0", row).Rows.Cast(Of DataRow)().
            ToDictionary(Function(r) If(IsDBNull(r(2)), r(0) & "." & r(1), CStr(r(2))).ToString(), Function(r) CStr(r(3)))
    End Function

    <Fact>
    Public Sub CompletedGiftLandsInAHostBatchWithItsDecryptedBankPaymentAndAPendingCopyIsCleanedUp()
        Dim db = Seed()
        db.Execute("INSERT INTO BANK (ID, NAME, SORT_CODE, SORT_CODE_RAW) VALUES (3, 'First Bank', '02100002', '021000021')")
        Dim g = Gift(60)
        g.Gift.PaymentMethod = GiftInformation.EPaymentMethod.DirectDebit
        g.Gift.DirectDebit = New GiftInformation.DirectDebitInformation With {.AccountType = GiftInformation.DirectDebitInformation.EAccountType.Checking,
            .RoutingNumber = Encryptor.Encrypt192("021000021"), .AccountNumber = Encryptor.Encrypt192("123456789")}
        Add(GIFTS, g)
        Run(GIFTS,
            Sub()
                Dim giftBlock = Grid("GridTransactions").getText(1, 3)
                Assert.Contains("Routing# 021000021", giftBlock)
                Assert.Contains("Account ending in 6789", giftBlock)
                OpenAndComplete()
                ' The online service sends the same gift again: the list drops it.
                Add(GIFTS, Gift(60))
                db.Execute("UPDATE LuminateTransaction SET LuminateGiftID = 'G-60'")
                Find(Of ToolStripButton)("ToolStripButton_Refresh").PerformClick()
            End Sub)
        Dim row = BatchRow(db)
        Assert.Equal({"1", "60.00", "General Fund", "Spring Appeal", New Date(2025, 3, 2).ToShortDateString(), "Direct debit", "G-60"},
                     {row("722.22"), row("722.4"), row("722.14"), row("722.15"), row("722.34"), row("722.49"), row("Luminate Online Gift ID")})
        ' The donor's account with the bank the routing number names is added and paid from.
        Assert.Equal(CStr(db.Scalar("SELECT ID FROM CONSTITUENT_BANK WHERE CONSTIT_ID = 1 AND BRANCH_ID = 3")), row("722.10"))
        Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE ID = 1 AND ProcessedDate IS NOT NULL AND BatchHeaderID = 1")))
        Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE ID = 2 AND IsDeleted <> 0")))
        ' The processed gift, loaded and saved again, keeps its batch.
        Call New LuminateOnlineREPluginUI.Transaction(_plugin, New GiftsAndRegistrationsTransactionType(_plugin), 1).Save()
        Assert.Equal(1L, CLng(db.Scalar("SELECT BatchHeaderID FROM LuminateTransaction WHERE ID = 1")))
    End Sub

    <Fact>
    Public Sub TributeMarkedForCreationBecomesAHostTributeWithItsAcknowledgeeLinkedToTheGift()
        Dim db = Seed()
        Add(GIFTS, Gift(40, New GiftInformation.TributeInformation With {.Name = "Grace Lee", .TributeType = "In Memory of", .Description = "For Grace",
            .Acknowledgee = New GiftInformation.TributeInformation.AcknowledgeeInformation With {.FullName = "Tom Lee", .Address = New AddressInformation With {.StreetAddress = "2 Oak Ave", .City = "Town", .State = "NY"}}}))
        Run(GIFTS, Sub() OpenAndComplete(createTribute:=True))
        Dim honoree = CInt(db.Scalar("SELECT ID FROM RECORDS WHERE FULL_NAME = 'Grace Lee'"))
        Dim tribute = CInt(db.Scalar("SELECT ID FROM TRIBUTE WHERE CONSTIT_ID = @p0 AND TRIBUTE_TYPE = 'In Memory of'", honoree))
        Assert.Equal("Tom Lee", CStr(db.Scalar("SELECT R.FULL_NAME FROM TRIBUTE_ACKNOWLEDGEE A JOIN CONSTIT_RELATIONSHIPS C ON C.ID = A.RELATIONSHIP_ID JOIN RECORDS R ON R.ID = C.RELATION_ID WHERE A.TRIBUTE_ID = @p0", tribute)))
        Assert.Equal(tribute, CInt(db.Scalar("SELECT TRIBUTE_ID FROM GIFTTRIBUTE WHERE BATCHHEADERID = 1 AND ROWNUM = 1")))
        Assert.Equal("For Grace", BatchRow(db)("724.15"))
    End Sub

    <Fact>
    Public Sub RegistrationFeeGoesIntoTheBatchAndRegistersTheDonorForTheEvent()
        Dim db = Seed()
        Add(REGISTRATIONS, Registration(25))
        Run(GIFTS,
            Sub()
                Dim editor = OpenAndComplete()
                Assert.Equal("Fun Run (9): Registration fee (25.00)", Member(Of TextBox)(editor, "TextBoxMatch_Event").Text.Trim())
            End Sub)
        Dim row = BatchRow(db)
        Assert.Equal({"25.00", "Registration Fee", "Fun Run 5K", "Doe Team"}, {row("722.4"), row("Luminate Online Donation Type"), row("Luminate Online Event Name"), row("Luminate Online Team Name")})
        Dim participant = CInt(db.Scalar("SELECT ID FROM PARTICIPANTS WHERE EVENTID = 9 AND RECORDSID = 1"))
        Assert.Equal("R-77", CStr(db.Scalar("SELECT A.TEXT FROM PARTICIPANTATTRIBUTES A JOIN ATTRIBUTETYPES T ON T.ATTRIBUTETYPESID = A.ATTRIBUTETYPESID WHERE A.PARENTID = @p0 AND T.DESCRIPTION = 'Luminate Online Registration ID'", participant)))
        ' The fee is the batch's gift: the participant makes no registration gift of its own.
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM GIFT")))
    End Sub

    ''' <summary>Selects all listed transactions, processes them in the bulk dialog (after the
    ''' option steps) and returns its counts (selected, successful, unsuccessful), log and whether the
    ''' run left it open.</summary>
    Private Function BulkProcess(type As String, Optional options As Action(Of Form) = Nothing) As String()
        Dim result As String() = Nothing
        Run(type,
            Sub()
                Click(Find(Of CheckBox)("CheckBoxSelectAll"))
                _answers.Enqueue(Sub(d) d.BeginInvoke(New Action(
                    Sub()
                        If options IsNot Nothing Then options(d)
                        Dim closed As Boolean
                        AddHandler d.FormClosed, Sub() closed = True
                        ClickButton(d, "ButtonProcess")
                        result = {"LabelTranSelected", "LabelSuccessfulCount", "LabelIgnoredCount", "TextBoxSummary"}.Select(Function(n) d.Controls.Find(n, True)(0).Text).Concat({If(closed, "closed", "open")}).ToArray()
                        ClickButton(d, "ButtonCancel")
                    End Sub)))
                AnswerNo(3)
                Find(Of ToolStripButton)("ToolStripButton_BulkProcess").PerformClick()
            End Sub)
        Return result
    End Function

    ''' <summary>The bulk dialog's option to add the records to the batch of that number.</summary>
    Private Shared Sub SpecifyBatch(d As Form, number As String)
        Click(d.Controls.Find("RadioButtonSpecifyBatch", True)(0))
        CType(d.Controls.Find("TextBatchNumber", True)(0), AxEltelix.PIA.RE7.LO_SCWrap.AxSEditWrapper).TextBoxObject.text = number
    End Sub

    <Fact>
    Public Sub BulkProcessingBatchesTheSelectedGiftsAndRegistrationCreatingTheUnlinkedDonorAndLeavesTheUnmappedGift()
        Dim db = Seed()
        Add(GIFTS, Gift(40))
        Add(REGISTRATIONS, Registration(25))
        Dim unlinked = Gift(30)
        unlinked.RERecordID = 0 : unlinked.Donor.BackOfficeID = 0 : unlinked.Donor.FirstName = "Amy" : unlinked.Donor.LastName = "New"
        Add(GIFTS, unlinked, linked:=False)
        Dim split = Gift(50)
        split.Gift.Designations = {New GiftInformation.DesignationInformation With {.BackOfficeID = 5, .Amount = 30}, New GiftInformation.DesignationInformation With {.WriteInName = "Library", .Amount = 20}}
        Add(GIFTS, split)
        Dim result = BulkProcess(GIFTS, Sub(d) SpecifyBatch(d, "B-7"))
        Assert.Equal({"4", "3", "1"}, result.Take(3))
        ' A split gift waits until its write-in is linked to a fund.
        Dim summary = result(3).Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal("Processing Bulk Transactions. Please Wait...", summary(0))
        Assert.Contains("Transaction 4: not processed. Its write-in fund donations need to be linked to the appropriate fund.", summary)
        Dim amy = CStr(db.Scalar("SELECT ID FROM RECORDS WHERE FIRST_NAME = 'Amy' AND LAST_NAME = 'New'"))
        Assert.Equal({"1 40.00", "1 25.00", amy & " 30.00"}, {1, 2, 3}.Select(Function(r) BatchRow(db, r)("722.22") & " " & BatchRow(db, r)("722.4")))
        Assert.Equal("B-7", CStr(db.Scalar("SELECT BATCH_NUMBER FROM BATCHHEADER WHERE BATCHID = 1")))
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE CheckedOutUserID > 0")))
    End Sub

    <Fact>
    Public Sub BulkProcessingIntoACommittedBatchIsRefusedAndTheDialogStaysOpenWithItsSummary()
        Dim db = Seed()
        db.Execute("INSERT INTO BATCHHEADER (BATCHID, BATCH_NUMBER, STATUS) VALUES (1, 'B-1', 1)")
        Add(GIFTS, Gift(40))
        Dim fits As Boolean
        Dim result = BulkProcess(GIFTS, Sub(d)
                                            ' Process Now and the summary lie inside the dialog's page.
                                            Dim group = d.Controls.Find("GroupBox2", True)(0)
                                            fits = group.Right <= group.Parent.ClientSize.Width
                                            SpecifyBatch(d, "B-1")
                                        End Sub)
        Assert.True(fits)
        ' Its prompt to use the next batch number instead is answered No.
        Assert.Equal({"1", "0", "1", "open"}, {result(0), result(1), result(2), result(4)})
        Assert.Contains("Transaction 1: not processed. Batch number specified is invalid.", result(3))
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE ProcessedDate IS NOT NULL")))
    End Sub

    <Fact>
    Public Sub BulkProcessingOfConstituentUpdatesCreatesTheirRecords()
        Dim db = Seed()
        AddTransaction(CONSTITUENTS, Constituent("Ann", "Lee"), "1007")
        AddTransaction(CONSTITUENTS, Constituent("Ben", "Lee"), "1008")
        Assert.Equal({"2", "2", "0"}, BulkProcess(CONSTITUENTS).Take(3))
        Assert.Equal(2L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction T JOIN RECORDS R ON R.ID = T.RecordID AND R.LAST_NAME = 'Lee' WHERE T.ProcessedDate IS NOT NULL")))
    End Sub

    <Fact>
    Public Sub CompletingAGiftWhoseDonorIsNotLinkedIsRefused()
        Dim db = Seed()
        Add(GIFTS, Gift(15), linked:=False)
        Dim message As String = Nothing
        Run(GIFTS,
            Sub()
                _answers.Enqueue(Sub(d)
                                     message = CStr(d.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(d))
                                     ClickButton(d, "OK")
                                 End Sub)
                DoubleClickRow(Grid("GridTransactions"), 1)
                Member(Of ToolStripSplitButton)(Find(Of SplitContainer)("SplitContainer1").Panel2.Controls(0), "ToolStripButton_Complete").PerformButtonClick()
            End Sub)
        Assert.Equal("Luminate Online user must be matched to a Raiser's Edge constituent.", message)
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM BATCHHEADER WHERE DELETED = 0")))
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE ProcessedDate IS NOT NULL")))
    End Sub

End Class
