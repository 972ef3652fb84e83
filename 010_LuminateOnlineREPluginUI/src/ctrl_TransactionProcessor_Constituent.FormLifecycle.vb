' Drives the life of a constituent transaction control, from building its tabbed review form to
' releasing it. BuildForm resets the tab pages and attempts an automatic match. Whether
' Constituent is then set decides between the matching search panel and the address and business
' option panels; grids are filled next, and the form closes itself or reports when there is
' nothing to update. Spouse lazily loads the spouse record into moSpouse, which LoadSpouseGrid
' reads and DoRemoveSpouse saves, closes and clears. ReleaseForm detaches handlers, closes held
' data objects and disposes tab pages, and it returns at once after a completed release.
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData

Partial Public Class ctrl_TransactionProcessor_Constituent
    Inherits System.Windows.Forms.UserControl
    Implements IBBMoveServer
    Implements IPluginTransactionProcessor
    Implements ISupportsResolveAndContinue


    ''' <summary>
    ''' Shown only when a constituent match exists, and enabled only when the transaction is not
    ''' read-only.
    ''' </summary>
    Private WithEvents PanelPrimaryAddressOptions As System.Windows.Forms.Panel
    ''' <summary>
    ''' One of the five pages that ResetForm re-adds in a fixed order on every build.
    ''' </summary>
    Private WithEvents TabPageSpouse As AxHostTabPage
    ''' <summary>
    ''' Filled by LoadSpouseGrid, and shares its selection, click, focus and checkbox handlers with
    ''' the other process grids.
    ''' </summary>
    Private WithEvents grd_Spouse As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper


    ''' <summary>
    ''' Every handler is removed before any is added, so repeated calls leave each event with
    ''' exactly one subscription. With RemoveOnly set to True, the method only detaches. Removing a
    ''' delegate that was never attached does nothing in VB.
    ''' </summary>
    Private Sub AddRemoveGridHandlers(Optional RemoveOnly As Boolean = False)
        RemoveHandler Grid_Matching.DoubleClickEvent, AddressOf Grid_Matching_DoubleClickEvent
        RemoveHandler Grid_Matching.SelChanged, AddressOf Grid_Matching_SelChanged
        RemoveHandler Grid_Matching.CellClick, AddressOf Grid_Matching_CellClick
        RemoveHandler grd_BioBefore.SelChanged, AddressOf ProcessGrid_SelChanged
        RemoveHandler grd_Address.SelChanged, AddressOf ProcessGrid_SelChanged
        RemoveHandler grd_PrimBus.SelChanged, AddressOf ProcessGrid_SelChanged
        RemoveHandler grd_Spouse.SelChanged, AddressOf ProcessGrid_SelChanged
        RemoveHandler grd_Attributes.SelChanged, AddressOf ProcessGrid_SelChanged
        RemoveHandler grd_BioBefore.CellClick, AddressOf GridCellClick
        RemoveHandler grd_Address.CellClick, AddressOf GridCellClick
        RemoveHandler grd_PrimBus.CellClick, AddressOf GridCellClick
        RemoveHandler grd_Spouse.CellClick, AddressOf GridCellClick
        RemoveHandler grd_Attributes.CellClick, AddressOf GridCellClick
        RemoveHandler grd_BioBefore.CellLostFocus, AddressOf GridCellLostFocus
        RemoveHandler grd_Address.CellLostFocus, AddressOf GridCellLostFocus
        RemoveHandler grd_PrimBus.CellLostFocus, AddressOf GridCellLostFocus
        RemoveHandler grd_Spouse.CellLostFocus, AddressOf GridCellLostFocus
        RemoveHandler grd_Attributes.CellLostFocus, AddressOf GridCellLostFocus
        RemoveHandler grd_BioBefore.CheckBoxClick, AddressOf GridCellCheckBoxClick
        RemoveHandler grd_Address.CheckBoxClick, AddressOf GridCellCheckBoxClick
        RemoveHandler grd_PrimBus.CheckBoxClick, AddressOf GridCellCheckBoxClick
        RemoveHandler grd_Spouse.CheckBoxClick, AddressOf GridCellCheckBoxClick
        RemoveHandler grd_Attributes.CheckBoxClick, AddressOf GridCellCheckBoxClick

        ' The five process grids share one handler per event type, so the handlers must tell the
        ' grids apart through their sender.
        If Not RemoveOnly Then
            AddHandler Grid_Matching.DoubleClickEvent, AddressOf Grid_Matching_DoubleClickEvent
            AddHandler Grid_Matching.SelChanged, AddressOf Grid_Matching_SelChanged
            AddHandler Grid_Matching.CellClick, AddressOf Grid_Matching_CellClick
            AddHandler grd_BioBefore.SelChanged, AddressOf ProcessGrid_SelChanged
            AddHandler grd_Address.SelChanged, AddressOf ProcessGrid_SelChanged
            AddHandler grd_PrimBus.SelChanged, AddressOf ProcessGrid_SelChanged
            AddHandler grd_Spouse.SelChanged, AddressOf ProcessGrid_SelChanged
            AddHandler grd_Attributes.SelChanged, AddressOf ProcessGrid_SelChanged
            AddHandler grd_BioBefore.CellClick, AddressOf GridCellClick
            AddHandler grd_Address.CellClick, AddressOf GridCellClick
            AddHandler grd_PrimBus.CellClick, AddressOf GridCellClick
            AddHandler grd_Spouse.CellClick, AddressOf GridCellClick
            AddHandler grd_Attributes.CellClick, AddressOf GridCellClick
            AddHandler grd_BioBefore.CellLostFocus, AddressOf GridCellLostFocus
            AddHandler grd_Address.CellLostFocus, AddressOf GridCellLostFocus
            AddHandler grd_PrimBus.CellLostFocus, AddressOf GridCellLostFocus
            AddHandler grd_Spouse.CellLostFocus, AddressOf GridCellLostFocus
            AddHandler grd_Attributes.CellLostFocus, AddressOf GridCellLostFocus
            AddHandler grd_BioBefore.CheckBoxClick, AddressOf GridCellCheckBoxClick
            AddHandler grd_Address.CheckBoxClick, AddressOf GridCellCheckBoxClick
            AddHandler grd_PrimBus.CheckBoxClick, AddressOf GridCellCheckBoxClick
            AddHandler grd_Spouse.CheckBoxClick, AddressOf GridCellCheckBoxClick
            AddHandler grd_Attributes.CheckBoxClick, AddressOf GridCellCheckBoxClick
        End If
    End Sub

#Region "Localization"

    ''' <summary>
    ''' Runs from BuildForm only when the built form has updates. The English text is passed to
    ''' BBString for the session's translation.
    ''' </summary>
    Private Sub LocalizeForm()
        chk_PrimBus_UpdateName.Text = Plugin.StringLocalizer.BBString("Update shared organization name")
        chk_MakeNewPrimBus.Text = Plugin.StringLocalizer.BBString("Make this new organization the primary business")
        opt_AddNewPrimBus.Text = Plugin.StringLocalizer.BBString("Add the downloaded information as a new organization relationship for this constituent")
    End Sub

#End Region

#Region "Disposal"

    ''' <summary>
    ''' The call to CloseDown is late bound, so any object exposing CloseDown can be passed.
    ''' Exceptions are swallowed so that one failing object does not stop ReleaseForm from closing
    ''' the rest.
    ''' </summary>
    Private Sub CloseDown(o As Object)

        Try
            If o IsNot Nothing Then
                o.CloseDown()
            End If
        Catch ex As Exception
        Finally
            ' Because o is passed ByVal, assigning Nothing clears only this local copy of the
            ' reference.
            o = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Handlers are detached before data objects and grids are torn down, so grid events cannot
    ''' reach objects that are half closed.
    ''' </summary>
    Public Sub ReleaseForm() Implements IPluginTransactionProcessor.ReleaseForm

        If mbFormReleased Then
            Exit Sub
        End If

        AddRemoveControlHandlers(True)

        If ToolStripActive Then
            AddRemoveToolStripItemHandlers(True)
        End If

        CloseDown(mPrimaryOrg)
        CloseDown(moSpouse)
        CloseDown(CMetaRecord)
        CloseDown(moCurrentConstit)
        FreeGrids()

        ' Each page not already disposing is disposed first, and the collection is then emptied.
        For Each page As Windows.Forms.TabPage In TabControl1.TabPages
            If Not page.Disposing Then
                page.Dispose()
            End If
        Next
        TabControl1.TabPages.Clear()

        ' The flag is set last. If an earlier step throws, it stays False and a later call runs
        ' the whole teardown again.
        mbFormReleased = True

    End Sub

#End Region

#Region "Form Load"

    ''' <summary>
    ''' The same five pages are rebuilt in the same order on every build. BuildForm later reads
    ''' TabCount to set mbHasUnprocessedUpdates, so the page count left after BuildGrids matters.
    ''' </summary>
    Private Sub ResetForm()
        TabControl1.TabPages.Clear()
        TabControl1.TabPages.AddRange({TabPageBio, TabPagePrefAddress, TabPageSpouse, TabPagePriBusiness, TabPageAttributes})
        Dim tt = TransactionType
        Text = tt.Title
        LabelSearchTitle.Text = tt.SearchTitle
        tt = Nothing

    End Sub
    ''' <summary>
    ''' bDoAutoMatch is passed to AutoMatchConstituent, and also chooses between the two no-update
    ''' outcomes at the end. bNotifyIfNoUpdates only controls whether a message box appears.
    ''' </summary>
    Private Sub BuildForm(Optional bNotifyIfNoUpdates As Boolean = False, Optional bDoAutoMatch As Boolean = True)

        Try
            ResetForm()
            AutoMatchConstituent(bDoAutoMatch)

            Dim bMatchHasBeenMade As Boolean = (Constituent IsNot Nothing)

            ' Matching controls and option panels are mutually exclusive: an unmatched transaction
            ' shows the search, and a matched one shows the update options.
            PanelMatchingParent.Visible = Not bMatchHasBeenMade

            PanelPrimaryAddressOptions.Visible = bMatchHasBeenMade
            PanelPrimaryAddressOptions.Enabled = Not TransactionIsReadonly
            PanelPrimaryBusinessOptions.Visible = bMatchHasBeenMade
            PanelPrimaryBusinessOptions.Enabled = Not TransactionIsReadonly

            Dim constitName As String = Nothing
            If bMatchHasBeenMade Then
                constitName = Constituent.Fields(ERECORDSFields.RECORDSRecordName)
            End If
            ' Len of Nothing is 0 in VB. An unmatched transaction and a matched record with a
            ' blank name both fall back to the downloaded full name.
            If Len(constitName) <= 0 Then
                constitName = DataProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioFullName, 0, Nothing, "")
            End If
            SetConstituentNameDisplayText(constitName)

            Call BuildGrids()

            'Make some adjustments for an existing match.
            CodeTable.LoadCodeTableDD(Plugin, ddAddressType, ECodeTableNumbers.tableAddressTypes, 0)
            ' With no matched constituent or no preferred address, the address type defaults to
            ' Home.
            If Constituent IsNot Nothing AndAlso Constituent.PreferredAddress IsNot Nothing Then
                ddAddressType.Text = Constituent.PreferredAddress.Fields(ECONSTIT_ADDRESSFields.ECONSTIT_ADDRESSBBNC_AddressType)
            Else
                ddAddressType.Text = "Home"
            End If

            Try
                ' The three search checkboxes are set from plugin options before DoSearch runs, so
                ' the first search uses the saved choices.
                If Not bMatchHasBeenMade Then
                    'Match hasn't been made. 


                    CheckBoxIncludeDeceased.Checked = Plugin.Options.ConstituentSearchFieldIsChecked(9997)
                    CheckBoxIncludeInactive.Checked = Plugin.Options.ConstituentSearchFieldIsChecked(9998)
                    CheckBoxMatchExact.Checked = Plugin.Options.ConstituentSearchFieldIsChecked(9999)

                    ' try a constituent search based on our defined matching keys
                    DoSearch()
                End If
            Catch
            Finally
                ' The empty Catch swallows search errors, so they never reach the outer handler.
                ' The Finally makes EndSearch run whether or not DoSearch succeeded.
                EndSearch()
            End Try

            If ToolStripActive Then
                EnableToolStrips()
            End If

        Catch ex As Exception
            ' After a reported error, execution continues to the update check below.
            Plugin.HandleException(ex, Plugin.SessionContext.MsgBoxCaption, IsBulkProcessing)
        End Try

        mbHasUnprocessedUpdates = TabControl1.TabCount > 0


        ' Trace for no updates with bNotifyIfNoUpdates True and a mode other than
        ' ResolveAndContinue. With auto-match on, a message shows and
        ' TransactionProcessChanged(True, True) is raised. With auto-match off, the result is
        ' FormComplete and both events are raised even when no message is shown.
        If Not HasUpdates Then
            If bDoAutoMatch Then
                If bNotifyIfNoUpdates AndAlso ResolveAndContinueFormDisplayMode <> TransactionProcessor.EResolveAndContinueFormDisplayMode.ResolveAndContinue Then
                    MsgBox(AUTO_MATCH_NO_UPDATES, , Plugin.SessionContext.MsgBoxCaption)
                    RaiseEvent TransactionProcessChanged(True, True)
                End If
            Else
                If bNotifyIfNoUpdates AndAlso ResolveAndContinueFormDisplayMode <> TransactionProcessor.EResolveAndContinueFormDisplayMode.ResolveAndContinue Then
                    MsgBox(PLUGIN_HAS_NO_UPDATES_TEXT, , Plugin.SessionContext.MsgBoxCaption)
                End If
                ResolveAndContinueDialogResult = TransactionProcessor.EResolveAndContinueDialogResult.FormComplete
                RaiseEvent TransactionProcessChanged(True, True)
                RaiseEvent ControlClosing(True)
            End If
        Else
            ' Labels are localized only when the form stays open with updates to review.
            LocalizeForm()
        End If


    End Sub

    ''' <summary>
    ''' Returns the cached spouse when one exists. Otherwise it loads one only if the constituent
    ''' has a positive spouse ID, and returns Nothing if there is no constituent or the ID is zero
    ''' or less.
    ''' </summary>
    Private Function Spouse() As CIndividual2
        If moSpouse IsNot Nothing Then
            Return moSpouse
        ElseIf Constituent IsNot Nothing AndAlso Constituent.Fields(ERECORDSFields.RECORDSSpouseCNH) > 0 Then
            moSpouse = New CIndividual2Class
            With moSpouse
                .Init(Plugin.SessionContext)
                Try
                    ' If loading fails, the new object is kept with the spouse ID copied in and
                    ' marked as modified on import. mbCreatedNewSpouse then stops LoadSpouseGrid
                    ' from offering a removal row.
                    .LoadSpouse(Constituent.Fields(ERECORDSFields.RECORDSSpouseCNH), False)
                Catch ex As Exception
                    'open new record if cannot load existing constituent
                    mbCreatedNewSpouse = True
                    .Fields(EINDIVIDUAL2Fields.INDIVIDUAL2Id) = Constituent.Fields(ERECORDSFields.RECORDSSpouseCNH)
                    .Fields(EINDIVIDUAL2Fields.RECORD2ModifiedOnImport) = True
                End Try

            End With
        End If
        Return moSpouse

    End Function
    ''' <summary>
    ''' Builds one of two row sets. When the download asks for removal, it adds a single removal
    ''' row. Otherwise it adds one row per spouse-category field that maps to a positive RE field
    ''' ID.
    ''' </summary>
    Private Sub LoadSpouseGrid()

        Dim eCategory As ConstituentDataProvider.EConstituentFieldCategories = ConstituentDataProvider.EConstituentFieldCategories.EFldCatSpouse
        Dim oMetaObject As IBBDataObject = MetaObjectForCategory(eCategory)
        Dim oInfo As UpdateInfo

        With grd_Spouse

            If DataProvider.RemoveSpouse Then
                ' Removal is offered only for a spouse that actually loaded, not for one opened as
                ' new after a failed load.
                If Spouse() IsNot Nothing AndAlso Not mbCreatedNewSpouse Then
                    oInfo = New UpdateInfo("(Remove Spouse Relationship)", ConstituentDataProvider.EConstituentFieldsDorrivo.EFldSpouseRelationship, eCategory)
                    oInfo.MIVOTRAIsInSelection = True
                    oInfo.MIVOTRAChangedToValue = "Constituent requested removal of spouse relationship"
                    oInfo.SystemCurrentValue = Spouse().Fields(EINDIVIDUAL2Fields.INDIVIDUAL2MIVOTRA_PartnerStatus)
                    AddRow(grd_Spouse, oInfo, True)
                End If
            Else
                For Each eField As ConstituentDataProvider.EConstituentFieldsDorrivo In ConstituentDataProvider.GetFieldsForCategory(eCategory)
                    Dim nID As Integer = ConstituentDataProvider.GetRERecordIDFromDorrivoID(eField, False)
                    If nID > 0 Then
                        oInfo = New UpdateInfo(oMetaObject.MetaField.DisplayText(nID), eField, eCategory)
                        With oInfo
                            If PreProfileUpdateDataProvider IsNot Nothing Then
                                .MIVOTRAChangedFromValue = PreProfileUpdateDataProvider.GetFieldById(eField, 0, Nothing, "")
                            End If
                            .MIVOTRAChangedToValue = DataProvider.GetFieldById(eField, 0, Nothing, "")
                            ' The current system value is shown only when the spouse has a
                            ' positive record ID, so an unsaved spouse leaves it empty.
                            If Constituent IsNot Nothing AndAlso Spouse() IsNot Nothing AndAlso Spouse().Fields(EINDIVIDUAL2Fields.RECORD2Id) > 0 Then
                                .SystemCurrentValue = Spouse().Fields(nID)
                            End If
                            .MIVOTRAIsInSelection = True

                            ' Gender is preselected only when the downloaded value is non-empty,
                            ' so an empty download does not overwrite a stored gender.
                            If eField = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldSpouseGender Then
                                .MIVOTRAIsInSelection = Not String.IsNullOrEmpty(.MIVOTRAChangedToValue)
                            End If

                        End With
                        AddRow(grd_Spouse, oInfo, True)
                    End If
                Next

                ' Column auto-sizing applies only in the field-list branch; the single removal row
                ' leaves the sizing unchanged.
                grd_Spouse.AutoAdjustColumnSize = True

            End If

        End With

    End Sub

    ''' <summary>
    ''' Expects Constituent.PreferredAddress and moSpouse to be set. The constituent's address link
    ''' is broken first, then the previous spouse record if it is a CRecord, then moSpouse.
    ''' </summary>
    Private Sub DoRemoveSpouse(oPreviousSpouseRecord As IBBDataObject)


        Constituent.PreferredAddress.Links.BreakLink(Constituent.PreferredAddress.Fields(ECONSTIT_ADDRESSFields.ECONSTIT_ADDRESSBBNC_RowId32))
        If TypeOf oPreviousSpouseRecord Is CRecord Then
            'release the spouse
            With CType(oPreviousSpouseRecord, CRecord)

                For Each oPhone As CConstitAddressPhone In .PreferredAddress.Phones
                    ' Phones that are shared with the spouse revert to not shared, because the
                    ' link that made them shared is being broken.
                    If oPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.ECONSTIT_ADDRESS_PHONEShareStatus) = Me(EST_PhoneShareStatus.ST_SHARE_SPOUSE) Then
                        'Update the status just like RE does.
                        'When you break a spouse link on the spouse record, the phone share status
                        'should revert to not shared.
                        oPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.ECONSTIT_ADDRESS_PHONEShareStatus) = Me(EST_PhoneShareStatus.ST_SHARE_NONE)
                    End If
                Next

                .PreferredAddress.Links.BreakLink(.PreferredAddress.Fields(ECONSTIT_ADDRESSFields.ECONSTIT_ADDRESSBBNC_RowId32))
            End With

            Try
                'Of course we save the record
                CType(oPreviousSpouseRecord, CRecord).Save()
            Catch ex As Exception
                ex.Source = " (Spouse) "
                ' The bare Throw keeps the original stack trace, and the Finally block still
                ' closes the record.
                Throw
            Finally
                'And we tie everything
                'up with a big tight bow.
                oPreviousSpouseRecord.CloseDown()
                ' Clears only the local parameter.
                oPreviousSpouseRecord = Nothing
            End Try
        End If

        'Now...the rigmarole with what happens to the deleted spouse record.
        'We won't do anything to deceased spouse record.  It will just have the 
        'relationship broken.
        'Change the preferred address of the spouse record to  the spouse's address,
        'break the link with the original address.
        With moSpouse
            ' Clearing ModifiedOnImport means the save below does not carry the import marker that
            ' Spouse sets on a failed load.
            .Fields(EINDIVIDUAL2Fields.RECORD2ModifiedOnImport) = False
            With .Address
                For Each oPhone2 As CConstitAddressPhone In .Phones
                    If oPhone2.Fields(ECONSTIT_ADDRESS_PHONEFields.ECONSTIT_ADDRESS_PHONEShareStatus) = Me(EST_PhoneShareStatus.ST_SHARE_SPOUSE) Then
                        'Update the status just like RE does.
                        'When you break a spouse link on the spouse record, the phone share status
                        'should revert to not shared.
                        oPhone2.Fields(ECONSTIT_ADDRESS_PHONEFields.ECONSTIT_ADDRESS_PHONEShareStatus) = Me(EST_PhoneShareStatus.ST_SHARE_NONE)
                    End If
                Next
                ' Breaks the spouse address link after the shared phones are reset, matching the
                ' order used for the previous spouse record.
                .Links.BreakLink(.Fields(ECONSTIT_ADDRESSFields.ECONSTIT_ADDRESSBBNC_RowId32))
            End With

            Try
                moSpouse.Save()
            Catch ex As Exception
                ex.Source = " (Spouse) "
                Throw
            Finally
                'And we tie everything
                'up with a big tight bow.
                moSpouse.CloseDown()
                ' With moSpouse cleared, the next call to Spouse reloads it from the constituent's
                ' spouse ID.
                moSpouse = Nothing
            End Try
        End With

    End Sub


#End Region

End Class
