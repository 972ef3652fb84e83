Imports LuminateOnlineREPluginUI
Imports Xunit

''' <summary>
''' frm_Transaction_Main as the dashboard opens it (the transaction type's ProcessTransactions), on a
''' host database seeded with transactions, driven through its menus, tool strip, check box and
''' grids as a user would. The dialogs it opens are answered as a user would answer them.
''' </summary>
Public Class MainFormTests
    Inherits PluginUi

    <Fact>
    Public Sub ListsTheTransactionsOnTheirTabsAndSelectsAllAndRefreshes()
        ' The seeded database gives the constituent grid three unmatched rows, and bulk processing
        ' starts disabled.
        OpenDatabase(3, 0)
        Run(CONSTITUENTS,
            Sub()
                Assert.Equal(3, Grid("GridTransactions").RowCount)
                Assert.Equal("Unmatched (3) ", Find(Of TabPage)("TabPage_Unmatched").Text)
                Assert.False(Find(Of ToolStripButton)("ToolStripButton_BulkProcess").Enabled)
                ' Select-all checks column 1 of every row, which enables bulk processing.
                Click(Find(Of CheckBox)("CheckBoxSelectAll"))
                Assert.True(Enumerable.Range(1, 3).All(Function(r) CBool(Grid("GridTransactions").getText(r, 1))))
                Assert.True(Find(Of ToolStripButton)("ToolStripButton_BulkProcess").Enabled)
                ' A transaction added after the grid loaded appears only after Refresh, raising
                ' the count to four.
                AddTransaction(CONSTITUENTS, Constituent("Dan", "New"), "1009")
                Find(Of ToolStripButton)("ToolStripButton_Refresh").PerformClick()
                Assert.Equal(4, Grid("GridTransactions").RowCount)
                ' The empty Linked tab offers its refresh link instead of a grid.
                Find(Of TabControl)("TabControl1").SelectedTab = Find(Of TabPage)("TabPage_Linked")
                Assert.True(Find(Of Panel)("PanelRefreshLinkedTab").Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub RejectSelectedDeletesTheCheckedTransactions()
        Dim db = OpenDatabase(3, 0)
        Run(CONSTITUENTS,
            Sub()
                ' Row 2 is transaction 1002, as the query after the run shows. The Yes answer is
                ' queued before the click so it is waiting when the confirmation appears.
                CheckRow(Grid("GridTransactions"), 2)
                _answers.Enqueue(Sub(d) ClickButton(d, "Yes"))
                Find(Of ToolStripButton)("ToolStripButton_RejectSelected").PerformClick()
                Assert.Equal(2, Grid("GridTransactions").RowCount)
            End Sub)
        ' Rejecting keeps the row in the table and marks it deleted.
        Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE IsDeleted = 1 AND LuminateID = '1002'")))
    End Sub

    <Fact>
    Public Sub ProcessSelectedHandsTheCheckedOutTransactionsToBulkProcessingAndChecksThemIn()
        Dim db = OpenDatabase(3, 0)
        ' Stays -1 if the bulk dialog never opens, which makes the assertion fail.
        Dim handedOver As Integer = -1
        Run(CONSTITUENTS,
            Sub()
                CheckRow(Grid("GridTransactions"), 1)
                CheckRow(Grid("GridTransactions"), 3)
                _answers.Enqueue(Sub(d)
                                     ' Transactions_CheckedOut is read by reflection from the bulk
                                     ' processing dialog before Cancel closes it.
                                     handedOver = CType(d.GetType().GetProperty("Transactions_CheckedOut").GetValue(d), IList).Count
                                     ClickButton(d, "ButtonCancel")
                                 End Sub)
                Find(Of ToolStripButton)("ToolStripButton_BulkProcess").PerformClick()
            End Sub)
        Assert.Equal(2, handedOver)
        ' After Cancel, none of the handed-over transactions remains checked out.
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE CheckedOutUserID > 0")))
    End Sub

    <Fact>
    Public Sub OptionsAndTransactionOptionsOpenTheirDialogs()
        ' Batch B-7 is the batch the transaction options pick through the search, and the status
        ' strip shows it afterwards.
        OpenDatabase(0, 2).Execute("INSERT INTO BATCHHEADER (BATCHID, BATCH_NUMBER, BATCH_TYPE) VALUES (1, 'B-7', 'Gifts')")
        Dim optionsShown As Boolean
        Run(GIFTS,
            Sub()
                _answers.Enqueue(Sub(d)
                                     optionsShown = TypeOf d Is frm_Options
                                     ClickButton(d, "btn_Cancel")
                                 End Sub)
                Find(Of ToolStripMenuItem)("OptionsToolStripMenuItem").PerformClick()
                _answers.Enqueue(Sub(d)
                                     ' Answers are taken in the order dialogs appear, so the
                                     ' search's answer is queued inside this answer, before the
                                     ' button that opens the search.
                                     Click(CType(d.Controls.Find("RadioButtonSpecifyBatch", True)(0), RadioButton))
                                     ' The batch number box's button opens the host's batch search; its batch is picked.
                                     _answers.Enqueue(Sub(search)
                                                          ClickButton(search, "Find")
                                                          ClickButton(search, "OK")
                                                      End Sub)
                                     Dim edit = CType(d.Controls.Find("TextBatchNumber", True)(0), AxEltelix.PIA.RE7.LO_SCWrap.AxSEditWrapper)
                                     ' The edit's button is the first visible Button among the
                                     ' controls inside its hosted control.
                                     GetAll(CType(edit.GetOcx(), Control)).OfType(Of Button)().First(Function(b) b.Visible).PerformClick()
                                     ClickButton(d, "ButtonOk")
                                 End Sub)
                Find(Of ToolStripMenuItem)("TransactionOptionsToolStripMenuItem").PerformClick()
                Assert.Equal("Current Batch Number: B-7", CType(_form.Controls.Find("StatusStrip1", True)(0), StatusStrip).Items(0).Text)
            End Sub)
        Assert.True(optionsShown)
    End Sub

    <Fact>
    Public Sub DoubleClickAndLoadOpenTheEditorAndExitChecksTheTransactionIn()
        Dim db = OpenDatabase(2, 0)
        Run(CONSTITUENTS,
            Sub()
                ' Double-clicking row 2 puts a constituent editor in the split container's second
                ' panel and checks out transaction 1002.
                DoubleClickRow(Grid("GridTransactions"), 2)
                Assert.IsType(Of ctrl_TransactionProcessor_Constituent)(Find(Of SplitContainer)("SplitContainer1").Panel2.Controls(0))
                Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE CheckedOutUserID > 0 AND LuminateID = '1002'")))
                ' Load opens the selected row again, in a new editor.
                Dim editor = Find(Of SplitContainer)("SplitContainer1").Panel2.Controls(0)
                ' Load replaces that editor with a new instance.
                Find(Of ToolStripMenuItem)("LoadTransactionToolStripMenuItem").PerformClick()
                Assert.NotSame(editor, Find(Of SplitContainer)("SplitContainer1").Panel2.Controls(0))
                ' Exit closes the form itself, hence closeAtEnd:=False, and leaves no transaction
                ' checked out.
                Find(Of ToolStripMenuItem)("ExitToolStripMenuItem").PerformClick()
            End Sub, closeAtEnd:=False)
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE CheckedOutUserID > 0")))
    End Sub

    <Fact>
    Public Sub PendingGiftPanelRemovesTheGiftOrOpensTheConstituentThatBringsItsDonor()
        Dim db = OpenDatabase(0, 2)
        ' Besides the two gifts, one constituent transaction is added for a donor named Bo2 Kim.
        AddTransaction(CONSTITUENTS, Constituent("Bo2", "Kim"), "2002")
        Run(GIFTS,
            Sub()
                Dim panel = Find(Of SplitContainer)("SplitContainer1").Panel2
                ClickCell(Grid("GridTransactions"), 2, 1, 1)
                _answers.Enqueue(Sub(d) ClickButton(d, "Yes"))
                ' The removal, confirmed with Yes, leaves one row. The final query shows gift 2001
                ' marked deleted with a type starting REJ+.
                GetAll(panel).OfType(Of Button)().Single(Function(b) b.Text = "Remove pending gift").PerformClick()
                Assert.Equal(1, Grid("GridTransactions").RowCount)
                DoubleClickRow(Grid("GridTransactions"), 1)
                ' The remaining gift has no remove button. Its other button switches the form to
                ' the constituent type and checks out one constituent transaction.
                Assert.DoesNotContain(GetAll(panel).OfType(Of Button)(), Function(b) b.Text = "Remove pending gift")
                GetAll(panel).OfType(Of Button)().Single(Function(b) b.Text = "View the unprocessed constituent").PerformClick()
                Assert.IsType(Of ConstituentTransactionType)(Find(Of Object)("TransactionType"))
                Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE CheckedOutUserID > 0 AND TransactionType = @p0", CONSTITUENTS)))
            End Sub)
        Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE IsDeleted = 1 AND LuminateID = '2001' AND TransactionType LIKE 'REJ+%'")))
    End Sub

    <Fact>
    Public Sub GiftFiltersKeepTheGiftsThatPass()
        Dim db = OpenDatabase(0, 3)
        ' Every gift except 2002 is marked online.
        db.Execute("UPDATE LuminateTransaction SET Online = 1 WHERE LuminateID <> '2002'")
        Run(GIFTS,
            Sub()
                Find(Of ToolStripButton)("ToolStripButton_Filter").PerformClick()
                Dim filters = Find(Of Control)("MainFilterControl")
                Dim onlineOffline = CType(filters.Controls.Find("OnlineOfflineTreeView", True)(0), TreeView)
                ' Unchecking online transactions and applying the filter leaves only the offline
                ' gift, whose second column holds Bo2.
                onlineOffline.Nodes("Online transactions").Checked = False
                Click(filters.Controls.Find("ButtonApply", True)(0))
                ' Gift 2 was given offline.
                Assert.Equal(1, Grid("GridTransactions").RowCount)
                Assert.Contains("Bo2", Grid("GridTransactions").getText(1, 2))
            End Sub)
    End Sub

End Class
