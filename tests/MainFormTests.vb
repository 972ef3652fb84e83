Imports System.Reflection
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports LuminateOnlineREPluginUI
Imports Xunit

''' <summary>
''' frm_Transaction_Main as the dashboard opens it (the transaction type's ProcessTransactions), on a
''' host database seeded with transactions, driven through its menus, tool strip, check box and
''' grids as a user would. The dialogs it opens are answered as a user would answer them.
''' </summary>
Public Class MainFormTests
    Private Const CONSTITUENTS As String = "DCEAFCC7-0290-488e-A194-953DE66D6AAB"
    Private Const GIFTS As String = "9DC7AD6E-BDAD-4704-A719-4610D665B33A"

    Private _plugin As Plugin
    Private _form As Form
    ''' <summary>What to do with the next dialog that opens over the form.</summary>
    Private ReadOnly _answers As New Queue(Of Action(Of Form))

    <Fact>
    Public Sub ListsTheTransactionsOnTheirTabsAndSelectsAllAndRefreshes()
        OpenDatabase(3, 0)
        Run(CONSTITUENTS,
            Sub()
                Assert.Equal(3, Grid("GridTransactions").RowCount)
                Assert.Equal("Unmatched (3) ", Find(Of TabPage)("TabPage_Unmatched").Text)
                Assert.False(Find(Of ToolStripButton)("ToolStripButton_BulkProcess").Enabled)
                Click(Find(Of CheckBox)("CheckBoxSelectAll"))
                Assert.True(Enumerable.Range(1, 3).All(Function(r) CBool(Grid("GridTransactions").getText(r, 1))))
                Assert.True(Find(Of ToolStripButton)("ToolStripButton_BulkProcess").Enabled)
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
                CheckRow(Grid("GridTransactions"), 2)
                _answers.Enqueue(Sub(d) ClickButton(d, "Yes"))
                Find(Of ToolStripButton)("ToolStripButton_RejectSelected").PerformClick()
                Assert.Equal(2, Grid("GridTransactions").RowCount)
            End Sub)
        Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE IsDeleted = 1 AND LuminateID = '1002'")))
    End Sub

    <Fact>
    Public Sub ProcessSelectedHandsTheCheckedOutTransactionsToBulkProcessingAndChecksThemIn()
        Dim db = OpenDatabase(3, 0)
        Dim handedOver As Integer = -1
        Run(CONSTITUENTS,
            Sub()
                CheckRow(Grid("GridTransactions"), 1)
                CheckRow(Grid("GridTransactions"), 3)
                _answers.Enqueue(Sub(d)
                                     handedOver = CType(d.GetType().GetProperty("Transactions_CheckedOut").GetValue(d), IList).Count
                                     ClickButton(d, "ButtonCancel")
                                 End Sub)
                Find(Of ToolStripButton)("ToolStripButton_BulkProcess").PerformClick()
            End Sub)
        Assert.Equal(2, handedOver)
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE CheckedOutUserID > 0")))
    End Sub

    <Fact>
    Public Sub OptionsAndTransactionOptionsOpenTheirDialogs()
        OpenDatabase(0, 2)
        Dim optionsShown As Boolean
        Run(GIFTS,
            Sub()
                _answers.Enqueue(Sub(d)
                                     optionsShown = TypeOf d Is frm_Options
                                     ClickButton(d, "btn_Cancel")
                                 End Sub)
                Find(Of ToolStripMenuItem)("OptionsToolStripMenuItem").PerformClick()
                _answers.Enqueue(Sub(d)
                                     Click(CType(d.Controls.Find("RadioButtonSpecifyBatch", True)(0), RadioButton))
                                     CType(d.Controls.Find("TextBatchNumber", True)(0), AxEltelix.PIA.RE7.LO_SCWrap.AxSEditWrapper).TextBoxObject.text = "B-7"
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
                DoubleClickRow(Grid("GridTransactions"), 2)
                Assert.IsType(Of ctrl_TransactionProcessor_Constituent)(Find(Of SplitContainer)("SplitContainer1").Panel2.Controls(0))
                Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE CheckedOutUserID > 0 AND LuminateID = '1002'")))
                ' Load opens the selected row again, in a new editor.
                Dim editor = Find(Of SplitContainer)("SplitContainer1").Panel2.Controls(0)
                Find(Of ToolStripMenuItem)("LoadTransactionToolStripMenuItem").PerformClick()
                Assert.NotSame(editor, Find(Of SplitContainer)("SplitContainer1").Panel2.Controls(0))
                Find(Of ToolStripMenuItem)("ExitToolStripMenuItem").PerformClick()
            End Sub, closeAtEnd:=False)
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM LuminateTransaction WHERE CheckedOutUserID > 0")))
    End Sub

    <Fact>
    Public Sub PendingGiftPanelRemovesTheGiftOrOpensTheConstituentThatBringsItsDonor()
        Dim db = OpenDatabase(0, 2)
        AddTransaction(CONSTITUENTS, Constituent("Bo2", "Kim"), "2002")
        Run(GIFTS,
            Sub()
                Dim panel = Find(Of SplitContainer)("SplitContainer1").Panel2
                ClickCell(Grid("GridTransactions"), 2, 1, 1)
                _answers.Enqueue(Sub(d) ClickButton(d, "Yes"))
                GetAll(panel).OfType(Of Button)().Single(Function(b) b.Text = "Remove pending gift").PerformClick()
                Assert.Equal(1, Grid("GridTransactions").RowCount)
                DoubleClickRow(Grid("GridTransactions"), 1)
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
        db.Execute("UPDATE LuminateTransaction SET Online = 1 WHERE LuminateID <> '2002'")
        Run(GIFTS,
            Sub()
                Find(Of ToolStripButton)("ToolStripButton_Filter").PerformClick()
                Dim filters = Find(Of Control)("MainFilterControl")
                Dim onlineOffline = CType(filters.Controls.Find("OnlineOfflineTreeView", True)(0), TreeView)
                onlineOffline.Nodes("Online transactions").Checked = False
                Click(filters.Controls.Find("ButtonApply", True)(0))
                ' Gift 2 was given offline.
                Assert.Equal(1, Grid("GridTransactions").RowCount)
                Assert.Contains("Bo2", Grid("GridTransactions").getText(1, 2))
            End Sub)
    End Sub

#Region "Helpers"
    ''' <summary>A fresh host database with the plug-in's tables, a supervisor and the given numbers of
    ''' constituent updates (online IDs 1001...) and gifts (2001...).</summary>
    Private Function OpenDatabase(constituentCount As Integer, giftCount As Integer) As HostDatabase.Database
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "mainform-" & Guid.NewGuid().ToString("N") & ".db")
        HostStandIn.Host.Open(path, "INSERT INTO USERS (ID, NAME, SUPERVISOR) VALUES (1, 'Supervisor', 1)")
        Dim sc = New HostStandIn.ShellHost("Supervisor").SessionContext
        _plugin = New Plugin(sc)
        Call New Revisions(_plugin).RunLatestRevisions()
        For i = 1 To constituentCount
            AddTransaction(CONSTITUENTS, Constituent("Ann" & i, "Lee"), CStr(1000 + i))
        Next
        For i = 1 To giftCount
            Dim gift As New GiftTransaction With {.Origin = New OriginInformation With {.TransactionDate = Now}, .Gift = New GiftInformation With {.Amount = 10 * i},
                                                  .Donor = New DonorInformation With {.FirstName = "Bo" & i, .LastName = "Kim", .Address = New AddressInformation With {.StreetAddress = "1 Main St", .City = "Town"}}}
            AddTransaction(GIFTS, gift, CStr(2000 + i))
        Next
        _plugin.Init(sc)
        Return HostDatabase.Database.Current
    End Function

    Private Shared Function Constituent(first As String, last As String) As ConstituentTransaction
        Return New ConstituentTransaction With {.Origin = New OriginInformation With {.TransactionDate = Now},
            .Data = New ConstitData With {.Biographical = New BioData With {.First_Name = New FieldData With {.Value = first}, .Last_Name = New FieldData With {.Value = last}}}}
    End Function

    ''' <summary>A pending transaction as the online service leaves it: its data encrypted with the database's key.</summary>
    Private Sub AddTransaction(type As String, data As Object, luminateID As String)
        Dim key = New CyneVik.RELOEncryption().GetEncryptionKey(_plugin.SessionContext)
        Dim xml = Eltelix.WebServices.Adapter.RE.LO.Common.EncryptString(XData.ObjectToXML(data, Text.Encoding.Unicode), key)
        HostDatabase.Database.Current.Execute("INSERT INTO LuminateTransaction (TransactionType, Data, DownloadDate, LuminateID, IsEncrypted) VALUES (@p0, @p1, @p2, @p3, 1)", type, xml, Now, luminateID)
    End Sub

    ''' <summary>Opens the list of the type as the dashboard does and runs the user's steps once it is
    ''' on screen; then closes it. Dialogs opened meanwhile get the queued answers (a message box with
    ''' no queued answer gets OK).</summary>
    Private Sub Run(typeGuid As String, steps As Action, Optional closeAtEnd As Boolean = True)
        Dim type As BuiltinTransactionType = If(typeGuid = GIFTS, CType(New GiftsAndRegistrationsTransactionType(_plugin), BuiltinTransactionType), New ConstituentTransactionType(_plugin))
        Dim failure As Exception = Nothing
        Using stepTimer As New Timer With {.Interval = 300}, dialogTimer As New Timer With {.Interval = 200}
            AddHandler stepTimer.Tick,
                Sub()
                    _form = Application.OpenForms.OfType(Of frm_Transaction_Main)().SingleOrDefault()
                    If _form Is Nothing OrElse Not Find(Of Object)("mbFormLoaded") Then Return
                    stepTimer.Stop()
                    Try
                        steps()
                    Catch ex As Exception
                        failure = ex
                    End Try
                    If _form.Visible AndAlso (closeAtEnd OrElse failure IsNot Nothing) Then _form.Close()
                End Sub
            AddHandler dialogTimer.Tick,
                Sub()
                    Dim dialog = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f IsNot _form AndAlso TypeOf f IsNot frm_Transaction_Main)
                    If dialog Is Nothing Then Return
                    If _answers.Count > 0 Then
                        _answers.Dequeue()(dialog)
                    Else
                        ClickButton(dialog, "OK")
                    End If
                End Sub
            stepTimer.Start()
            dialogTimer.Start()
            type.ProcessTransactions()
        End Using
        If failure IsNot Nothing Then Throw New Exception("A step failed", failure)
    End Sub

    Private Function Find(Of T As Class)(name As String) As T
        Dim field = GetType(frm_Transaction_Main).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        If field IsNot Nothing Then Return CType(field.GetValue(_form), T)
        Return CType(GetType(frm_Transaction_Main).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(_form), T)
    End Function

    Private Function Grid(name As String) As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
        Return Find(Of AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper)(name)
    End Function

    Private Shared Sub Click(control As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {EventArgs.Empty})
    End Sub

    ''' <summary>Clicks the button of the dialog with that name or text (a message box's buttons have no name).</summary>
    Private Shared Sub ClickButton(dialog As Form, nameOrText As String)
        Dim button = GetAll(dialog).OfType(Of Button)().First(Function(b) b.Name = nameOrText OrElse b.Text.Replace("&", "") = nameOrText)
        button.PerformClick()
    End Sub

    Private Shared Function GetAll(control As Control) As IEnumerable(Of Control)
        Return control.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(GetAll(c)))
    End Function

    Private Shared Sub CheckRow(grid As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper, row As Integer)
        ClickCell(grid, 1, row, 1)
    End Sub

    Private Shared Sub DoubleClickRow(grid As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper, row As Integer)
        ClickCell(grid, 2, row, 2)
    End Sub

    ''' <summary>A mouse click on the cell of the grid stand-in's view, as GridTests does.</summary>
    Private Shared Sub ClickCell(grid As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper, col As Integer, row As Integer, clicks As Integer)
        Dim view = CType(CType(grid.GetOcx(), Control).Controls(0), DataGridView)
        Dim cell = view.GetCellDisplayRectangle(col - 1, row - 1, False)
        Dim e As New MouseEventArgs(MouseButtons.Left, clicks, cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2, 0)
        For Each name In If(clicks = 2, {"OnMouseDown", "OnMouseUp", "OnMouseDoubleClick"}, {"OnMouseDown", "OnMouseUp", "OnMouseClick"})
            GetType(DataGridView).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(view, {e})
        Next
    End Sub
#End Region
End Class
