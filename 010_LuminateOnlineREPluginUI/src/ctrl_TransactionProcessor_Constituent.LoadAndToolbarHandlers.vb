Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports Eltelix.PIA.RE7.LO_SCWrap
Imports AxEltelix.PIA.RE7.LO_SCWrap
Imports RalsaTec
Imports LuminateOnlineREPluginUI.CyneVik

Partial Public Class ctrl_TransactionProcessor_Constituent
    Inherits System.Windows.Forms.UserControl
    Implements IBBMoveServer
    Implements IPluginTransactionProcessor
    Implements ISupportsResolveAndContinue

#Region "Public Properties"
    Private Property ConstituentID() As Integer
        Get
            If Not Me.DataProvider Is Nothing Then
                ' Val returns 0 for an empty or non-numeric field, so 0 here means the transaction
                ' is not linked to a stored record. The same 0 is returned when no DataProvider
                ' exists yet.
                Return Val(Me.DataProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId, 0, Nothing, ""))
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            ' Unlike the getter, this requires DataProvider to be set.
            Me.DataProvider.SetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId, value, "", Nothing)
        End Set
    End Property

    Public Property Constituent() As CRecord
        Get
            Dim bGetConstituent As Boolean = False
            'We will only load the CRecord into profile mode, if it's not already loaded
            If moCurrentConstit Is Nothing Then
                bGetConstituent = True
            ElseIf Not CType(moCurrentConstit, IBBDataObject).Initialized Then
                'If we have an object and the IBBDataObject.Initialized is false, we need to rebuild it
                'An error has occured with the CRecord
                moCurrentConstit.CloseDown()
                ' The broken record is closed down before the reference is dropped, and then a
                ' fresh one is loaded below.
                moCurrentConstit = Nothing
                bGetConstituent = True
            End If

            If bGetConstituent Then
                'If we are in a new constituent transaction for process, try and load/create a db record
                'If we are in a web portal update/change address transaction, only load if requested
                'we need to check if the current constituent is initialized (not null)
                If IsFirstClassTransaction Then
                    ' Only first-class transactions load or create a record on first read. For
                    ' other transaction types Constituent stays Nothing until it is set
                    ' explicitly, and Nothing is what switches the screen into search mode.
                    moCurrentConstit = Me.ConstituentHelper.GetOrCreateConstituent(Me.DataProvider, Not Me.AutoMatched, Nothing)
                End If
            End If

            Return moCurrentConstit
        End Get
        Set(ByVal value As CRecord)
            ' The setter stores the value as given. The Initialized check runs again on the next
            ' read.
            moCurrentConstit = value
        End Set
    End Property

    Public Property OldConstitData() As ConstitData
        Get
            Return _OldConstitData
        End Get
        Set(ByVal value As ConstitData)
            _OldConstitData = value
        End Set
    End Property

    Private Property HideMainObjectGrids() As Boolean
        Get
            If Me.Transaction IsNot Nothing AndAlso Me.Transaction.DorrivoTransactionObject IsNot Nothing Then
                ' Without a transaction object this reports False and the setter does nothing, so
                ' both are safe to call before loading.
                Return Me.ConstituentTransaction.IgnorePrimaryConstituentObjects
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If Me.Transaction IsNot Nothing AndAlso Me.Transaction.DorrivoTransactionObject IsNot Nothing Then
                Me.ConstituentTransaction.IgnorePrimaryConstituentObjects = value
            End If
        End Set
    End Property

    Private ReadOnly Property ConstituentTransaction() As ConstituentTransaction
        Get
            ' DirectCast throws if DorrivoTransactionObject is not a ConstituentTransaction.
            ' Callers test it for Nothing first.
            Return DirectCast(Me.Transaction.DorrivoTransactionObject, ConstituentTransaction)
        End Get
    End Property
#End Region

#Region "Load Initial Transaction Functions"
    Public Sub LoadForm() Implements IPluginTransactionProcessor.LoadForm
        'The auto complete button gets pressed automatically from code sometimes. It won't
        'register as a button press but we need to set this flag here just to be safe.
        mbAutoCompleteTransaction = False

        Dim bLoadLayout As Boolean

        Try
            Cursor.Current = Cursors.WaitCursor

            If Me.ToolStripActive Then Me.RenderToolStrip()

            Me.SuspendLayout()

            If Me.ToolStripActive Then Me.ToolStripStatusLabel1.Text = Me.DEFAULT_STATUS_BAR_TEXT

            If Me.TransactionType IsNot Nothing Then
                'Get the constituent information
                If Me.Transaction IsNot Nothing Then
                    If Me.Transaction.DorrivoTransactionObject IsNot Nothing Then
                        With Me.ConstituentTransaction
                            'Setup the database transaction
                            Dim strEncryptionKey As String = New RELOEncryption().GetEncryptionKey(Me.Plugin.SessionContext)

                            ' The spouse and business flags are copied onto the new provider
                            ' before the original-data snapshot and the system ID are read from
                            ' it.
                            Me.DataProvider = New ConstituentDataProvider(.Data, strEncryptionKey)
                            Me.DataProvider.RemoveSpouse = .DeleteSpouse
                            Me.DataProvider.AddNewSpouse = .DifferentSpouse
                            Me.DataProvider.RemovePrimaryBusiness = .DeletePrimaryBusiness

                            'Store a copy of the original values for use later
                            .OriginalData = CType(FromXML(.Data.ToXML(Nothing), GetType(ConstitData)), ConstitData)

                            'Also set up a data provider with a copy of the constituent before changes were applied for use in the profile
                            Me.PreProfileUpdateDataProvider = New ConstituentDataProvider(.OriginalData, strEncryptionKey)

                            ' The ID is written back through Val, so the system-ID field ends up
                            ' holding its numeric form. For example, text that Val cannot read
                            ' becomes 0.
                            Me.ConstituentID = Val(Me.DataProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId, 0, Nothing, ""))
                        End With
                    Else
                        ' This and the exception below are caught at the end of LoadForm, which
                        ' cancels and closes the control rather than leaving it half built.
                        Throw New Exception("There was an error loading the constituent.")
                    End If
                End If

                'Setup the CMetaRecord that will let us tap into the various objects
                Me.CMetaRecord = New Eltelix.PIA.RE7.ConstitData.CRecord
                ' CMetaRecord has to be initialised with the session before any grid or processing
                ' code uses it.
                Me.CMetaRecord.Init(Me.Plugin.SessionContext)

                'This object is used mostly for a list to be passed into the processing screens and for a dataprovider to establish
                'if a secondary address is billing or not
                Me.OldConstitData = CloneConstitData(Me.DataProvider.ConstituentData)

                'Add handlers
                AddRemoveControlHandlers(False)

                If Me.ToolStripActive Then AddRemoveToolStripItemHandlers(False)

                Me.BuildForm(Not Me.IsBulkProcessing, True)

                bLoadLayout = True
            Else
                Throw New Exception("There was an error loading the constituent.")
            End If
        Catch ex As Exception
            ' The cancel result is set before the exception is reported and ControlClosing is
            ' raised, so it is already in place when listeners handle the close.
            Me.ResolveAndContinueDialogResult = TransactionProcessor.EResolveAndContinueDialogResult.FormCancel

            Me.Plugin.HandleException(ex, Me.Plugin.SessionContext.MsgBoxCaption, Me.IsBulkProcessing)
            RaiseEvent ControlClosing(False)
        Finally
            Cursor.Current = Cursors.Default

            ' Busy is cleared in Finally so that a failed load does not leave the plugin marked
            ' busy.
            Me.Plugin.Busy(False, "")

            'Mark the form as having completed the loading process
            mbFormLoaded = True

            ' ResumeLayout pairs with the SuspendLayout above, but only once BuildForm has been
            ' reached. A failed load closes the control instead.
            If bLoadLayout Then Me.ResumeLayout()
        End Try
    End Sub

    Private Sub EnableToolStrips()
        If Me.ToolStripActive Then
            If Me.IsFirstClassTransaction Then
                'Setup the toolstrip
                Me.ToolStrip_Profile.Visible = True
                Me.ToolStrip_Search.Visible = False
                Me.ToolStrip_Update.Visible = False

                For Each btn As ToolStripItem In Me.ToolStrip_Profile.Items
                    ' On a read-only transaction every profile button is disabled except Close.
                    btn.Enabled = (Not Me.TransactionIsReadonly OrElse btn Is Me.ToolStripButton_Profile_Close)
                Next

                ' The ID check comes first, so an unlinked transaction (ID 0) never reaches the
                ' IsConstituent lookup.
                If Me.ConstituentID > 0 AndAlso Me.Plugin.CommonCode.IsConstituent(Me.ConstituentID) Then
                    'Turn off menu options that don't make sense
                    If Me.AutoMatched Then
                        Me.ToolStripMenuItem_Profile_Find.Enabled = True
                        Me.ToolStripMenuItem_Profile_Unlink.Enabled = False
                    Else
                        Me.ToolStripMenuItem_Profile_Find.Enabled = False
                        Me.ToolStripMenuItem_Profile_Unlink.Enabled = True
                        ' In the auto-matched branch CreateNewAndProcess keeps the value the loop
                        ' above gave it. It is turned off only for a manually linked record.
                        Me.ToolStripMenuItem_Profile_CreateNewAndProcess.Enabled = False
                    End If

                    Me.ToolStripMenuItem_Profile_OpenConstit.Enabled = True
                Else
                    Me.ToolStripMenuItem_Profile_OpenConstit.Enabled = False
                    Me.ToolStripMenuItem_Profile_Find.Enabled = True
                    Me.ToolStripMenuItem_Profile_Unlink.Enabled = False
                    Me.ToolStripMenuItem_Profile_CreateNewAndProcess.Enabled = True
                End If
            Else
                If Me.Constituent Is Nothing Then
                    Me.ToolStrip_Profile.Visible = False
                    Me.ToolStrip_Search.Visible = True
                    Me.ToolStrip_Update.Visible = False

                    ' Both items test the same transaction-type GUID, compared case-insensitively,
                    ' so exactly one of them is ever visible.
                    Me.ToolStripDropDownButton_Search_LinkConstit.Visible = (Not String.Equals(Me.TransactionType.Guid, "DCEAFCC7-0290-488e-A194-953DE66D6AAB", StringComparison.OrdinalIgnoreCase))
                    Me.ToolStripButton_LinkSelected.Visible = (String.Equals(Me.TransactionType.Guid, "DCEAFCC7-0290-488e-A194-953DE66D6AAB", StringComparison.OrdinalIgnoreCase))
                Else
                    Me.ToolStrip_Profile.Visible = False
                    Me.ToolStrip_Search.Visible = False
                    Me.ToolStrip_Update.Visible = True
                End If
            End If
        End If
    End Sub

#End Region

#Region "Load Screen Functions"
    Private Sub BuildGrids()
        'This function sets all of the window objects controls
        'when we either load or cancel
        'This includes the Radio buttons, checkboxes and grids

        'Set up the grids
        SetupGrid(grd_BioBefore, False)
        SetupGrid(grd_Address, True)
        SetupGrid(grd_Attributes, False)
        SetupGrid(grd_PrimBus, True)
        SetupGrid(grd_Spouse, False)

        'Add columns to the matching grid
        SetupMatchingGrid()

        'Load the grids
        LoadGrids()

        FormatGrid(grd_BioBefore)
        FormatGrid(grd_Address)
        FormatGrid(grd_Attributes)
        FormatGrid(grd_PrimBus)
        FormatGrid(grd_Spouse)

        'Add the gridmovelist events
        AddRemoveGridHandlers(False)
    End Sub

    Private Sub SetupGrid(ByVal g As AxGridWrapper, ByVal bAddSharedGrid As Boolean)
        ' Redraw is off while the columns are rebuilt and turned back on at the end.
        g.SetReDraw = False
        g.Clear(True)

        g.AddColumn("Process?", 25, sgColTypes.sgCheck)
        g.AddColumn("Field", 65, sgColTypes.sgMoveText)
        g.AddColumn("New Value", 0, sgColTypes.sgMoveLText)
        g.AddColumn("Raiser's Edge Value", 0, sgColTypes.sgMoveText)

        g.AddColumn("Action", 0, sgColTypes.sgMoveText)
        g.AddColumn("Search Field", 0, sgColTypes.sgCheck)

        g.AdjustLastColumnToFitGrid()

        If Me.TransactionIsReadonly Then
            ' On a read-only transaction, column 3 is fully locked so its values cannot be edited.
            g.SetColumnLockStatus(3, lockStatuses.sgFullLock)
        Else
            g.SetColumnLockStatus(3, lockStatuses.sgLockNone)
        End If

        g.SetReDraw = True
    End Sub

    Private Sub FormatGrid(ByVal oGrid As AxGridWrapper)
        Dim bAddSharedGrid As Boolean = True

        With oGrid
            .SetReDraw = False
            'Hide columns.

            'If we are creating a first class transaction, we want to hide the update action column
            If IsFirstClassTransaction Then
                .ColVisible(6) = False
            Else
                'If we aren't doing a first class updating, meaning we are creating a new constituent in RE from LO data, show/hide the action widget
                'We need to show the "Action" and "Action Value" fields if they open up the "Search for an existing Constituent"
                'We need to hide the "Action" and "Action Value" fields if they choose the "Create new from incoming data"

                'This sub automatically does a lot of work for us when we hide or show the control, but it would save processing time
                'if we could show the checkbox column only if the existing constituent tool strip button was clicked
                If Me.Constituent Is Nothing Then
                    'We are searching for an existing constituent, we don't need the action widget
                    .ColVisible(4) = False
                    .ColVisible(1) = False
                    ' The select-all checkbox is hidden only in search mode, where no rows are
                    ' meant to be processed.
                    bAddSharedGrid = False
                    .ColVisible(5) = False
                Else
                    .ColVisible(6) = False
                End If
            End If

            Me.ToggleSelectAllCheckBoxVisibility(bAddSharedGrid)

            If .RowCount > 0 AndAlso Not IsFirstClassTransaction Then
                Dim lCell As Integer = 0
                Dim lSearchField As ConstituentDataProvider.EConstituentFieldsDorrivo

                ' Rows are numbered from 1. An empty search-field cell reads as 0 through Val and
                ' is passed on as that field value.
                For lCell = 1 To .RowCount
                    'Get the search field value from the bio grid and then check if that field has a search config window defined for it
                    lSearchField = Val(.getText(lCell, 7))

                    If Not DorrivoSearch.GetIsSearchField(lSearchField, Me.TransactionType) Then
                        'If the field doesn't have a search configured for it, hide the action field and lock the field in the bio work set grid.
                        'We cannot alter the record in any way when searching, only when creating or updating.
                        .CellType(lCell, 6) = sgColTypes.sgMoveText
                        ' The cell becomes plain text before it is locked, so no checkbox is shown
                        ' for a field that cannot be searched.
                        .SetCellLockStatus(lCell, 6, lockStatuses.sgFullLock)
                    End If
                Next
            End If

            'Make sure the column is always locked
            .SetColumnLockStatus(2, lockStatuses.sgFullLock)
            ' These locks are reapplied on every format pass, after the per-cell changes above.
            .SetColumnLockStatus(4, lockStatuses.sgFullLock)
            .SetColumnLockStatus(5, lockStatuses.sgFullLock)

            .SetReDraw = True
        End With
    End Sub

    Private Sub LoadGrids()
        'Bio Grid
        Try
            ' Each grid loads in its own Try, so a failure in one still lets the rest load. The
            ' Finally check hides the tab even when loading threw partway, leaving the grid empty.
            With Me.grd_BioBefore
                .Clear()

                'Load the grid
                If Not Me.HideMainObjectGrids Then
                    'we need to load the grid here
                    LoadBioGrid()
                End If

                'If we found no changes at all, hide the Biographical tab all together
                If .RowCount < 1 Then Me.HideTabPage(TabPageBio)
            End With
            ValidateGrid(grd_BioBefore)
        Catch ex As Exception
            MsgBox("There was an error loading the Biographical Information." & vbNewLine & _
                   "The error reported was: " & ex.Message, MsgBoxStyle.OkOnly, Me.Plugin.SessionContext.MsgBoxCaption)
        Finally
            ' This check repeats the one inside the Try so that it still runs after an exception.
            If grd_BioBefore.RowCount <= 0 Then Me.HideTabPage(TabPageBio)
        End Try

        'Spouse Grid
        Try
            With Me.grd_Spouse
                .Clear()

                'Load the grid
                Me.LoadSpouseGrid()

                'If we found no changes at all, hide the Spouse tab all together
                If .RowCount < 1 Then Me.HideTabPage(Me.TabPageSpouse)
            End With
            ValidateGrid(grd_Spouse)
        Catch ex As Exception
            MsgBox("There was an error loading the Spouse Information." & vbNewLine & _
                   "The error reported was: " & ex.Message, MsgBoxStyle.OkOnly, Me.Plugin.SessionContext.MsgBoxCaption)
        Finally
            If grd_Spouse.RowCount < 1 Then Me.HideTabPage(Me.TabPageSpouse)
        End Try

        'Address Grid
        Try
            With Me.grd_Address
                .Clear()

                'Load the grid
                If Not Me.HideMainObjectGrids And Not Me.IsBillingAddress Then
                    'we need to load the grid here
                    Me.LoadAddressGrid()
                End If

                'If we found no changes at all, hide the pref address tab all together
                If .RowCount < 1 Then Me.HideTabPage(TabPagePrefAddress)
            End With
            ValidateGrid(grd_Address)
        Catch ex As Exception
            MsgBox("There was an error loading the Address Information." & vbNewLine & _
                   "The error reported was: " & ex.Message, MsgBoxStyle.OkOnly, Me.Plugin.SessionContext.MsgBoxCaption)
        Finally
            If grd_Address.RowCount < 1 Then Me.HideTabPage(TabPagePrefAddress)
        End Try

        'Load the Primary Business grid
        Try
            With Me.grd_PrimBus
                .Clear()

                'Load the grid
                Me.LoadPrimaryBusinessGrid()

                'Change some default values
                If .RowCount = 0 Then
                    ' With no business rows, the new-business options are disabled together with
                    ' hiding the tab.
                    Me.chk_MakeNewPrimBus.Enabled = False

                    Me.opt_AddNewPrimBus.Enabled = False
                    Me.opt_MakePrimBus.Enabled = False
                    Me.HideTabPage(Me.TabPagePriBusiness)
                End If
            End With
            Me.ValidateGrid(grd_PrimBus)
        Catch ex As Exception
            MsgBox("There was an error loading the Business Information." & vbNewLine & _
                   "The error reported was: " & ex.Message, MsgBoxStyle.OkOnly, Me.Plugin.SessionContext.MsgBoxCaption)
        Finally
            If grd_PrimBus.RowCount < 1 Then Me.HideTabPage(Me.TabPagePriBusiness)
        End Try

        'Load the Attributes grid
        Try
            With Me.grd_Attributes
                .Clear()

                'Load the grid
                If Not Me.HideMainObjectGrids Then
                    Dim oNewAttributes() As AttributeData = Nothing
                    Dim oOldAttributes() As AttributeData = Nothing
                    Dim oREAttributes As IBBAttributesAPI = Nothing

                    If Me.PreProfileUpdateDataProvider IsNot Nothing Then oOldAttributes = Me.PreProfileUpdateDataProvider.GetConstituentAttributes()
                    If Me.DataProvider IsNot Nothing Then oNewAttributes = Me.DataProvider.GetConstituentAttributes()
                    ' Reading Constituent here can load or create the record for a first-class
                    ' transaction. Any of the three sources may stay Nothing and is passed on that
                    ' way.
                    If Me.Constituent IsNot Nothing Then oREAttributes = Me.Constituent.Attributes

                    Dim oAttributeServer As New MIVOTRAAttributeServer(Me.Plugin.AttributeTypeServer, oNewAttributes, oOldAttributes, oREAttributes)
                    Me.LoadAttributesInGrid(Me.grd_Attributes, oAttributeServer)
                    ' The attribute server is only needed to fill the grid, so it is disposed
                    ' straight after loading.
                    oAttributeServer.Dispose()
                    oAttributeServer = Nothing
                End If

                'If we found no changes at all, hide the attributes tab all together
                If .RowCount < 1 Then Me.HideTabPage(Me.TabPageAttributes)
            End With
            Me.ValidateGrid(grd_Attributes)
        Catch ex As Exception
            MsgBox("There was an error loading the Attribute Information." & vbNewLine & _
                   "The error reported was: " & ex.Message, MsgBoxStyle.OkOnly, Me.Plugin.SessionContext.MsgBoxCaption)
        Finally
            If grd_Attributes.RowCount < 1 Then Me.HideTabPage(TabPageAttributes)
        End Try
    End Sub

    Private Sub SetupMatchingGrid()
        With Me.Grid_Matching
            .Clear(True)

            .AddColumn("Name", 200, sgColTypes.sgMoveText)
            .AddColumn("Address", 100, sgColTypes.sgLocation)

            .AdjustLastColumnToFitGrid()
        End With
    End Sub

    Private Sub FreeGrids()
        ' Handlers are removed before the grids are disposed, so no grid event fires on a freed
        ' control.
        AddRemoveGridHandlers(True)

        FreeGrid(Me.Grid_Matching, Nothing)
        Me.Grid_Matching = Nothing

        FreeGrid(Me.grd_PrimBus, Me.TabPagePriBusiness)
        Me.grd_PrimBus = Nothing

        FreeGrid(Me.grd_BioBefore, Me.TabPageBio)
        Me.grd_BioBefore = Nothing

        FreeGrid(Me.grd_Address, Me.TabPagePrefAddress)
        Me.grd_Address = Nothing

        FreeGrid(Me.grd_Spouse, Me.TabPageSpouse)
        Me.grd_Spouse = Nothing

        FreeGrid(Me.grd_Attributes, Me.TabPageAttributes)
        Me.grd_Attributes = Nothing
    End Sub

    Private Sub FreeGrid(ByVal oGrid As AxGridWrapper, ByVal tp As TabPage)
        ' Errors while clearing or detaching are swallowed, so Dispose in the Finally always runs.
        Try
            oGrid.Clear()

            If Not tp Is Nothing Then
                tp.Controls.Remove(oGrid)
            End If
        Catch
        Finally
            oGrid.Dispose()
        End Try
    End Sub
#End Region

#Region "Toolstrip and Menu Events"

    Private Sub ToolStripMenuItem_DoNotMarkCompleted_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' A failed save rebuilds the form so it shows the current state again.
        If Not Me.Save(EProcessingOptions.All, True) Then BuildForm(False, True)
    End Sub

    Private Sub ToolStripMenuItem_MarkCompleted_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.CompleteTransaction(EProcessingOptions.All, False) Then BuildForm(False, True)
    End Sub

    Private Sub ToolStripButton_Profile_Complete_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.TabPageMain.Focus()

        If Not Me.CompleteTransaction(EProcessingOptions.All, False) Then BuildForm(False, True)
    End Sub

    Private Sub ToolStripButton_Profile_CompleteAndOpen_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lngConstitID As Integer

        Me.TabPageMain.Focus()

        If Not Me.CompleteTransaction(EProcessingOptions.All, False) Then
            BuildForm(False, True)

            Return
        End If

        ' The ID is read after completion, so it reflects any change completion made to the
        ' system-ID field.
        lngConstitID = Me.ConstituentID

        If lngConstitID > 0 Then
            Dim ConstitHelper As New ConstituentHelper(Me.Plugin)

            ConstitHelper.OpenConstituent(lngConstitID, False)
        End If
    End Sub

    Private Sub ToolStripMenuItem_Profile_OpenConstit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Cursor.Current = Cursors.WaitCursor

        ' ReadOnlyMode is cleared before opening so the record can be edited. The form is rebuilt
        ' afterwards because the record may have changed.
        Me.Constituent.ReadOnlyMode = False

        Me.ConstituentHelper.OpenConstituent(Me.Constituent, True, True)
        Me.BuildForm(False, True)

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub ToolStripButton_Profile_DeleteTran_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If MsgBox("Are you sure you wish to reject this constituent update?", MsgBoxStyle.YesNo, Me.Plugin.SessionContext.MsgBoxCaption) = MsgBoxResult.Yes Then
            'Set the transaction to be deleted by the processor
            Me.DeleteTransaction = True

            RaiseEvent TransactionDeletedChanged(True, True)
        End If
    End Sub

    Private Sub ToolStripMenuItem_Profile_Find_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.ShowFindConstituent()
    End Sub

    Private Sub ToolStripMenuItem_Profile_Unlink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.UnlinkConstituent()
    End Sub

    Private Sub ToolStripMenuItem_Profile_CreateNewAndProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The link is cleared in this order: the ID, the record ID and the version are reset and
        ' saved first, then the spouse, business and cached record objects are closed. With the ID
        ' at 0 and moCurrentConstit cleared, the next read of Constituent calls
        ' GetOrCreateConstituent again.
        Me.ConstituentID = 0
        Me.Transaction.RecordID = 0
        Me.Transaction.OriginalRecordLuminateVersion = 0
        Me.Transaction.Save(0, True)

        If Not Me.moSpouse Is Nothing Then Me.moSpouse.CloseDown()

        Me.moSpouse = Nothing

        If Not Me.mPrimaryOrg Is Nothing Then Me.mPrimaryOrg.CloseDown()

        Me.mPrimaryOrg = Nothing

        Me.moCurrentConstit.CloseDown()
        Me.moCurrentConstit = Nothing

        ' This is reset so the next load treats the record as not matched automatically.
        Me.AutoMatched = False

        Me.BuildForm(False, False)

        ' Completion runs only after BuildForm has rebuilt the grids against the cleared link.
        Me.ToolStripButton_Profile_Complete_ButtonClick(sender, e)
    End Sub

    Private Sub ToolStripButton_Profile_Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.ResolveAndContinueDialogResult = TransactionProcessor.EResolveAndContinueDialogResult.FormCancel

        If Me.DataProvider.TransactionIsDirty Then
            RaiseEvent ControlClosing(True)
        Else
            RaiseEvent ControlClosing(False)
        End If
    End Sub

    ''' <summary>
    ''' -1 is passed in place of a grid row number.
    ''' </summary>
    Private Sub ToolStripMenuItem_Search_LinkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Link a new constituent created in Raiser's Edge from the Luminate Online data
        Me.MatchConstituent(-1)
    End Sub

    Private Sub ToolStripMenuItem_LinkSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'We need to make sure that a row is selected
        If Me.miMatchGridCurrentRow > 0 Then
            ' Matching-grid rows start at 1, and 0 means nothing is selected.
            Me.MatchConstituent(Me.miMatchGridCurrentRow)
        Else
            'Throw an error
            MsgBox("Please select a constituent from the list and try again.", MsgBoxStyle.OkOnly, Me.Plugin.SessionContext.MsgBoxCaption)
        End If
    End Sub

    Private Sub ToolStripButton_Search_OpenConstit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Cursor.Current = Cursors.WaitCursor
        'If there is a selected row, open the record and bring it up in profile mode
        If Me.miMatchGridCurrentRow > 0 Then
            ' The text in column 3 of the selected row is parsed with Val and passed as the record
            ' ID.
            Me.ConstituentHelper.OpenConstituent(CInt(Val(Me.Grid_Matching.getText(Me.miMatchGridCurrentRow, 3))), True)
        Else
            'Throw an error
            MsgBox("Please select a constituent from the list and try again.", MsgBoxStyle.OkOnly, Me.Plugin.SessionContext.MsgBoxCaption)
        End If
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub ToolStripButton_Search_ClearCriteria_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.ClearSearchCriteria()
    End Sub

    Private Sub ToolStripButton_Search_Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.ResolveAndContinueDialogResult = TransactionProcessor.EResolveAndContinueDialogResult.FormCancel

        RaiseEvent ControlClosing(True)
    End Sub

    Private Sub ToolStripButton_Update_SaveClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If TypeOf Me.ActiveControl Is AxGridWrapper Then
            CType(Me.ActiveControl, AxGridWrapper).Focus()
        End If

        If Not Me.CompleteTransaction(EProcessingOptions.All, False) Then
            BuildForm(False, True)

            Return
        End If

        ' The complete result is set only after CompleteTransaction succeeds. On failure the form
        ' is rebuilt and stays open.
        Me.ResolveAndContinueDialogResult = TransactionProcessor.EResolveAndContinueDialogResult.FormComplete

        RaiseEvent ControlClosing(True)
    End Sub

    Private Sub ToolStripButton_Update_OpenConstit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim bConstituentIsNull As Boolean

        Cursor.Current = Cursors.WaitCursor

        'We will need to reload the constituent object
        bConstituentIsNull = (Not Me.Constituent Is Nothing)

        Me.Constituent.ReadOnlyMode = False

        ' When a record was loaded before opening, it is fetched again through
        ' GetOrCreateConstituent after OpenConstituent returns. This replaces the reference the
        ' grids are rebuilt from.
        Me.ConstituentHelper.OpenConstituent(Constituent, False, True)

        'Get a pointer to the new created object
        If bConstituentIsNull Then Me.Constituent = Me.ConstituentHelper.GetOrCreateConstituent(Me.DataProvider, Not Me.AutoMatched, Nothing)

        Me.BuildForm(False, True)

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub ToolStripButton_Update_Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim intOption As MsgBoxResult

        Me.ResolveAndContinueDialogResult = TransactionProcessor.EResolveAndContinueDialogResult.FormCancel

        If Me.DataProvider.TransactionIsDirty Then
            intOption = MsgBox(TRANSACTION_DIRTY_ALERT, MsgBoxStyle.YesNoCancel, Me.Plugin.SessionContext.MsgBoxCaption)

            ' Cancel keeps the form open, Yes closes with the current provider, and No restores
            ' the provider first.
            Select Case intOption
                Case MsgBoxResult.Cancel
                    'Do Nothing
                Case MsgBoxResult.Yes
                    RaiseEvent ControlClosing(True)
                Case MsgBoxResult.No
                    'Restore the data provider
                    Dim strEncryptionKey As String = New RELOEncryption().GetEncryptionKey(Me.Plugin.SessionContext)

                    ' Choosing No rebuilds the provider from the snapshot cloned in LoadForm,
                    ' which drops the edits made on this screen before closing. Cancel leaves the
                    ' form open with nothing changed.
                    Me.DataProvider = New ConstituentDataProvider(Me.OldConstitData, strEncryptionKey)

                    RaiseEvent ControlClosing(True)
            End Select
        Else
            RaiseEvent ControlClosing(False)
        End If
    End Sub

#End Region

End Class
