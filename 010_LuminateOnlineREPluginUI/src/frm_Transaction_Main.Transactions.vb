' Drives the transaction screen: it loads transactions of the selected type into grids, opens one
' at a time in an editor panel, and shows a pending-gift panel when a gift has no usable
' constituent record. BuildForm is the full reload path: it clears the panel, sets up filters,
' fetches the data set into moDS, builds the grid columns with SetupGrids and then fills the rows
' with LoadGrids. OpenTransaction and CloseActiveControl pass the open transaction around through
' the shared fields moCurrentNetComTransaction, mbTransactionISCheckedOutToMe,
' moCurrentTransactionEditor and miPreviousSelectedRow. A new transaction is opened only after the
' previous one is closed and checked in, because closing rewrites the previous row in the grid.
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.LO_SCWrap
Imports AxEltelix.PIA.RE7.LO_SCWrap
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports Eltelix.WebServices.Adapter.RE.LO


Partial Public Class frm_Transaction_Main
    Inherits System.Windows.Forms.Form

#Region "Loading And Setting up Screen"
    ''' <summary>
    ''' Rebuilds the whole screen for moTransactionType. The wait cursor is set first and restored
    ''' only at the end, so callers that reload after an error also get it.
    ''' </summary>
    Private Sub BuildForm()
        Cursor = Cursors.WaitCursor

        ConstituentUpdatesToolStripMenuItem.Text = "&Constituent Information"
        ' The menu item switches to the other transaction type, so it is disabled while that type
        ' is already the one shown.
        ConstituentUpdatesToolStripMenuItem.Enabled = Not TypeOf moTransactionType Is ConstituentTransactionType
        ' The leading "&" makes G the mnemonic key. Doubling the inner ampersand keeps it as a
        ' literal character, so the text becomes "&Gifts && Registrations" and shows as "Gifts &
        ' Registrations".
        GiftsToolStripMenuItem.Text = "&" & "Gifts & Registrations".Replace("&", "&&")

        GiftsToolStripMenuItem.Enabled = Not TypeOf moTransactionType Is GiftsAndRegistrationsTransactionType

        ' Image was not loading and this cleared the crosshairs icon causing 
        ' it to look broken when there are no files in datagrid view.
        ' Setting imageindex to -1 now fixes the issue.
        TabPage_All.ImageIndex = -1

        Try 'change the Transaction Options icon
            ' Any failure while loading the icon, such as a missing PNG or a Nothing transaction
            ' type, is swallowed and the old image stays.
            TransactionOptionsToolStripMenuItem.Image = New System.Drawing.Bitmap(My.Application.Info.DirectoryPath & "\Html\" & moTransactionType.ImageFile & ".png")
        Catch ex As Exception
        End Try

        If moTransactionType IsNot Nothing Then

            ' The progress bar is put in the right panel before the data source fills it.
            ClearTransactionPanel(ETransactionWindowMode.ShowProgressBar)

            'determine the selected transaction type
            DetermineTypeOptions()
            Me.MainFilterControl.SetTransactionType(moTransactionType)

            Dim filterParams As New FilterParameters()
            filterParams.StartDate = Me.MainFilterControl.ConstitControl.StartDate
            filterParams.EndDate = Me.MainFilterControl.ConstitControl.EndDate
            filterParams.AllDates = Me.MainFilterControl.ConstitControl.AllDates
            ' The row cap sent with the query is the same NumberOfTxnsToShow that LoadGrids uses
            ' to stop adding rows.
            filterParams.MaxTransactions = Options.NumberOfTxnsToShow
            filterParams.GiftStatus = Me.MainFilterControl.ConstitControl.WithGifts
            filterParams.PasswordUpdate = Me.MainFilterControl.ConstitControl.PasswordUpdate
            filterParams.EventID = Me.MainFilterControl.GiftControl.EventID
            filterParams.FundID = Me.MainFilterControl.GiftControl.FundID
            filterParams.AppealID = Me.MainFilterControl.GiftControl.AppealID
            filterParams.PaymentType = Me.MainFilterControl.GiftControl.PaymentTypes
            filterParams.Online = Me.MainFilterControl.GiftControl.IsOnline
            filterParams.Tribute = Me.MainFilterControl.GiftControl.IsTribute

            Try
                If TypeOf moTransactionType Is GiftsAndRegistrationsTransactionType Then
                    ' A cleanup failure is swallowed so the list still loads.
                    TransactionCleanup.DeleteDuplicateTeamRaiserGift(Me.Plugin)
                ElseIf TypeOf moTransactionType Is ConstituentTransactionType Then
                    TransactionCleanup.DeleteDuplicateConstituentRecord(Me.Plugin)
                End If
            Catch ex As Exception
            End Try


            ' moDS is the data set that later helpers read, including GetTransaction,
            ' Transaction_CheckIn and GetCheckedTransactionIDs for the primary-key and
            ' details-block column positions.
            moDS = moTransactionType.GetTransactionDataSource(Me.Plugin, moTransactionType.Guid, ProgressBar1, filterParams)

            'Making changes for Gift filters
            If TypeOf moTransactionType Is GiftsAndRegistrationsTransactionType Then
                ' The appeal, fund and event filter choices, and the per-kind counts, are taken
                ' from the full fetched data set, not from the rows that pass the filters.
                Me.MainFilterControl.GiftControl.AppealFilterControl.SetAllOptions(GetAllAppeals(moDS))
                Me.MainFilterControl.GiftControl.FundFilterControl.SetAllOptions(GetAllFunds(moDS))
                Me.MainFilterControl.GiftControl.EventFilterControl.SetAllOptions(GetAllEvents(moDS))
                Me.MainFilterControl.GiftControl.Count(GetAllGifts(moDS), GetAllRegistrations(moDS), GetAllCallendarRegistrations(moDS))
            Else
                ' Update constituent has gift filter.
                Me.MainFilterControl.ConstitControl.ConstitHasGiftFilterControl.loadGifts(Me.Plugin)
            End If

            If moDS IsNot Nothing Then
                'load the transaction data into the grid...
                ProgressBar1.Value = 0
                ' The progress maximum equals the fetched row count. LoadGrids steps once per row
                ' it reads, so the bar stops short when the NumberOfTxnsToShow cap ends the loop
                ' early.
                Dim totalGridRows As Integer
                If moDS.Rows IsNot Nothing Then
                    totalGridRows += moDS.Rows.Length
                End If
                ProgressBar1.Maximum = totalGridRows

                CheckBoxSelectAll.Checked = False
                SetupTabs()

                ' Columns must exist before LoadGrids adds rows, so SetupGrids has to run first.
                SetupGrids(moDS)
                LoadGrids(moDS, Me.MainFilterControl)

                ' Tabs are hidden and recounted only after all four grids are filled.
                HideEmptyGrids()
                UpdateTabCounts()
            End If

            Text = moTransactionType.FormTitle
            'ShowNoTransactionsSelected
            ClearTransactionPanel(ETransactionWindowMode.ShowNoTransactionsSelected)

            'set Batch Status Text
            SetBatchStatusText()

            'set Enabled status for buttons
            EnableButtons()

            'set Transaction Count text
            If moDS Is Nothing Then
                ' With no data set the label reads, for example, "Displaying 0 gifts" when Name is
                ' "Gifts".
                lblTxnCount.Text = String.Format("Displaying 0 {0}", moTransactionType.Name.ToLower)
            ElseIf CurrentGrid() IsNot Nothing Then
                ' The count shown comes from the grid of the tab on show, and the total comes from
                ' the transaction type. For example, 25 rows out of 40 gives "Displaying 25 of 40
                ' gifts".
                lblTxnCount.Text = String.Format("Displaying {0} of {1} {2}", CurrentGrid.RowCount.ToString, moTransactionType.GetTransactionCount, moTransactionType.Name.ToLower)
            Else
                lblTxnCount.Text = String.Format("Displaying 0 of {0} {1}", moTransactionType.GetTransactionCount, moTransactionType.Name.ToLower)
            End If
            ' The label is re-anchored after its text changes, because its width depends on that
            ' text.
            PositionTransactionCountLabel()

        End If

        Cursor = Cursors.Default

    End Sub

    Private Sub PositionTransactionCountLabel()
        ' Right-aligns the label with a 10-pixel margin. For example, a 400-pixel panel and a
        ' 120-pixel label give Left = 270.
        lblTxnCount.Left = SplitContainer1.Panel1.Width - lblTxnCount.Width - 10
    End Sub

    ''' <summary>
    ''' Shows the batch number only for types that support batch processing. Len of a Nothing batch
    ''' number is 0, so an unset batch shows "{Next Available}".
    ''' </summary>
    Private Sub SetBatchStatusText()
        If moTransactionType.SupportsBatchProcessing Then
            If Len(msBatchNumber) > 0 Then
                If mbLoadDefaults Then
                    ToolStripStatusLabel1.Text = "Load Defaults from Batch Number: " & msBatchNumber & ""
                Else
                    ToolStripStatusLabel1.Text = "Current Batch Number: " & msBatchNumber & ""
                End If
            Else
                ToolStripStatusLabel1.Text = "Current Batch Number: " & "{Next Available}"
            End If
        Else
            ToolStripStatusLabel1.Text = "Process " & moTransactionType.Name & " from Luminate Online"
        End If
    End Sub

    ''' <summary>
    ''' The grid rows are 1-based, and column miGridOffset holds each row's check box. The loop
    ''' keeps scanning after the first ticked row, and the result stays False when nothing is
    ''' ticked.
    ''' </summary>
    Private Function HasCheckedRows() As Boolean

        Dim iRow As Integer

        If CurrentGrid() IsNot Nothing Then
            For iRow = 1 To CurrentGrid.RowCount
                If CBool(CurrentGrid.getText(iRow, miGridOffset)) Then
                    HasCheckedRows = True
                End If
            Next
        Else
            HasCheckedRows = False
        End If

    End Function

    ''' <summary>
    ''' Looks only at the All grid, whatever tab is on show.
    ''' </summary>
    Private Function GridHasRows() As Boolean
        Return (GridTransactions IsNot Nothing AndAlso GridTransactions.RowCount > 0)
    End Function

    Private Sub EnableButtons()
        ' Menu and button states come from the grid of the tab on show.
        Dim hasRows As Boolean = (CurrentGrid().RowCount > 0)
        Dim bHasSelections As Boolean = hasRows AndAlso HasCheckedRows()
        ' A transaction counts as selected only when miSelectedRow falls within 1 to RowCount of
        ' that grid.
        Dim bHasSelectedTxn As Boolean = hasRows AndAlso miSelectedRow > 0 AndAlso miSelectedRow <= CurrentGrid().RowCount

        TransactionDataToolStripMenuItem.Enabled = bHasSelectedTxn
        ToolStripButton_BulkProcess.Enabled = bHasSelections
        ProcessSelectedTransactionsToolStripMenuItem.Enabled = bHasSelections
        ToolStripButton_RejectSelected.Enabled = bHasSelections
        DeleteSelectedTransactionsToolStripMenuItem.Enabled = bHasSelections

        ToolStripButton_Open.Visible = IsAutomationEnvironment  'Mimicking scripting tree.

        'set the Open/Load Transaction menuItem

        LoadTransactionToolStripMenuItem.Enabled = bHasSelectedTxn

        TransactionOptionsToolStripMenuItem.Enabled = hasRows AndAlso moTransactionType.SupportsBatchProcessing

        ' Filtering stays enabled while filters are active, even when they have emptied the All
        ' grid, so the user can still loosen them.
        Dim hadTransactions As Boolean = GridTransactions.RowCount > 0 OrElse Me.MainFilterControl.GetNumActiveFilters() > 0

        ToolStripButton_Filter.Enabled = hadTransactions
        FiltersToolStripMenuItem.Enabled = hadTransactions
        ' mbSupportsBulkProcessing controls visibility, while bHasSelections above controls
        ' whether these items are enabled.
        If Not mbSupportsBulkProcessing Then
            ProcessSelectedTransactionsToolStripMenuItem.Visible = False
            ToolStripButton_BulkProcess.Visible = False
        Else
            ProcessSelectedTransactionsToolStripMenuItem.Visible = True
            ToolStripButton_BulkProcess.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Gives 0 for a Nothing grid instead of failing.
    ''' </summary>
    Private Function GetTransactionCount(ByVal oGrid As AxGridWrapper) As Integer

        Dim iTxnCount As Integer = 0
        If oGrid IsNot Nothing Then
            iTxnCount = oGrid.RowCount
        End If

        Return iTxnCount
    End Function

    ''' <summary>
    ''' Gives all four grids the same column layout, and suspends redraw while the columns are
    ''' rebuilt.
    ''' </summary>
    Private Sub SetupGrids(ByVal oDS As TransactionDataSet)

        For Each oGrid As AxGridWrapper In New AxGridWrapper() {GridTransactions, GridLinkedTransactions, GridMatchedTransactions, GridUnmatchedTransactions}

            oGrid.SetReDraw = False
            oGrid.Clear(True)

            ' With no column headers, each grid is left cleared and has no columns at all.
            If oDS IsNot Nothing AndAlso oDS.ColumnHeaders IsNot Nothing AndAlso oDS.ColumnHeaders.Length > 0 Then
                'Has Recrods
                'Some grids have Blank columns
                'first colum is always a checkbox
                oGrid.AddColumn("", Nothing, Eltelix.PIA.RE7.LO_SCWrap.sgColTypes.sgColCheck)

                For Each c As GridColumnHeader In oDS.ColumnHeaders
                    ' Headers with an empty name add no column.
                    If Len(c.ColumnName) > 0 Then
                        oGrid.AddColumn(c.ColumnName, Nothing, c.ColumnType)
                    End If
                Next
            End If


            oGrid.AutoAdjustColumnSize = True
            oGrid.SetReDraw = True

        Next

    End Sub

    ''' <summary>
    ''' Sorts each data row into the All grid and, on the constituent page, into one of the Linked,
    ''' Matched or Unmatched grids. Rows that fail the filter control's Passes test are left out.
    ''' </summary>
    Private Sub LoadGrids(ByVal oDS As TransactionDataSet, ByVal filterControl As MainFilterControl)

        GridTransactions.Clear()
        GridLinkedTransactions.Clear()
        GridMatchedTransactions.Clear()
        GridUnmatchedTransactions.Clear()

        If mbOnConstituentPage Then
            filterControl.StartDate()
        End If

        If (oDS IsNot Nothing) AndAlso (oDS.Rows IsNot Nothing) AndAlso (oDS.Rows.Length > 0) Then

            For Each r As GridRow In oDS.Rows
                ' The cap is checked against the All grid. The other three grids only receive rows
                ' that were also added to All, so they can never exceed the cap either.
                If GridTransactions.RowCount >= Options.NumberOfTxnsToShow Then
                    Exit For
                End If

                ' A row with no columns is skipped, but it still advances the progress bar.
                If r.Columns.Length > 0 Then

                    Dim objData As Object() = GetGridRowObject(r)

                    If mbOnConstituentPage Then
                        ' On the constituent page, the Transaction object must sit at index 5 +
                        ' miGridOffset of the row object. The cast fails if anything else is
                        ' there.
                        Dim oTxn As Transaction = CType(objData(5 + miGridOffset), Transaction)

                        '12-10-2013 Moved filtering from datasource(Transaction) to Dorrivo Transaction Object
                        Dim dorrivoTran As ConstituentTransaction
                        dorrivoTran = oTxn.GetDorrivoTransactionObject(Of ConstituentTransaction)()

                        If filterControl.Passes(dorrivoTran) Then
                            AddRowToGrid(objData, GridTransactions, True)

                            ' Column 4 of the raw row holds the link status. Each row that passes
                            ' goes into All and into exactly one of the other three grids, and any
                            ' status other than Linked or AutoMatched counts as unmatched.
                            Select Case CType(r.Columns(4), ConstituentTransactionType.ELinkedStatus)
                                Case ConstituentTransactionType.ELinkedStatus.Linked
                                    AddRowToGrid(objData, GridLinkedTransactions, True)
                                Case ConstituentTransactionType.ELinkedStatus.AutoMatched
                                    AddRowToGrid(objData, GridMatchedTransactions, True)
                                Case Else
                                    AddRowToGrid(objData, GridUnmatchedTransactions, True)
                            End Select
                        End If
                    ElseIf objData.Length > 6 + miGridOffset AndAlso objData(6 + miGridOffset) IsNot Nothing AndAlso objData(6 + miGridOffset).GetType Is GetType(Transaction) Then
                        Dim oTxn As Transaction = CType(objData(6 + miGridOffset), Transaction)


                        ' Select Case True runs the first case whose comparison holds. A type ID
                        ' that matches none of the three cases leaves the row out of every grid.
                        Select Case True
                            Case String.Equals("9DC7AD6E-BDAD-4704-A719-4610D665B33A", oTxn.TransactionType, StringComparison.OrdinalIgnoreCase)
                                Dim giftTran As Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction
                                giftTran = oTxn.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction)()

                                If filterControl.Passes(giftTran) Then
                                    ' The third argument is False only when RecordID is 0 and
                                    ' LuminateID is non-blank. That is the same case in which
                                    ' LoadCurrentTransaction shows the pending-gift panel instead
                                    ' of an editor.
                                    AddRowToGrid(objData, GridTransactions, (oTxn.RecordID <> 0 OrElse String.IsNullOrWhiteSpace(oTxn.LuminateID)))
                                End If


                            Case String.Equals("F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", oTxn.TransactionType, StringComparison.OrdinalIgnoreCase)
                                Dim REGObject As TeamRaiserRegistrationTransaction
                                REGObject = oTxn.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction)()

                                If filterControl.Passes(REGObject) Then
                                    AddRowToGrid(objData, GridTransactions, (oTxn.RecordID <> 0 OrElse String.IsNullOrWhiteSpace(oTxn.LuminateID)))
                                End If
                            Case String.Equals("C35B3AFF-E7F3-4940-9F22-914A61982D6F", oTxn.TransactionType, StringComparison.OrdinalIgnoreCase)
                                Dim REGObject As LOCalendarEventRegistrationTransaction
                                REGObject = oTxn.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.LOCalendarEventRegistrationTransaction)()

                                If filterControl.Passes(REGObject) Then
                                    AddRowToGrid(objData, GridTransactions, (oTxn.RecordID <> 0 OrElse String.IsNullOrWhiteSpace(oTxn.LuminateID)))
                                End If

                        End Select
                    Else
                        ' Rows with no Transaction at the expected index are added without any
                        ' filtering.
                        AddRowToGrid(objData, GridTransactions, True)
                    End If


                End If

                ' Steps once per data row read, whether or not the row was added.
                ProgressBar1.PerformStep()

            Next
        End If


        UpdateTabCounts()
        SetTransactionCountLabel()

        CheckBoxSelectAll.Checked = False

        ' The Filter button turns bold while any filter is active.
        If Me.MainFilterControl.GetNumActiveFilters() = 0 Then
            ToolStripButton_Filter.Font = New System.Drawing.Font(Me.ToolStripButton_Filter.Font, FontStyle.Regular)
        Else
            ToolStripButton_Filter.Font = New System.Drawing.Font(Me.ToolStripButton_Filter.Font, FontStyle.Bold)
        End If

    End Sub
#End Region

#Region "Loading Transaction"


    ''' <summary>
    ''' Checks the transaction back in only if this form checked it out. It then refreshes the
    ''' details block of the previously opened row, in the grid of the tab on show.
    ''' </summary>
    Private Sub Transaction_CheckIn()
        If moCurrentNetComTransaction IsNot Nothing AndAlso mbTransactionISCheckedOutToMe Then
            moCurrentNetComTransaction.CheckIn()
        End If

        ' miPreviousSelectedRow must still be a valid 1-based row of the current grid. Otherwise
        ' the row is left alone.
        If miPreviousSelectedRow > 0 AndAlso miPreviousSelectedRow <= CurrentGrid().RowCount Then

            If moCurrentNetComTransaction Is Nothing Then
                ' When no transaction is held, one is rebuilt from the row's primary key so the
                ' details block can still be written.
                moCurrentNetComTransaction = GetTransaction(Plugin, moTransactionType, CurrentGrid(), miPreviousSelectedRow)
            End If

            'check it in all the time if we're reading in rather than loading therefore don't need concurrency checkouts
            Dim sDetailsBlock As String = BuiltinTransactionType.BuildTransactionDetailsBlock(Me.Plugin, moCurrentNetComTransaction)

            ' The details block goes in the column just past the data columns,
            ' ColumnHeaders.Length + miGridOffset. The first data column is then un-bolded, which
            ' undoes OpenTransaction's bold.
            CurrentGrid().setText(miPreviousSelectedRow, moDS.ColumnHeaders.Length + miGridOffset, sDetailsBlock)
            CurrentGrid().SetFontBold(miPreviousSelectedRow, 1 + miGridOffset, False)

        End If
        ' Both fields are cleared last because the steps above still read them.
        moCurrentNetComTransaction = Nothing
        mbTransactionISCheckedOutToMe = False
    End Sub

    ''' <summary>
    ''' A transaction that is already processed or deleted raises an exception that names the user,
    ''' and OpenTransaction's handler catches it. A failed CheckOut leaves
    ''' mbTransactionISCheckedOutToMe False, so the editor opens read-only.
    ''' </summary>
    Private Sub Transaction_CheckOut()
        If moCurrentNetComTransaction IsNot Nothing Then
            'Check Locked ?
            If moCurrentNetComTransaction.ProcessedDate <> #12:00:00 AM# Then
                Throw New Exception("Transaction has already been processed by " & Plugin.CommonCode.Users_GetUserName(moCurrentNetComTransaction.ProcessedUserID))
            ElseIf moCurrentNetComTransaction.IsDeleted Then
                Throw New Exception("Transaction has already been deleted by " & Plugin.CommonCode.Users_GetUserName(moCurrentNetComTransaction.CheckedOutUserID))
            Else
                'get the next available transaction
                If moCurrentNetComTransaction.CheckOut(False) Then
                    mbTransactionISCheckedOutToMe = True
                End If
            End If

        End If
    End Sub

    Private Function GetTransaction(ByVal txnPlugin As Plugin, ByVal transType As BuiltinTransactionType, ByVal grid As AxGridWrapper, ByVal row As Integer) As Transaction
        ' Reads the transaction ID from the row's primary-key column, shifted by miGridOffset.
        ' CInt fails if the cell is not numeric.
        Dim iTxnID As Integer = CInt(grid.getText(row, moDS.GridRowLocation_PrimaryKey + miGridOffset))
        Dim oTxn As Transaction = New Transaction(txnPlugin, moTransactionType, iTxnID)
        Return oTxn
    End Function

    ''' <summary>
    ''' Opens the transaction on a given grid row. transactionLoading stays True for the whole call
    ''' and is reset on every exit, including the early return when the user cancels the discard
    ''' warning.
    ''' </summary>
    Private Sub OpenTransaction(ByVal iSelectedGridRow As Integer, ByVal oGrid As AxGridWrapper)

        transactionLoading = True

        If Not CloseActiveControl(True, True) Then
            transactionLoading = False
            Exit Sub
        End If

        ClearTransactionPanel(ETransactionWindowMode.ShowWaitMessage)

        Try
            ' Row 0 or a negative row means no selection. The panel then shows the no-selection
            ' label and no editor is kept.
            If iSelectedGridRow > 0 Then
                Cursor = Cursors.WaitCursor

                ' The steps run in order: the row is selected, the transaction is built from it
                ' and checked out, and only then is it loaded into the editor.
                oGrid.selectRow(iSelectedGridRow, sgSelRowActions.sgClearSelectedCheck, True, True)

                moCurrentNetComTransaction = GetTransaction(Plugin, moTransactionType, oGrid, iSelectedGridRow)

                Transaction_CheckOut()

                ' On False, the pending-gift panel is on show instead, so the row is not marked as
                ' open.
                If LoadCurrentTransaction() Then

                    'check it in all the time if we're reading in rather than loading therefore don't need concurrency checkouts
                    Dim sDetailsBlock As String = BuiltinTransactionType.BuildTransactionDetailsBlock(Me.Plugin, moCurrentNetComTransaction)

                    oGrid.setText(iSelectedGridRow, moDS.ColumnHeaders.Length + miGridOffset, sDetailsBlock)
                    ' Bolds the first data column to mark the open row. Transaction_CheckIn
                    ' un-bolds it later.
                    oGrid.SetFontBold(iSelectedGridRow, 1 + miGridOffset, True)
                End If
            Else
                ClearTransactionPanel(ETransactionWindowMode.ShowNoTransactionsSelected)
                moCurrentTransactionEditor = Nothing
            End If
        Catch ex As Exception
            ' On any failure the error is reported, the editor's handlers are removed and the
            ' editor is disposed. BuildForm then reloads the whole screen.
            Plugin.HandleException(ex, Plugin.SessionContext.MsgBoxCaption, False)

            ClearTransactionPanel(ETransactionWindowMode.ShowNoTransactionsSelected)
            If moCurrentTransactionEditor IsNot Nothing Then
                If TypeOf moCurrentTransactionEditor Is IPluginTransactionProcessor Then
                    Dim oFailedForm As IPluginTransactionProcessor = DirectCast(moCurrentTransactionEditor, IPluginTransactionProcessor)
                    RemoveHandler oFailedForm.TransactionDeletedChanged, AddressOf TransactionDeletedChanged
                    RemoveHandler oFailedForm.TransactionProcessChanged, AddressOf TransactionProcessChanged
                    RemoveHandler oFailedForm.ControlClosing, AddressOf ActiveControlClosing
                    RemoveHandler oFailedForm.ReloadControl, AddressOf ReloadActiveControl
                End If
                moCurrentTransactionEditor.Dispose()
            End If
            moCurrentTransactionEditor = Nothing

            BuildForm()
        End Try

        Cursor = Cursors.Default
        ' Saved even after a failure or a cancelled pending panel, so the next check-in rewrites
        ' this row.
        miPreviousSelectedRow = iSelectedGridRow
        transactionLoading = False
    End Sub

    ''' <summary>
    ''' Fills the right panel with the pending-gift message and buttons. Each control is centred
    ''' horizontally as panel width / 2 - control width / 2. For example, a 600-pixel panel and the
    ''' 75-pixel title give 262.5, which CInt rounds to 262.
    ''' </summary>
    Private Sub ShowPendingGiftPanel(ByVal luminateID As String)

        ClearTransactionPanel(frm_Transaction_Main.ETransactionWindowMode.ShowNone)

        Dim label As New Label
        With label
            .Text = "Pending Gift"
            .Font = New Font(.Font, FontStyle.Bold Or FontStyle.Italic)
            .Width = 75
            ' The title sits 20 pixels plus its own height above the vertical middle. The text
            ' sits just above the middle and the view button at the middle. The red help and the
            ' two extra buttons follow at +80, +130 and +170.
            .Location = New Point(CInt((SplitContainer1.Panel2.Width / 2) - (.Width / 2)), CInt((SplitContainer1.Panel2.Height / 2) - 20 - .Height))
        End With
        SplitContainer1.Panel2.Controls.Add(label)

        Dim label1 As New Label
        With label1
            .Text = "This gift was given by a constituent that does not yet exist in The Raiser's Edge."
            .Width = 400
            .AutoSize = True
            .TextAlign = ContentAlignment.MiddleCenter
            .Location = New Point(CInt((SplitContainer1.Panel2.Width / 2) - (.Width / 2)), CInt((SplitContainer1.Panel2.Height / 2) - (.Height)))
        End With
        SplitContainer1.Panel2.Controls.Add(label1)

        Dim btnViewConstituent As New Button
        With btnViewConstituent
            .Text = "View the unprocessed constituent"
            .Width = 175
            .AutoSize = True
            .TextAlign = ContentAlignment.MiddleCenter
            .Location = New Point(CInt((SplitContainer1.Panel2.Width / 2) - (.Width / 2)), CInt(SplitContainer1.Panel2.Height / 2))
            AddHandler .Click, AddressOf SwitchToConstit
        End With
        SplitContainer1.Panel2.Controls.Add(btnViewConstituent)

        ' Or does not short-circuit, so IsConstituent always queries the database. The find and
        ' remove options appear when no pending constituent update carries this LuminateID, or
        ' when the linked record failed to load.
        If Not IsConstituent(luminateID) Or isDeletedPendingConstituent Then
            Dim label2 As New Label
            With label2
                .Text = "To manually locate the constituent and link the gift, click Find constituent. If you " & vbNewLine & "fail to locate the constituent, you can return to this page and remove the gift by " & vbNewLine & "clicking Remove pending gift."
                .Width = 400
                .AutoSize = True
                .TextAlign = ContentAlignment.MiddleCenter
                .Location = New Point(CInt((SplitContainer1.Panel2.Width / 2) - (.Width / 2)), CInt(SplitContainer1.Panel2.Height / 2 + 80))
                .ForeColor = Color.Red
            End With
            SplitContainer1.Panel2.Controls.Add(label2)

            Dim btnFindConstituent As New Button
            With btnFindConstituent
                .Text = "Find constituent"
                .Width = 125
                .AutoSize = True
                .TextAlign = ContentAlignment.MiddleCenter
                .Location = New Point(CInt((SplitContainer1.Panel2.Width / 2) - (.Width / 2)), CInt(SplitContainer1.Panel2.Height / 2 + 130))
                .BackColor = Color.DarkGray
                AddHandler .Click, AddressOf FindConstituent
            End With
            SplitContainer1.Panel2.Controls.Add(btnFindConstituent)

            Dim btnRemoveGift As New Button
            With btnRemoveGift
                .Text = "Remove pending gift"
                .Width = 125
                .AutoSize = True
                .TextAlign = ContentAlignment.MiddleCenter
                .Location = New Point(CInt((SplitContainer1.Panel2.Width / 2) - (.Width / 2)), CInt(SplitContainer1.Panel2.Height / 2 + 170))
                .BackColor = Color.DarkGray
                AddHandler .Click, AddressOf RemoveGift
            End With
            SplitContainer1.Panel2.Controls.Add(btnRemoveGift)
        End If

        Me.Focus()
    End Sub


    ''' <summary>
    ''' Returns False when the pending-gift panel is shown instead of an editor, and True when an
    ''' editor is added to the panel. It throws when the type's processor form is not an
    ''' IPluginTransactionProcessor.
    ''' </summary>
    Private Function LoadCurrentTransaction() As Boolean

        ' Reset so that a flag left from a previous transaction cannot add the find and remove
        ' buttons to this one.
        isDeletedPendingConstituent = False

        ' The first case covers a transaction with no RE record, one of the three readable gift or
        ' registration objects, and a non-blank LuminateID. The donor is then not yet in the
        ' database, so the panel replaces the editor.
        If moCurrentNetComTransaction IsNot Nothing AndAlso moCurrentNetComTransaction.RecordID = 0 Then
            'If it is is Online gift or TR Gift or TeamRaiserRegistration
            If (GiftsAndRegistrationsTransactionType.IsGiftTransaction(moCurrentNetComTransaction.TransactionType) AndAlso moCurrentNetComTransaction.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction)() IsNot Nothing) _
                    OrElse (String.Equals(moCurrentNetComTransaction.TransactionType, "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", StringComparison.OrdinalIgnoreCase) AndAlso moCurrentNetComTransaction.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction)() IsNot Nothing) _
                    OrElse (String.Equals(moCurrentNetComTransaction.TransactionType, "C35B3AFF-E7F3-4940-9F22-914A61982D6F", StringComparison.OrdinalIgnoreCase) AndAlso moCurrentNetComTransaction.GetDorrivoTransactionObject(Of Eltelix.WebServices.Adapter.RE.LO.Data.LOCalendarEventRegistrationTransaction)() IsNot Nothing) Then

                If Not String.IsNullOrWhiteSpace(moCurrentNetComTransaction.LuminateID) Then
                    ShowPendingGiftPanel(moCurrentNetComTransaction.LuminateID)
                    Return False
                End If
            End If
        End If

        ' The second case covers a transaction that points at a record that cannot be loaded.
        ' IsConstituentDeleted sets isDeletedPendingConstituent, so the panel also offers find and
        ' remove.
        If moCurrentNetComTransaction IsNot Nothing _
            AndAlso moCurrentNetComTransaction.RecordID > 0 _
            AndAlso IsConstituentDeleted(moCurrentNetComTransaction.RecordID) Then
            ShowPendingGiftPanel(moCurrentNetComTransaction.LuminateID)
            Return False
        End If

        ' The editor is created by reflection from the type's processor form type, and CType to
        ' UserControl fails for any other kind of type.
        moCurrentTransactionEditor = CType(Activator.CreateInstance(moTransactionType.PluginTransactionProcessorForm), System.Windows.Forms.UserControl)

        If moCurrentTransactionEditor IsNot Nothing AndAlso TypeOf moCurrentTransactionEditor Is IPluginTransactionProcessor Then
            Dim oForm As IPluginTransactionProcessor = DirectCast(moCurrentTransactionEditor, IPluginTransactionProcessor)

            If TypeOf moCurrentTransactionEditor Is IPluginBatchTransactionProcessor Then
                ' Batch number and load-defaults are passed before LoadForm so the editor can use
                ' them while loading.
                Dim oBatchForm As IPluginBatchTransactionProcessor = CType(moCurrentTransactionEditor, IPluginBatchTransactionProcessor)
                oBatchForm.BatchNumber = msBatchNumber
                oBatchForm.LoadDefaults = mbLoadDefaults

            End If
            ' Handlers are attached before LoadForm, so events the editor raises while loading
            ' already reach this form.
            AddHandler oForm.TransactionDeletedChanged, AddressOf TransactionDeletedChanged
            AddHandler oForm.TransactionProcessChanged, AddressOf TransactionProcessChanged

            AddHandler oForm.ControlClosing, AddressOf ActiveControlClosing
            AddHandler oForm.ReloadControl, AddressOf ReloadActiveControl

            oForm.Plugin = Plugin
            oForm.TransactionType = moTransactionType
            oForm.Transaction = moCurrentNetComTransaction
            oForm.IsFirstClassTransaction = True
            ' A failed or skipped checkout makes the editor read-only.
            oForm.TransactionIsReadonly = Not mbTransactionISCheckedOutToMe
            Cursor = Cursors.Default
            moCurrentTransactionEditor.Dock = System.Windows.Forms.DockStyle.Fill
            oForm.LoadForm()
            ' Removes the wait message only after LoadForm, so it stays visible during loading.
            ClearTransactionPanel(ETransactionWindowMode.ShowNone)

            SplitContainer1.Panel2.Controls.Add(moCurrentTransactionEditor)
            ' An editor that completed and closed itself while loading (nothing to update) leaves
            ' no row to mark.
            Return moCurrentTransactionEditor IsNot Nothing
        Else
            Throw New Exception("The transaction form is invalid.")
        End If

    End Function

    ''' <summary>
    ''' Any exception from loading the record counts as deleted. The result is also kept in
    ''' isDeletedPendingConstituent, which ShowPendingGiftPanel reads.
    ''' </summary>
    Private Function IsConstituentDeleted(ByVal recordID As Integer) As Boolean
        isDeletedPendingConstituent = False
        Dim oRecord As New CRecord()
        oRecord.Init(Plugin.SessionContext)

        Try
            oRecord.Load(recordID, True)
        Catch e As Exception
            isDeletedPendingConstituent = True
        End Try

        Return isDeletedPendingConstituent
    End Function

    ''' <summary>
    ''' Removes every control from the right panel, including an editor, without disposing it;
    ''' callers dispose the editor themselves. It then shows the placeholder for the given mode, and
    ''' ShowNone leaves the panel empty.
    ''' </summary>
    Private Sub ClearTransactionPanel(ByVal e As frm_Transaction_Main.ETransactionWindowMode)

        SplitContainer1.Panel2.Controls.Clear()
        ProgressBar1.Value = 0

        Select Case e
            Case ETransactionWindowMode.ShowNoTransactionsSelected
                SplitContainer1.Panel2.Controls.Add(LabelNoTransactions)
            Case ETransactionWindowMode.ShowWaitMessage
                SplitContainer1.Panel2.Controls.Add(Label_PleaseWait)
            Case ETransactionWindowMode.ShowProgressBar
                SplitContainer1.Panel2.Controls.Add(ProgressBar1)
            Case ETransactionWindowMode.ShowNone

            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Handles the editor's ControlClosing event by closing with the discard warning and check-in.
    ''' </summary>
    Private Sub ActiveControlClosing(ByVal UpdateProperties As Boolean)
        CloseActiveControl(True, True)
    End Sub

    ''' <summary>
    ''' Closes the open editor and, by default, checks its transaction in. It returns False only
    ''' when the user cancels the discard warning, and then nothing has been changed.
    ''' </summary>
    Private Function CloseActiveControl(Optional ByVal showWarning As Boolean = True, Optional ByVal checkInTransaction As Boolean = True) As Boolean
        Dim message As String = "Navigating to a new record before processing will discard any updates that have been made."

        ' The warning appears only for user-modified transactions of the type ID named here.
        ' AndAlso makes sure the message box opens only after every other test holds.
        If showWarning AndAlso (moCurrentNetComTransaction IsNot Nothing AndAlso String.Equals(moCurrentNetComTransaction.TransactionType, "DCEAFCC7-0290-488e-A194-953DE66D6AAB", StringComparison.OrdinalIgnoreCase) AndAlso moCurrentNetComTransaction.UserModified AndAlso MessageBox.Show(message, Plugin.SessionContext.MsgBoxCaption, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.Cancel) Then
            Return False
        End If

        If moCurrentTransactionEditor IsNot Nothing AndAlso TypeOf moCurrentTransactionEditor Is IPluginTransactionProcessor Then
            Dim oForm As IPluginTransactionProcessor = DirectCast(moCurrentTransactionEditor, IPluginTransactionProcessor)
            ' ReleaseForm runs before check-in and disposal, while the editor still holds its
            ' transaction.
            oForm.ReleaseForm()
        End If

        If checkInTransaction Then
            Transaction_CheckIn()
        End If

        If moCurrentTransactionEditor IsNot Nothing Then
            moCurrentTransactionEditor.Dispose()
        End If
        moCurrentTransactionEditor = Nothing
        ClearTransactionPanel(ETransactionWindowMode.ShowNoTransactionsSelected)

        Return True
    End Function

    ''' <summary>
    ''' Rebuilds the editor for the same transaction without checking it in, so the checkout and the
    ''' read-only state carry over. UserModified is cleared first so the reloaded editor starts
    ''' unmodified.
    ''' </summary>
    Private Sub ReloadActiveControl()
        moCurrentNetComTransaction.UserModified = False
        If moCurrentTransactionEditor IsNot Nothing AndAlso TypeOf moCurrentTransactionEditor Is IPluginTransactionProcessor Then
            Dim oForm As IPluginTransactionProcessor = DirectCast(moCurrentTransactionEditor, IPluginTransactionProcessor)
            oForm.ReleaseForm()
        End If
        If moCurrentTransactionEditor IsNot Nothing Then
            moCurrentTransactionEditor.Dispose()
        End If
        moCurrentTransactionEditor = Nothing
        ClearTransactionPanel(ETransactionWindowMode.ShowNoTransactionsSelected)
        If mbOnConstituentPage Then
            UpdateTransactionGrid()
        Else
            LoadCurrentTransaction()
        End If
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>
    ''' The grid of the tab on show. Nothing once the grids are freed.
    ''' </summary>
    Private Function CurrentGrid() As AxGridWrapper
        ' Any tab other than Linked, Matched or Unmatched maps to the All grid.
        If TabControl1.SelectedTab Is TabPage_Linked Then
            Return GridLinkedTransactions
        ElseIf TabControl1.SelectedTab Is TabPage_Matched Then
            Return GridMatchedTransactions
        ElseIf TabControl1.SelectedTab Is TabPage_Unmatched Then
            Return GridUnmatchedTransactions
        End If
        Return GridTransactions
    End Function

    ''' <summary>
    ''' Kept separate so EnableButtons sees the row before it is opened.
    ''' </summary>
    Private Sub SetSelectedRow(ByVal iRow As Integer)
        miSelectedRow = iRow
    End Sub

    ''' <summary>
    ''' Checks or clears the row check box of every row of the grid.
    ''' </summary>
    Private Sub SelectAll(ByVal bSelect As Boolean, ByVal grid As AxGridWrapper)
        If grid Is Nothing Then Exit Sub
        For iRow As Integer = 1 To grid.RowCount
            ' CInt(True) is -1 and CInt(False) is 0. HasCheckedRows reads the check cell back
            ' through CBool, so -1 counts as ticked.
            grid.setText(iRow, miGridOffset, CInt(bSelect))
        Next
    End Sub

    ''' <summary>
    ''' Loads the transactions of the given IDs, from startIndex on, into transactions.
    ''' </summary>
    Private Sub GetTransactions(ByVal startIndex As Integer, ByVal transactions As List(Of Transaction), ByVal ids As List(Of Integer))
        ' Appends to the given list without clearing it. A startIndex at or past ids.Count adds
        ' nothing.
        For i As Integer = startIndex To ids.Count - 1
            transactions.Add(New Transaction(Plugin, moTransactionType, ids(i)))
        Next
    End Sub

    ''' <summary>
    ''' IDs of the rows whose check box is ticked in the grid.
    ''' </summary>
    Private Function GetCheckedTransactionIDs(ByVal grid As AxGridWrapper) As List(Of Integer)
        Dim ids As New List(Of Integer)
        For iRow As Integer = 1 To grid.RowCount
            ' Uses the same check column and primary-key column as HasCheckedRows and
            ' GetTransaction.
            If CBool(grid.getText(iRow, miGridOffset)) Then
                ids.Add(CInt(grid.getText(iRow, moDS.GridRowLocation_PrimaryKey + miGridOffset)))
            End If
        Next
        Return ids
    End Function

    ''' <summary>
    ''' Reloads the lists. Nothing is reloaded when the user keeps the open transaction.
    ''' </summary>
    Private Sub RefreshForm()
        ' BuildForm fetches everything again from the data source.
        If CloseActiveControl(True, True) Then
            BuildForm()
        End If
    End Sub

    ''' <summary>
    ''' The editor rejected its transaction.
    ''' </summary>
    Private Sub TransactionDeletedChanged(ByVal bMarkDeleted As Boolean, ByVal bClose As Boolean)
        ' A failed delete is reported but does not stop the close below.
        Try
            If bMarkDeleted AndAlso moCurrentNetComTransaction IsNot Nothing Then
                moCurrentNetComTransaction.Delete()
            End If
        Catch ex As Exception
            Plugin.HandleException(ex, Plugin.SessionContext.MsgBoxCaption, False)
        End Try
        If bClose Then
            ' The first close skips the warning and checks in. RefreshForm's own close then finds
            ' no open transaction, so its warning cannot appear.
            CloseActiveControl(False, True)
            RefreshForm()
        End If
    End Sub

    ''' <summary>
    ''' The editor completed its transaction.
    ''' </summary>
    Private Sub TransactionProcessChanged(ByVal bMarkAsProcessed As Boolean, ByVal bClose As Boolean)
        ' There is no handler here, so a failure in MarkProcessed goes back to the editor that
        ' raised the event.
        If bMarkAsProcessed AndAlso moCurrentNetComTransaction IsNot Nothing Then
            moCurrentNetComTransaction.MarkProcessed()
        End If
        If bClose Then
            CloseActiveControl(False, True)
            RefreshForm()
        End If
    End Sub

    ''' <summary>
    ''' ID of the unprocessed constituent transaction that carries this LuminateID, 0 if none.
    ''' </summary>
    Private Function GetPendingConstituentTransactionID(ByVal luminateID As String) As Integer
        ' The connection is opened before the try block and closed in Finally, so a failed query
        ' still closes it.
        Dim obj As New REDataBaseAccess(Plugin.SessionContext)
        obj.OpenConnection(REDataBaseAccess.EConnectionType.User)
        Try
            Dim oCmd As System.Data.SqlClient.SqlCommand = obj.CreateSqlCommand("SELECT ID FROM " & obj.Schema & ".LuminateTransaction WHERE LuminateID = @LuminateID AND TransactionType = @TransactionType AND IsDeleted = 0 AND ProcessedDate IS NULL")
            ' Parameters keep the LuminateID out of the SQL text, and a Nothing ID is sent as an
            ' empty string.
            oCmd.Parameters.AddWithValue("@LuminateID", If(luminateID, String.Empty))
            oCmd.Parameters.AddWithValue("@TransactionType", "DCEAFCC7-0290-488e-A194-953DE66D6AAB")
            Dim oID As Object = oCmd.ExecuteScalar()
            ' ExecuteScalar gives Nothing when no row matches and DBNull for a null ID, and both
            ' give 0. When several rows match, the first row's ID is used.
            If oID Is Nothing OrElse IsDBNull(oID) Then Return 0
            Return CInt(oID)
        Finally
            obj.CloseConnection()
        End Try
    End Function

    ''' <summary>
    ''' True only when an unprocessed, undeleted pending transaction with this LuminateID has an ID
    ''' greater than 0.
    ''' </summary>
    Private Function IsConstituent(ByVal luminateID As String) As Boolean
        Return GetPendingConstituentTransactionID(luminateID) > 0
    End Function

    ''' <summary>
    ''' Pending gift panel: opens the constituent update that brings the gift's donor.
    ''' </summary>
    Private Sub SwitchToConstit(ByVal sender As Object, ByVal e As EventArgs)
        ' The ID is looked up first, because CloseActiveControl clears moCurrentNetComTransaction.
        Dim iConstitTxnID As Integer = GetPendingConstituentTransactionID(moCurrentNetComTransaction.LuminateID)
        If Not CloseActiveControl(False, True) Then Exit Sub
        ' Switches the screen to the transaction type with this ID and selects the All tab, so
        ' that GridTransactions is the grid BuildForm reloads and the loop searches.
        TransactionType = CType(Plugin.mTransactionMain.TransactionTypes.Item("DCEAFCC7-0290-488e-A194-953DE66D6AAB"), BuiltinTransactionType)
        TabControl1.SelectTab(TabPage_All)
        BuildForm()
        ' Opens the first row whose primary key matches. If the ID is 0 or the row is not among
        ' those shown, nothing opens.
        For iRow As Integer = 1 To GridTransactions.RowCount
            If CInt(GridTransactions.getText(iRow, moDS.GridRowLocation_PrimaryKey + miGridOffset)) = iConstitTxnID Then
                SetSelectedRow(iRow)
                OpenTransaction(iRow, GridTransactions)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Pending gift panel: links the gift to a constituent found in the database.
    ''' </summary>
    Private Sub FindConstituent(ByVal sender As Object, ByVal e As EventArgs)
        ' Any failure, including a data object of another shape, is reported rather than thrown.
        Try
            ' The gift itself, or a registration's fee.
            Dim oGift As Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction = CType(moCurrentNetComTransaction.DorrivoUnprocessedTransactionObject, Eltelix.WebServices.Adapter.RE.LO.Data.UnprocessedDonationOrReg).Data
            moGiftInformation = oGift.Gift
            mOriginInfo = oGift.Origin
            ' The donor data from the gift becomes a constituent data provider, together with the
            ' encryption key from the session, for the profile editor.
            Constituent = New ConstituentDataProvider(ConstituentHelper.CreateConstitDataFromDonorData(Plugin, oGift.Donor), New CyneVik.RELOEncryption().GetEncryptionKey(Plugin.SessionContext))

            Using frm As New frm_ProfileEditor
                frm.Plugin = Plugin
                frm.TransactionType = moTransactionType
                frm.DataProvider = Constituent
                frm.ConstituentCodeID = oGift.Donor.ConstituentCodeID
                frm.ShowDialog()
                ' The transaction is changed only when the dialog updated properties and the user
                ' explicitly linked a record.
                If frm.UpdateProperties AndAlso frm.ExplicitlyLinked Then
                    Constituent = frm.DataProvider
                    ' Linked by hand, so the gift now goes with that record.
                    moCurrentNetComTransaction.RecordID = ConstituentID
                    moCurrentNetComTransaction.LuminateID = Nothing
                    ' The saved RecordID is no longer 0 and LuminateID is cleared, so reopening
                    ' the row below loads the editor instead of this panel.
                    moCurrentNetComTransaction.Save()
                    ' OpenTransaction first closes and checks in the current transaction, then
                    ' loads the same row again.
                    OpenTransaction(miPreviousSelectedRow, CurrentGrid())
                End If
            End Using
        Catch ex As Exception
            Plugin.HandleException(ex, Plugin.SessionContext.MsgBoxCaption, False)
        End Try
    End Sub

    ''' <summary>
    ''' Pending gift panel: rejects the gift whose donor cannot be found.
    ''' </summary>
    Private Sub RemoveGift(ByVal sender As Object, ByVal e As EventArgs)
        ' Nothing happens unless the user answers Yes.
        If MsgBox("Are you sure you wish to remove this pending gift?", MsgBoxStyle.YesNo, Plugin.SessionContext.MsgBoxCaption) = MsgBoxResult.Yes Then
            RemoveThisGiftByID(moCurrentNetComTransaction.ID, moCurrentNetComTransaction.LuminateID, moCurrentNetComTransaction.TransactionType)
            ' Closes without a second warning and checks in, then reloads the list.
            CloseActiveControl(False, True)
            RefreshForm()
        End If
    End Sub

#End Region

End Class
