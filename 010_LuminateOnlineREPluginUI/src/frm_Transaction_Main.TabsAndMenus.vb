' Drives the tab, grid and menu behaviour of the transaction form. Four grids (All, Linked,
' Matched, Unmatched) share one layout: data columns are shifted right by miGridOffset, and the
' column just after the data headers holds either the transaction details or check-out text. Tab
' changes, sorts, type switches and bulk actions first go through CloseActiveControl to release
' the open transaction, and rows are checked in and deselected before a new row is selected.
' UpdateTransactionGrid puts a saved row back on the tab that matches its state, then refreshes
' grid visibility and tab counts. The GetAll helpers read the Transaction object stored in each
' dataset row and build deduplicated appeal, fund and event lists.
Imports Eltelix.PIA.RE7.RELibB
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.LO_SCWrap
Imports AxEltelix.PIA.RE7.LO_SCWrap
Imports Eltelix.PIA.RE7.DefaultsData7
Imports Eltelix.PIA.RE7.ConfigData
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.BatchData
Imports Eltelix.PIA.RE7.ExportData
Imports Eltelix.PIA.RE7.GiftData
Imports Eltelix.PIA.RE7.EventData

Partial Public Class frm_Transaction_Main
    Inherits System.Windows.Forms.Form

    Private isDeletedPendingConstituent As Boolean = False
    'each tab on the transaction form will correspond to a different type of transaction 
    ' Flag to determine if the transactions screen is being rendered on the constituents node of the explorer tree
    ' or if it is on its own node. Used on the Transactions screen load
    ' Increments by which the grid row should be shifted due to an additional, first hidden column
    Private miGridOffset As Integer = 1
    ' Constituent ID code
    Private miConstituentCode As Integer = 0

    ''' <summary>
    ''' Clears selection on all four grids, including those on tabs that are not shown, so no row on
    ''' any tab stays checked out or bold. It then drops the current transaction reference and the
    ''' checked-out-to-me flag.
    ''' </summary>
    Private Sub DeselectAll()
        ' The array literal fixes the order: All, Linked, Matched, Unmatched. Each grid is checked
        ' in before it is deselected.
        For Each grid As AxGridWrapper In {GridTransactions, GridLinkedTransactions, GridMatchedTransactions, GridUnmatchedTransactions}
            'only deselect the transaction that had been selected and checked out
            'it is important to check in constituent before deselecting
            CheckInAll(grid)
            'There is no need in calling SelectMatchingDistributions since deselecting will trigger it
            SelectAll(False, grid)
        Next
        moCurrentNetComTransaction = Nothing
        mbTransactionISCheckedOutToMe = False
        'uncheck the checkbox
        CheckBoxSelectAll.Checked = False
    End Sub

    ''' <summary>
    ''' Finds rows whose details column shows check-out text and removes the bold marker from every
    ''' row. It reloads those transactions and checks in only the ones held by the current user.
    ''' Every reloaded row, including ones held by someone else, gets its details text rebuilt.
    ''' </summary>
    Private Sub CheckInAll(grid As AxGridWrapper)
        Dim txnIDsAndRowNumbers As New Dictionary(Of Integer, Integer)
        Dim transactions As List(Of Transaction)
        Dim i As Integer
        Dim txn As Transaction
        Dim detailsBlock As String

        ' Grid rows are 1-based, so the loop runs from 1 to RowCount. An empty grid skips the
        ' loop, and GetTransactions then receives an empty ID list.
        For i = 1 To grid.RowCount
            ' Use '.getText' instead of '.getTextEx' and remove '.OriginalText' at the end
            ' Due to a bug in Luminate.RELibUI.dll '.OriginalText' will fail
            If grid.getText(i, moDS.ColumnHeaders.Length + miGridOffset).Contains("by:") Then
                ' Maps transaction ID to grid row, so the later loop can write the rebuilt text
                ' back to the right row after GetTransactions returns the objects in its own
                ' order.
                txnIDsAndRowNumbers.Add(CInt(grid.getText(i, moDS.GridRowLocation_PrimaryKey + miGridOffset)), i)
            End If
            ' Set the font back to normal
            grid.SetFontBold(i, 1 + miGridOffset, False)
        Next

        transactions = New List(Of Transaction)
        ' Reloads the transactions instead of trusting grid text, so CheckedOutUserID reflects the
        ' current holder of each one.
        GetTransactions(0, transactions, txnIDsAndRowNumbers.Keys.ToList())

        For Each txn In transactions
            ' A transaction held by another user is left checked out. Only its display text is
            ' replaced below.
            If txn.CheckedOutUserID = Plugin.SessionContext.CurrentUserID Then
                txn.CheckIn()
            End If
            ' Replace the grid text that says "transaction is checked out by ..." with the transaction details.
            ' This is necessary in case when the transaction is checked out in the Unmatched tab but is also displayed in the Matched tab.
            ' If the transaction is checked in on Matched it is also checked in on the Unmatched.
            detailsBlock = BuiltinTransactionType.BuildTransactionDetailsBlock(Plugin, txn)
            ' The dictionary lookup gives the row index recorded in the first loop for this ID.
            grid.setText(txnIDsAndRowNumbers(txn.ID), moDS.ColumnHeaders.Length + miGridOffset, detailsBlock)
        Next
    End Sub

    ''' <summary>
    ''' Runs only after TabControl1_Selecting has allowed the change. It clears all selections,
    ''' resets the selected row to 0 and updates the count label for the newly visible grid.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        DeselectAll()
        SetSelectedRow(0)
        SetTransactionCountLabel()
    End Sub

    ''' <summary>
    ''' Picks one of three label forms. With no dataset it shows 0 and the type name. With a current
    ''' grid it shows rows shown out of the type's total: for example, 25 rows and a total of 120
    ''' give "Displaying 25 of 120 " followed by the lower-cased type name. With no current grid it
    ''' shows 0 of the total.
    ''' </summary>
    Private Sub SetTransactionCountLabel()
        If moDS Is Nothing Then
            lblTxnCount.Text = String.Format("Displaying 0 {0}", moTransactionType.Name.ToLower())
        ElseIf Not CurrentGrid() Is Nothing Then
            lblTxnCount.Text = String.Format("Displaying {0} of {1} {2}", CurrentGrid().RowCount, moTransactionType.GetTransactionCount(), moTransactionType.Name.ToLower())
        Else
            lblTxnCount.Text = String.Format("Displaying 0 of {0} {1}", moTransactionType.GetTransactionCount(), moTransactionType.Name.ToLower())
        End If
        ' The label text length changes, so it is repositioned after every update.
        PositionTransactionCountLabel()
    End Sub

    Private Sub TabControl1_Selecting(sender As Object, e As TabControlCancelEventArgs) Handles TabControl1.Selecting
        ' if user declines to close the active transaction, don't proceed with changing tabs
        e.Cancel = Not CloseActiveControl(True, False)
    End Sub

    ''' <summary>
    ''' Appends a row and, when enabled is False, locks its first four columns without a prompt and
    ''' changes the font on column 4. RowCount after AddRow is the index of the row just added.
    ''' Autosize runs in both cases, so multi-line details fit.
    ''' </summary>
    Private Shared Sub AddRowToGrid(row As Object(), grid As AxGridWrapper, Optional enabled As Boolean = True)
        grid.AddRow(row)
        If Not enabled Then
            ' when the cell has a button with a control set, the entire cell disappears on locking so we only lock the visible columns
            grid.SetCellLockStatus(grid.RowCount, 1, lockStatuses.LS_LOCKSILENTLY)
            grid.SetCellLockStatus(grid.RowCount, 2, lockStatuses.LS_LOCKSILENTLY)
            grid.SetCellLockStatus(grid.RowCount, 3, lockStatuses.LS_LOCKSILENTLY)
            grid.SetCellLockStatus(grid.RowCount, 4, lockStatuses.LS_LOCKSILENTLY)
            grid.SetFontCharacteristics(grid.RowCount, 4, False, True, 8, False, False)
        End If
        grid.AutosizeRow(grid.RowCount)
    End Sub

    ''' <summary>
    ''' Outside the constituent page only the All tab remains. On the constituent page the three
    ''' other tabs are added only when missing, so repeated calls never duplicate a tab.
    ''' TabPages.Add appends, so re-added tabs follow any tab already present.
    ''' </summary>
    Private Sub SetupTabs()
        If Not mbOnConstituentPage Then
            TabControl1.TabPages.Remove(TabPage_Linked)
            TabControl1.TabPages.Remove(TabPage_Matched)
            TabControl1.TabPages.Remove(TabPage_Unmatched)
        Else
            If Not TabControl1.TabPages.Contains(TabPage_Linked) Then
                TabControl1.TabPages.Add(TabPage_Linked)
            End If
            If Not TabControl1.TabPages.Contains(TabPage_Matched) Then
                TabControl1.TabPages.Add(TabPage_Matched)
            End If
            If Not TabControl1.TabPages.Contains(TabPage_Unmatched) Then
                TabControl1.TabPages.Add(TabPage_Unmatched)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each grid and its refresh panel are shown exclusively: an empty grid is hidden and its panel
    ''' with a refresh link is shown instead.
    ''' </summary>
    Private Sub HideEmptyGrids()
        ' The All grid stays visible while empty only when filters are active on a
        ' GiftsAndRegistrationsTransactionType. The user then sees an empty filtered grid rather
        ' than the refresh panel.
        Dim hasTransactions As Boolean = (GridTransactions.RowCount > 0) OrElse _
                                         ((Me.MainFilterControl.GetNumActiveFilters() > 0) AndAlso moTransactionType.GetType() Is GetType(GiftsAndRegistrationsTransactionType))
        Dim hasLinked As Boolean = GridLinkedTransactions.RowCount > 0
        Dim hasMatched As Boolean = GridMatchedTransactions.RowCount > 0
        Dim hasUnMatched As Boolean = GridUnmatchedTransactions.RowCount > 0
        ' If no transactions in tab then show the refresh instead of the grid, this will provide a better user interface 
        ' to refresh the listed transactions. Grids will be hidden when empty(searching for more than 15000 rows will timeout)
        GridTransactions.Visible = hasTransactions
        GridLinkedTransactions.Visible = hasLinked
        GridMatchedTransactions.Visible = hasMatched
        GridUnmatchedTransactions.Visible = hasUnMatched
        PanelRefreshAllTab.Visible = Not hasTransactions
        PanelRefreshLinkedTab.Visible = Not hasLinked
        PanelRefreshMatchedTab.Visible = Not hasMatched
        PanelRefreshUnmatchedTab.Visible = Not hasUnMatched
    End Sub

    ''' <summary>
    ''' One handler serves all four grids. Selection is reset to row 0 only when CloseActiveControl
    ''' reports that the open transaction was closed.
    ''' </summary>
    Private Sub GridTransactions_BeforeSort(sender As Object, e As __GridWrapper_BeforeSortEvent) Handles GridTransactions.BeforeSort, GridLinkedTransactions.BeforeSort, GridMatchedTransactions.BeforeSort, GridUnmatchedTransactions.BeforeSort
        ' if user declines to close the active transaction, don't proceed with sort
        If CloseActiveControl(True, True) Then
            SetSelectedRow(0)
        End If
    End Sub

    Private Sub GridTransactions_KeyUpEvent(sender As Object, e As __GridWrapper_KeyUpEvent) Handles GridTransactions.KeyUpEvent, GridLinkedTransactions.KeyUpEvent, GridMatchedTransactions.KeyUpEvent, GridUnmatchedTransactions.KeyUpEvent
        'F5: refresh data
        If e.keyCode = 116 Then
            RefreshForm()
        End If
    End Sub

    ''' <summary>
    ''' SetChild must follow InitializeComponent, because both controls are created there.
    ''' SliderControl later shows and hides the filter control through Toggle.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.SliderControl.SetChild(Me.MainFilterControl)
    End Sub

#Region "Update Form"

    ''' <summary>
    ''' Re-files the current transaction after an edit. Off the All tab, its old row is removed and
    ''' it is re-added to the tab for its new state. On the All tab, the whole form is reloaded and
    ''' the old position is reselected.
    ''' </summary>
    Private Sub UpdateTransactionGrid()
        ' Read before the row is deleted. Linked and AutoMatched on this object decide the
        ' destination tab. The DirectCast calls below require moTransactionType to be a
        ' ConstituentTransactionType on these tabs.
        Dim nct = moCurrentNetComTransaction.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.ConstituentTransaction)()
        'if we're not on 'All' tab then we need to move the transaction to the appropriate tab
        If TabControl1.SelectedTab IsNot TabPage_All Then
            ' miPreviousSelectedRow must still point at the edited row in the current grid, or a
            ' different row would be deleted.
            CurrentGrid().DeleteRow(miPreviousSelectedRow)
            ' Linked takes precedence over AutoMatched: a transaction that is both goes to the
            ' Linked tab. One that is neither goes to Unmatched.
            If nct.Linked Then
                AddRowToGrid(GetGridRowObject(DirectCast(moTransactionType, ConstituentTransactionType).GetGridRow(nct, moCurrentNetComTransaction)), GridLinkedTransactions, True)
                TabControl1.SelectTab(TabPage_Linked)
            ElseIf nct.AutoMatched Then
                AddRowToGrid(GetGridRowObject(DirectCast(moTransactionType, ConstituentTransactionType).GetGridRow(nct, moCurrentNetComTransaction)), GridMatchedTransactions, True)
                TabControl1.SelectTab(TabPage_Matched)
            Else
                AddRowToGrid(GetGridRowObject(DirectCast(moTransactionType, ConstituentTransactionType).GetGridRow(nct, moCurrentNetComTransaction)), GridUnmatchedTransactions, True)
                TabControl1.SelectTab(TabPage_Unmatched)
            End If

            ' After SelectTab, CurrentGrid is the destination grid and the re-added row is its
            ' last row. Changing tabs also runs the SelectedIndexChanged handler, which resets
            ' selection, so the row is selected and opened again here.
            SetSelectedRow(CurrentGrid().RowCount)

            OpenTransaction(CurrentGrid().RowCount, CurrentGrid())
        Else
            'Refresh the form so that transaction data is updated
            'the grid doesn't show the right data which the users have changed
            'plus the current page index
            RefreshForm()

            ' After a reload the grid may have fewer rows. The previous position is reopened only
            ' when it still exists, otherwise nothing is selected.
            If miPreviousSelectedRow <= CurrentGrid().RowCount Then
                SetSelectedRow(miPreviousSelectedRow)
                OpenTransaction(miPreviousSelectedRow, CurrentGrid())
            End If
        End If

        'Hide empty grids
        HideEmptyGrids()
        UpdateTabCounts()

    End Sub

    ''' <summary>
    ''' Builds the object array the grids expect, with one leading slot and one trailing slot. ReDim
    ''' takes an upper bound: for 5 columns and offset 1, ReDim (6) gives 7 slots. Columns fill
    ''' slots 1 to 5, slot 0 is set to 0, and slot 6 stays Nothing.
    ''' </summary>
    Private Function GetGridRowObject(row As GridRow) As Object()
        Dim rowObject As Object() = Nothing
        ReDim rowObject(row.Columns.Length + miGridOffset)
        row.Columns.CopyTo(rowObject, miGridOffset)
        rowObject(miGridOffset - 1) = 0
        Return rowObject
    End Function

    ''' <summary>
    ''' On the constituent page each tab shows its own grid's count. Elsewhere only the All tab
    ''' exists, and it shows the type name with the current grid's row count.
    ''' </summary>
    Private Sub UpdateTabCounts()
        If mbOnConstituentPage Then
            TabPage_All.Text = "All (" & GetTransactionCount(GridTransactions) & ") "
            TabPage_Linked.Text = "Linked (" & GetTransactionCount(GridLinkedTransactions) & ") "
            TabPage_Matched.Text = "Matched (" & GetTransactionCount(GridMatchedTransactions) & ") "
            TabPage_Unmatched.Text = "Unmatched (" & GetTransactionCount(GridUnmatchedTransactions) & ") "
        Else
            TabPage_All.Text = moTransactionType.Name & " (" & CurrentGrid().RowCount & ") "
        End If
    End Sub

#End Region ' Update Form

#Region "Menu Items"

    Private Sub ToolStripButtonFilter_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton_Filter.Click, _
            FiltersToolStripMenuItem.Click
        ' Passing Nothing toggles the slider that SetChild attached to MainFilterControl in the
        ' constructor.
        Me.SliderControl.Toggle(Nothing)
    End Sub

    Private Sub CheckBoxSelectAll_Click(sender As Object, e As EventArgs) Handles CheckBoxSelectAll.Click
        ' Acts only on the visible tab's grid. EnableButtons then updates the buttons for the new
        ' checked state.
        SelectAll(CheckBoxSelectAll.Checked, CurrentGrid())
        EnableButtons()
    End Sub

    Private Sub ConstituentUpdatesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConstituentUpdatesToolStripMenuItem.Click
        ' The key selects an entry in Plugin.mTransactionMain.TransactionTypes. It must match a
        ' key registered there.
        SwitchTransactionType("DCEAFCC7-0290-488e-A194-953DE66D6AAB")
    End Sub

    Private Sub GiftsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GiftsToolStripMenuItem.Click
        ' Same key that GetAllGifts and GetAllGiftAndReg compare with TransactionType.
        SwitchTransactionType("9DC7AD6E-BDAD-4704-A719-4610D665B33A")
    End Sub

    ''' <summary>
    ''' Switches only if the open transaction can be closed. The looked-up type must be a
    ''' BuiltinTransactionType for the CType to succeed, and BuildForm then rebuilds the form for
    ''' it.
    ''' </summary>
    Private Sub SwitchTransactionType(ByVal sGuid As String)
        If CloseActiveControl(True, True) Then
            TransactionType = CType(Plugin.mTransactionMain.TransactionTypes.Item(sGuid), BuiltinTransactionType)
            BuildForm()
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Any checkbox change can alter which bulk actions apply, so the buttons are re-evaluated.
    ''' </summary>
    Private Sub Grid_CheckBoxClick(sender As Object, e As __GridWrapper_CheckBoxClickEvent) Handles GridTransactions.CheckBoxClick, GridLinkedTransactions.CheckBoxClick, GridMatchedTransactions.CheckBoxClick, GridUnmatchedTransactions.CheckBoxClick
        EnableButtons()
    End Sub

    Private Sub Grid_DoubleClickEvent(sender As Object, e As __GridWrapper_DoubleClickEvent) Handles GridTransactions.DoubleClickEvent, GridLinkedTransactions.DoubleClickEvent, GridMatchedTransactions.DoubleClickEvent, GridUnmatchedTransactions.DoubleClickEvent
        ' Events raised while a transaction is still loading are ignored, so a second open does
        ' not start over the first one.
        If transactionLoading Then Exit Sub
        ' SetSelectedRow runs before OpenTransaction, so the selected row matches the transaction
        ' being opened. The grid comes from sender because one handler serves all four grids.
        SetSelectedRow(e.lRow)
        OpenTransaction(e.lRow, CType(sender, AxGridWrapper))
        EnableButtons()
    End Sub

    Private Sub Grid_SelChanged(sender As Object, e As __GridWrapper_SelChangedEvent) Handles GridTransactions.SelChanged, GridLinkedTransactions.SelChanged, GridMatchedTransactions.SelChanged, GridUnmatchedTransactions.SelChanged
        If transactionLoading Then Exit Sub
        SetSelectedRow(e.lRow)
        OpenTransaction(e.lRow, CType(sender, AxGridWrapper))
        EnableButtons()
    End Sub

    ''' <summary>
    ''' Each of the four refresh links belongs to one of the refresh panels that HideEmptyGrids
    ''' shows in place of an empty grid.
    ''' </summary>
    Private Sub LinkLabelRefresh_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabelRefresh.LinkClicked, LinkLabelRefresh2.LinkClicked, LinkLabelRefresh3.LinkClicked, LinkLabelRefresh4.LinkClicked
        RefreshForm()
    End Sub

    Private Sub RefreshGridToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RefreshGridToolStripMenuItem.Click, ToolStripButton_Refresh.Click
        RefreshForm()
    End Sub

    Private Sub LoadTransactionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LoadTransactionToolStripMenuItem.Click
        ' Reopens the row last recorded by SetSelectedRow in the current grid.
        OpenTransaction(miSelectedRow, CurrentGrid())
        EnableButtons()
    End Sub

    Private Sub OptionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OptionsToolStripMenuItem.Click
        ' Options are copied and the form reloaded only when EditOptions returns True. Otherwise
        ' the current options stay in effect.
        If Plugin.EditOptions() Then
            Options = Plugin.Options
            RefreshForm()
        End If
    End Sub

    Private Sub TransactionOptionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TransactionOptionsToolStripMenuItem.Click
        ' Using disposes the dialog. The batch number and load-defaults flag are copied back only
        ' on OK, and those two fields are what bulk processing passes on.
        Using frm As New frm_transaction_options
            frm.Plugin = Plugin
            frm.TransactionType = moTransactionType
            frm.BatchNumber = msBatchNumber
            frm.LoadDefaults = mbLoadDefaults
            If frm.ShowDialog() = DialogResult.OK Then
                msBatchNumber = frm.BatchNumber
                mbLoadDefaults = frm.LoadDefaults
                SetBatchStatusText()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The checked rows are checked out, those this user holds go to bulk processing, and all are
    ''' checked in again afterwards.
    ''' </summary>
    Private Sub ToolStripButton_BulkProcess_Click(sender As Object, e As EventArgs) Handles ToolStripButton_BulkProcess.Click, ProcessSelectedTransactionsToolStripMenuItem.Click
        ' CloseActiveControl must succeed first, so the editor's transaction is released before
        ' the checked rows are checked out.
        If Not CloseActiveControl(True, True) Then Exit Sub
        Dim ids As List(Of Integer) = GetCheckedTransactionIDs(CurrentGrid())
        ' The check-out may fail for rows held by others. Reloading afterwards shows who actually
        ' holds each one.
        Transaction.CheckOut(Plugin, ids.ToArray())
        Dim transactions As New List(Of Transaction)
        GetTransactions(0, transactions, ids)
        Dim checkedOut As New List(Of Transaction)
        For Each txn As Transaction In transactions
            If txn.CheckedOutUserID = Plugin.SessionContext.CurrentUserID Then
                checkedOut.Add(txn)
            End If
        Next
        Try
            ' The second argument counts the skipped rows. For example, 10 checked rows with 7
            ' held by this user give 7 processed and 3 reported as skipped.
            moTransactionType.ProcessBulkTransactions(checkedOut, transactions.Count - checkedOut.Count, msBatchNumber, mbLoadDefaults)
        Finally
            ' Finally releases every checked ID even when processing throws. In that case the
            ' exception propagates and RefreshForm below is skipped.
            Transaction.CheckIn(Plugin, ids.ToArray())
        End Try
        RefreshForm()
    End Sub

    Private Sub ToolStripButton_RejectSelected_Click(sender As Object, e As EventArgs) Handles ToolStripButton_RejectSelected.Click, DeleteSelectedTransactionsToolStripMenuItem.Click
        ' Confirmation comes before CloseActiveControl, so answering No leaves the open
        ' transaction untouched.
        If MsgBox("Are you sure you wish to reject the selected " & msCurrentTransactionName.ToLower() & "?", MsgBoxStyle.YesNo, Plugin.SessionContext.MsgBoxCaption) <> MsgBoxResult.Yes Then Exit Sub
        If Not CloseActiveControl(False, True) Then Exit Sub
        Dim transactions As New List(Of Transaction)
        GetTransactions(0, transactions, GetCheckedTransactionIDs(CurrentGrid()))
        For Each txn As Transaction In transactions
            ' Each delete has its own Try, so one failure is reported through HandleException and
            ' the loop continues with the remaining rows.
            Try
                txn.Delete()
            Catch ex As Exception
                Plugin.HandleException(ex, Plugin.SessionContext.MsgBoxCaption, False)
            End Try
        Next
        RefreshForm()
    End Sub

    Private Sub TransactionPanel_GotFocus(sender As Object, e As EventArgs) Handles TransactionPanel.GotFocus
        ' Focus on the panel is passed on to the editor inside it, when one is open.
        If moCurrentTransactionEditor IsNot Nothing Then
            moCurrentTransactionEditor.Focus()
        End If
    End Sub
#End Region ' Menu Items

    ''' <summary>
    ''' Flattens the dataset into gift transactions. Rows of the first type key are added as they
    ''' are. For the other two keys, each row adds its RegistrationFee and also its ExtraGift when
    ''' present. A null or empty dataset returns an empty list.
    ''' </summary>
    Friend Function GetAllGiftAndReg(oDS As TransactionDataSet) As List(Of Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction)
        Dim oConsTranList As New List(Of Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction)
        If oDS IsNot Nothing AndAlso oDS.Rows IsNot Nothing AndAlso oDS.Rows.Length > 0 Then
            For Each oRow As GridRow In oDS.Rows
                If oRow.Columns.Length > 0 Then
                    Dim nRow As Object() = GetGridRowObject(oRow)
                    ' Slot 6 + miGridOffset holds the row's Transaction object. With offset 1 the
                    ' row needs at least 6 columns: 6 columns give an array of length 8, which is
                    ' greater than 7, and slot 7 is Columns(6).
                    If nRow.Length > 6 + miGridOffset Then
                        If nRow(6 + miGridOffset) IsNot Nothing Then
                            Dim netcomTxn As Transaction = DirectCast(nRow(6 + miGridOffset), Transaction)
                            If String.Equals(netcomTxn.TransactionType, "9DC7AD6E-BDAD-4704-A719-4610D665B33A", StringComparison.OrdinalIgnoreCase) Then
                                oConsTranList.Add(netcomTxn.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction)())
                            ElseIf String.Equals(netcomTxn.TransactionType, "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", StringComparison.OrdinalIgnoreCase) Then
                                ' Both registration kinds are cast to
                                ' LOEventRegistrationTransaction, so RegistrationFee and ExtraGift
                                ' are read the same way for each.
                                oConsTranList.Add(DirectCast(netcomTxn.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction)(), Eltelix.WebServices.Adapter.RE.LO.Data.LOEventRegistrationTransaction).RegistrationFee)
                                If DirectCast(netcomTxn.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction)(), Eltelix.WebServices.Adapter.RE.LO.Data.LOEventRegistrationTransaction).ExtraGift IsNot Nothing Then
                                    oConsTranList.Add(DirectCast(netcomTxn.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction)(), Eltelix.WebServices.Adapter.RE.LO.Data.LOEventRegistrationTransaction).ExtraGift)
                                End If
                            ElseIf String.Equals(netcomTxn.TransactionType, "C35B3AFF-E7F3-4940-9F22-914A61982D6F", StringComparison.OrdinalIgnoreCase) Then
                                oConsTranList.Add(DirectCast(netcomTxn.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.LOCalendarEventRegistrationTransaction)(), Eltelix.WebServices.Adapter.RE.LO.Data.LOEventRegistrationTransaction).RegistrationFee)
                                If DirectCast(netcomTxn.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.LOCalendarEventRegistrationTransaction)(), Eltelix.WebServices.Adapter.RE.LO.Data.LOEventRegistrationTransaction).ExtraGift IsNot Nothing Then
                                    oConsTranList.Add(DirectCast(netcomTxn.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.LOCalendarEventRegistrationTransaction)(), Eltelix.WebServices.Adapter.RE.LO.Data.LOEventRegistrationTransaction).ExtraGift)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If
        Return oConsTranList
    End Function


    ''' <summary>
    ''' Same row scan as GetAllGiftAndReg, but it keeps only rows of the first type key and ignores
    ''' registrations.
    ''' </summary>
    Friend Function GetAllGifts(oDS As TransactionDataSet) As List(Of Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction)
        Dim oConsTranList As New List(Of Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction)
        If oDS IsNot Nothing AndAlso oDS.Rows IsNot Nothing AndAlso oDS.Rows.Length > 0 Then
            For Each oRow As GridRow In oDS.Rows
                If oRow.Columns.Length > 0 Then
                    Dim nRow As Object() = GetGridRowObject(oRow)
                    If nRow.Length > 6 + miGridOffset Then
                        If nRow(6 + miGridOffset) IsNot Nothing Then
                            Dim netcomTxn As Transaction = DirectCast(nRow(6 + miGridOffset), Transaction)
                            If String.Equals(netcomTxn.TransactionType, "9DC7AD6E-BDAD-4704-A719-4610D665B33A", StringComparison.OrdinalIgnoreCase) Then
                                oConsTranList.Add(netcomTxn.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction)())
                            End If
                        End If
                    End If
                End If
            Next
        End If
        Return oConsTranList
    End Function

    ''' <summary>
    ''' Same scan, keeping only rows whose type key is the one GetAllGiftAndReg handles as
    ''' TeamRaiser registrations.
    ''' </summary>
    Private Function GetAllRegistrations(oDS As TransactionDataSet) As List(Of Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction)
        Dim oConsTranList As New List(Of Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction)
        If oDS IsNot Nothing AndAlso oDS.Rows IsNot Nothing AndAlso oDS.Rows.Length > 0 Then
            For Each oRow As GridRow In oDS.Rows
                If oRow.Columns.Length > 0 Then
                    Dim nRow As Object() = GetGridRowObject(oRow)
                    If nRow.Length > 6 + miGridOffset Then
                        If nRow(6 + miGridOffset) IsNot Nothing Then
                            Dim netcomTxn As Transaction = DirectCast(nRow(6 + miGridOffset), Transaction)
                            If String.Equals(netcomTxn.TransactionType, "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", StringComparison.OrdinalIgnoreCase) Then
                                oConsTranList.Add(netcomTxn.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction)())
                            End If
                        End If
                    End If
                End If
            Next
        End If
        Return oConsTranList
    End Function

    ''' <summary>
    ''' The LINQ Where clause replaces the column-count check used by the other GetAll helpers. Only
    ''' rows of the calendar registration type key are returned.
    ''' </summary>
    Private Function GetAllCallendarRegistrations(transactionData As TransactionDataSet) As List(Of Eltelix.WebServices.Adapter.RE.LO.Data.LOCalendarEventRegistrationTransaction)
        Dim oConsTranList As New List(Of Eltelix.WebServices.Adapter.RE.LO.Data.LOCalendarEventRegistrationTransaction)
        If transactionData IsNot Nothing AndAlso transactionData.Rows IsNot Nothing AndAlso transactionData.Rows.Length > 0 Then
            For Each row As GridRow In (From oRow1 As GridRow In transactionData.Rows Where oRow1.Columns.Length > 0)
                Dim oRow As Object() = GetGridRowObject(row)
                If oRow.Length > 6 + miGridOffset Then
                    If oRow(6 + miGridOffset) IsNot Nothing Then
                        Dim netcomTxn As Transaction = DirectCast(oRow(6 + miGridOffset), Transaction)
                        If String.Equals(netcomTxn.TransactionType, "C35B3AFF-E7F3-4940-9F22-914A61982D6F", StringComparison.OrdinalIgnoreCase) Then
                            oConsTranList.Add(netcomTxn.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.LOCalendarEventRegistrationTransaction)())
                        End If
                    End If
                End If
            Next
        End If
        Return oConsTranList
    End Function

    Private Function GetAllAppeals(oDS As TransactionDataSet) As List(Of ComboBoxItem)
        ' Add the appeals to a dictionary instead of a list so that
        ' duplicate appeals are not added to the list.  The key for 
        ' the dictionary is the appeal ID and the value is the item 
        ' that would otherwise be added to the list
        Dim appealsDictionary As New Dictionary(Of Integer, ComboBoxItem)
        ' Registration fees and extra gifts are included because GetAllGiftAndReg supplies them.
        ' An ID of 0 or less is skipped.
        For Each gtxn As Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction In GetAllGiftAndReg(oDS)
            Try
                If gtxn.Gift.AppealID > 0 AndAlso Not appealsDictionary.ContainsKey(gtxn.Gift.AppealID) Then
                    Dim appealDescription As String = Plugin.CommonCode.Appeal_GetAppealDescription(gtxn.Gift.AppealID, Plugin.CommonCode.APPEAL_UseShortDesc(), 0, 0)
                    ' An ID with a blank description is not stored, so it is looked up again each
                    ' time it appears in a later row.
                    If Not String.IsNullOrWhiteSpace(appealDescription) Then
                        Dim item As New ComboBoxItem(appealDescription, gtxn.Gift.AppealID)
                        appealsDictionary.Add(gtxn.Gift.AppealID, item)
                    End If
                End If
            Catch ex As Exception
            End Try
        Next
        Return appealsDictionary.Values.ToList()
    End Function

    Private Function GetAllFunds(oDS As TransactionDataSet) As List(Of ComboBoxItem)
        ' Fund IDs and designation BackOfficeIDs share one dictionary. A designation whose ID
        ' equals a fund already listed appears only once, under the description looked up first.
        Dim fundDictionary As New Dictionary(Of Integer, ComboBoxItem)
        For Each txn As Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction In GetAllGiftAndReg(oDS)
            Try
                If txn.Gift.FundID > 0 AndAlso Not fundDictionary.ContainsKey(txn.Gift.FundID) Then
                    Dim fundDescription As String = Plugin.CommonCode.Fund_GetFundDescription(txn.Gift.FundID, Plugin.CommonCode.Fund_UseShortDesc(), 0, 0)
                    If Not String.IsNullOrWhiteSpace(fundDescription) Then
                        Dim item As New ComboBoxItem(fundDescription, txn.Gift.FundID)
                        fundDictionary.Add(txn.Gift.FundID, item)
                    End If
                End If
                ' Add designations
                If Not txn.Gift.Designations Is Nothing Then
                    For Each designation As Eltelix.WebServices.Adapter.RE.LO.Data.GiftInformation.DesignationInformation In txn.Gift.Designations
                        ' A designation with BackOfficeID 0 or less is skipped, in the same way as
                        ' a fund ID of 0 or less.
                        If designation.BackOfficeID > 0 AndAlso Not fundDictionary.ContainsKey(designation.BackOfficeID) Then
                            ' Designations are stored as funds
                            Dim designationDescription As String = Plugin.CommonCode.Fund_GetFundDescription(designation.BackOfficeID, Plugin.CommonCode.Fund_UseShortDesc(), 0, 0)
                            If Not String.IsNullOrWhiteSpace(designationDescription) Then
                                Dim designationItem As New ComboBoxItem(designationDescription, designation.BackOfficeID)
                                fundDictionary.Add(designation.BackOfficeID, designationItem)
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        Next
        Return fundDictionary.Values.ToList()
    End Function

    Private Function GetAllEvents(oDS As TransactionDataSet) As List(Of ComboBoxItem)
        ' TeamRaiser and calendar registrations feed the same dictionary keyed by REEventID, so an
        ' event used by both kinds appears once. The ContainsKey check limits name lookups to once
        ' per stored ID.
        Dim eventDictionary As New Dictionary(Of Integer, ComboBoxItem)
        For Each txn As Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction In GetAllRegistrations(oDS)
            Try
                ' Calling GetEventName calls the database ( roundtrip) everytime it is called.
                If txn.REEventID > 0 AndAlso Not eventDictionary.ContainsKey(txn.REEventID) Then
                    Dim eventName As String = GetEventName(txn.REEventID, Plugin)
                    If Not String.IsNullOrWhiteSpace(eventName) Then
                        Dim item As New ComboBoxItem(eventName, txn.REEventID)
                        eventDictionary.Add(txn.REEventID, item)
                    End If
                End If
            Catch ex As Exception
            End Try
        Next

        ' The second loop only adds events the first loop did not store.
        For Each txn As Eltelix.WebServices.Adapter.RE.LO.Data.LOCalendarEventRegistrationTransaction In GetAllCallendarRegistrations(oDS)
            Try
                ' Calling GetEventName calls the database ( roundtrip) everytime it is called.
                If txn.REEventID > 0 AndAlso Not eventDictionary.ContainsKey(txn.REEventID) Then
                    Dim eventName As String = GetEventName(txn.REEventID, Plugin)
                    If Not String.IsNullOrWhiteSpace(eventName) Then
                        Dim item As New ComboBoxItem(eventName, txn.REEventID)
                        eventDictionary.Add(txn.REEventID, item)
                    End If
                End If
            Catch ex As Exception
            End Try
        Next
        Return eventDictionary.Values.ToList()
    End Function

    Private Sub TransactionDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TransactionDataToolStripMenuItem.Click
        ' Shows the current transaction's data object as XML in an editor. On OK with non-empty
        ' text, the text is parsed as the type that matches TransactionType. Only when that parse
        ' succeeds is the object replaced and the transaction saved.
        If Not moCurrentNetComTransaction Is Nothing AndAlso Not moCurrentNetComTransaction.DorrivoTransactionObject Is Nothing Then
            Dim frmNF As New frm_NotepadEditor
            frmNF.Notes = ToXML(moCurrentNetComTransaction.DorrivoTransactionObject)
            If frmNF.ShowDialog() = DialogResult.OK Then
                Dim x As Object = Nothing
                ' Empty text leaves x as Nothing, so nothing is saved.
                If Len(frmNF.Notes) > 0 Then
                    If moCurrentNetComTransaction.TransactionType = "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1" Then
                        x = Eltelix.WebServices.Adapter.RE.LO.Data.XData.ObjectFromXML(GetType(Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction), frmNF.Notes)
                    ElseIf moCurrentNetComTransaction.TransactionType = "C35B3AFF-E7F3-4940-9F22-914A61982D6F" Then
                        x = Eltelix.WebServices.Adapter.RE.LO.Data.XData.ObjectFromXML(GetType(Eltelix.WebServices.Adapter.RE.LO.Data.LOCalendarEventRegistrationTransaction), frmNF.Notes)
                    ElseIf moCurrentNetComTransaction.TransactionType = "9DC7AD6E-BDAD-4704-A719-4610D665B33A" Then
                        x = Eltelix.WebServices.Adapter.RE.LO.Data.XData.ObjectFromXML(GetType(Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction), frmNF.Notes)
                    Else
                        x = Eltelix.WebServices.Adapter.RE.LO.Data.XData.ObjectFromXML(GetType(Eltelix.WebServices.Adapter.RE.LO.Data.ConstituentTransaction), frmNF.Notes)
                    End If
                End If
                ' The object is built again with FromXML, using the same type chosen above, before
                ' Save writes it.
                If Not x Is Nothing Then
                    If moCurrentNetComTransaction.TransactionType = "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1" Then
                        moCurrentNetComTransaction.DorrivoTransactionObject = FromXML(frmNF.Notes, GetType(Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction))
                    ElseIf moCurrentNetComTransaction.TransactionType = "C35B3AFF-E7F3-4940-9F22-914A61982D6F" Then
                        moCurrentNetComTransaction.DorrivoTransactionObject = FromXML(frmNF.Notes, GetType(Eltelix.WebServices.Adapter.RE.LO.Data.LOCalendarEventRegistrationTransaction))
                    ElseIf moCurrentNetComTransaction.TransactionType = "9DC7AD6E-BDAD-4704-A719-4610D665B33A" Then
                        moCurrentNetComTransaction.DorrivoTransactionObject = FromXML(frmNF.Notes, GetType(Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction))
                    Else
                        moCurrentNetComTransaction.DorrivoTransactionObject = FromXML(frmNF.Notes, GetType(Eltelix.WebServices.Adapter.RE.LO.Data.ConstituentTransaction))
                    End If
                    moCurrentNetComTransaction.Save(0, True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a non-modal details form in the given mode. Each of the three menu items below maps to
    ''' one mode.
    ''' </summary>
    Private Sub ShowTransactionsGrid(o As frm_transaction_details.EDetailsMode)
        Dim frm As New frm_transaction_details(Plugin)
        frm.TransactionMode = o
        frm.Show()
    End Sub

    Private Sub AllTransactionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AllTransactionsToolStripMenuItem.Click
        ShowTransactionsGrid(frm_transaction_details.EDetailsMode.AllTransactions)
    End Sub

    Private Sub ClosedTransactionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClosedTransactionsToolStripMenuItem.Click
        ShowTransactionsGrid(frm_transaction_details.EDetailsMode.ProcessedTransactions)
    End Sub

    Private Sub DeletedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeletedToolStripMenuItem.Click
        ShowTransactionsGrid(frm_transaction_details.EDetailsMode.DeletedTransactions)
    End Sub

End Class
