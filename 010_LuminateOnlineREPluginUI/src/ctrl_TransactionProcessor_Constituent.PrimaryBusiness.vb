Option Explicit On

Imports System.Diagnostics.CodeAnalysis
Imports Eltelix.PIA.RE7.SuperData7_2
Imports eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.ConstitUI
Imports Eltelix.PIA.RE7.BatchData
Imports Eltelix.PIA.RE7.EventData
Imports Eltelix.PIA.RE7.GiftData
Imports Eltelix.PIA.RE7.RELibUI
Imports Eltelix.PIA.RE7.REQUEX
Imports Eltelix.PIA.RE7.LO_SCWrap
Imports AxEltelix.PIA.RE7.LO_SCWrap

Partial Public Class ctrl_TransactionProcessor_Constituent
    Inherits System.Windows.Forms.UserControl

#Region "Variables"

    'Current Constituent

    'Constituent Record

    Private WithEvents TabPagePriBusiness As LuminateOnlineREPluginUI.AxHostTabPage
    Private WithEvents grd_PrimBus As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
    Private WithEvents CheckBoxPriBusAll As System.Windows.Forms.CheckBox
    Private WithEvents PanelPrimaryBusinessOptions As System.Windows.Forms.Panel
    Private WithEvents chk_PrimBus_UpdateName As System.Windows.Forms.CheckBox
    Private WithEvents chk_MakeNewPrimBus As System.Windows.Forms.CheckBox
    Private WithEvents opt_MakePrimBus As System.Windows.Forms.RadioButton
    Private WithEvents opt_AddNewPrimBus As System.Windows.Forms.RadioButton
#End Region

#Region "Functions"
    Private Sub LoadPrimaryBusinessGrid()
        'load grid with preprofileupdatedata so it only includes that info
        'specify correct col headers

        'call closedown on the org so that is isn't still current
        CloseDown(mPrimaryOrg) : mPrimaryOrg = Nothing

        ' The current-value checks below test this field, and the address rows read from
        ' PrimaryBusiness.
        mPrimaryOrg = PrimaryBusiness

        Dim iCurrentFieldCategory As ConstituentDataProvider.EConstituentFieldCategories
        Dim iCurrentDorrivoField As ConstituentDataProvider.EConstituentFieldsDorrivo
        Dim iCurrentFieldId As Integer
        Dim uInfo As UpdateInfo
        Dim moGrid As AxGridWrapper

        iCurrentFieldCategory = ConstituentDataProvider.EConstituentFieldCategories.EFldCatPrimaryBusiness
        Dim MetaObject As IBBDataObject = MetaObjectForCategory(iCurrentFieldCategory)
        moGrid = grd_PrimBus

        Dim aFields As ConstituentDataProvider.EConstituentFieldsDorrivo()
        Dim i As Integer

        'now iterate through the fields, looking for things which haven't changed
        'it wasn't possible to use the old data provider for preprofileupdatedata because
        'the constit changes WAREN'T committed to the DB.

        If DataProvider.RemovePrimaryBusiness Then
            'In Remove Primary Business, we don't show anything other than a check with no text

            'to be displayed in the grid so don't add rows unless the primary business exists
            If PrimaryBusiness IsNot Nothing Then
                ' The remove row's source is the organization name field on purpose, because
                ' UpdatePrimaryBusiness deletes only when row 1 has that source. Changing it means
                ' the delete never runs.
                uInfo = New UpdateInfo("(Remove Primary Business Relationship)", CInt(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationName), CInt(iCurrentFieldCategory))
                uInfo.MIVOTRAIsInSelection = True
                uInfo.MIVOTRAChangedToValue = "Constituent requested removal of primary business relationship"
                uInfo.SystemCurrentValue = CStr(PrimaryBusiness.Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FBUSINESSNAME))
                AddRow(moGrid, uInfo, True)
                ' Remove mode exits here, so SetPrimaryBusinessOptions, the row lock and column
                ' sizing are skipped. With no primary business, no row is added and the panel
                ' keeps its visibility.
                PanelPrimaryBusinessOptions.Visible = False
                Exit Sub
            End If
        Else
            'In Update Primary Business, show all of the fields in the Primary Business and the primary address

            aFields = ConstituentDataProvider.GetFieldsForCategory(iCurrentFieldCategory)
            For i = 0 To aFields.Length - 1
                iCurrentDorrivoField = aFields(i)
                iCurrentFieldId = ConstituentDataProvider.GetRERecordIDFromDorrivoID(iCurrentDorrivoField)
                ' Fields with no RE record ID (0 or less) get no grid row.
                If iCurrentFieldId > 0 Then
                    uInfo = New UpdateInfo(MetaObject.MetaField.DisplayText(iCurrentFieldId), CInt(iCurrentDorrivoField), CInt(iCurrentFieldCategory))
                    With uInfo
                        If PreProfileUpdateDataProvider IsNot Nothing Then
                            .MIVOTRAChangedFromValue = PreProfileUpdateDataProvider.GetFieldById(iCurrentDorrivoField)
                        End If
                        .MIVOTRAChangedToValue = DataProvider.GetFieldById(iCurrentDorrivoField)
                        ' The current system value is filled only for an org already stored (ID >
                        ' 0). For a new org that column stays empty.
                        If Constituent IsNot Nothing AndAlso mPrimaryOrg IsNot Nothing AndAlso mPrimaryOrg.Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FORGANIZATIONID) > 0 Then
                            .SystemCurrentValue = CStr(mPrimaryOrg.Fields(CType(iCurrentFieldId, EORGANIZATION2FIELDS)))
                        End If
                        .MIVOTRAIsInSelection = True
                    End With
                    AddRow(moGrid, uInfo, True)
                End If
            Next

            iCurrentFieldCategory = ConstituentDataProvider.EConstituentFieldCategories.EFldCatPrimaryBusinessPrimaryAddress
            MetaObject = MetaObjectForCategory(iCurrentFieldCategory)

            aFields = ConstituentDataProvider.GetFieldsForCategory(iCurrentFieldCategory)
            For i = 0 To aFields.Length - 1
                iCurrentDorrivoField = aFields(i)
                iCurrentFieldId = ConstituentDataProvider.GetRERecordIDFromDorrivoID(iCurrentDorrivoField)
                If iCurrentFieldId > 0 Then
                    uInfo = New UpdateInfo(MetaObject.MetaField.DisplayText(iCurrentFieldId), CInt(iCurrentDorrivoField), CInt(iCurrentFieldCategory))
                    With uInfo
                        If PreProfileUpdateDataProvider IsNot Nothing Then
                            If iCurrentDorrivoField = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessAddressLine1 Then
                                .MIVOTRAChangedFromValue = PreProfileUpdateDataProvider.GetAddressLines(ConstituentDataProvider.EAddressType.PrimaryBusiness)
                            ElseIf iCurrentDorrivoField = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressLine1 Then
                                .MIVOTRAChangedFromValue = PreProfileUpdateDataProvider.GetAddressLines(ConstituentDataProvider.EAddressType.Preferred)
                            Else
                                .MIVOTRAChangedFromValue = PreProfileUpdateDataProvider.GetFieldById(iCurrentDorrivoField)
                            End If
                        End If
                        If iCurrentDorrivoField = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessAddressLine1 Then
                            .MIVOTRAChangedToValue = DataProvider.GetAddressLines(ConstituentDataProvider.EAddressType.PrimaryBusiness)
                        ElseIf iCurrentDorrivoField = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressLine1 Then
                            .MIVOTRAChangedToValue = DataProvider.GetAddressLines(ConstituentDataProvider.EAddressType.Preferred)
                        Else
                            .MIVOTRAChangedToValue = DataProvider.GetFieldById(iCurrentDorrivoField)
                        End If
                        If Constituent IsNot Nothing AndAlso mPrimaryOrg IsNot Nothing AndAlso mPrimaryOrg.Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FORGANIZATIONID) > 0 Then
                            'Primary and Mailing address are always in synch at the database level.  This .Address is calculated.
                            'So, I can get theID of the Constit's "address" and pass to this object - which will then
                            'give me a calculated address for the org.
                            mPrimaryOrg.Address.Fields(ECONSTIT_ADDRESSFields.ECONSTIT_ADDRESSFIELD_FCONSTITID) = Constituent.Fields(ERECORDSFields.ERECFIELD_FRECORDID)
                            .SystemCurrentValue = CStr(PrimaryBusiness.Address.Fields(CType(iCurrentFieldId, ECONSTIT_ADDRESSFields)))
                        End If
                        .MIVOTRAIsInSelection = True
                        ' This replaces the True set just above, so it must stay after that line.
                        ' An empty incoming country comes in unchecked and is not processed.
                        If iCurrentDorrivoField = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessCountry Then
                            'primary business country gets overwritten with a '1'
                            'force it to be unchecked when it would have been set to a default value
                            .MIVOTRAIsInSelection = Not String.IsNullOrEmpty(.MIVOTRAChangedToValue)
                        End If
                    End With
                    AddRow(moGrid, uInfo, True)
                End If
            Next

            'Select appropriate radio button
            SetPrimaryBusinessOptions()

            'If there is only one row in the grid, prevent deselection of the process checkbox
            If grd_PrimBus.RowCount = 1 Then
                ' This stops the only row from being unchecked, which would leave the tab with
                ' nothing to process.
                grd_PrimBus.SetCellLockStatus(1, 1, lockStatuses.EBBCellLocked)
            End If

            moGrid.AutoAdjustColumnSize = True
        End If
    End Sub

    Private Sub SetPrimaryBusinessOptions()
        'If Constituent has a primary business (as indicated by passed param)
        '  Enable MakePrimaryBusiness radio button and set PrimaryBusCheckBox if field .  
        '  Set PrimaryBusRadioButtons (Why set the new when we are updating?  The new DataObject has been saved to the
        '  DB so it is DB = Now; and the "new" wording on the radio button is to create a new org which is to update what
        '  was Primary Bus - now a new row in the DB.  The table is truly updated by updating the primary) AFTER THE ROWS
        '  ARE ADDED TO THE GRID. 
        '  The row update for the primary business is really add and the row is primary business is a totally separate row.
        'Else (make primary business disabled)
        '  Enable AddNewPrimaryBusiness radio button and PrimaryBusCheckBox.
        '  Set PrimaryBusRadioButtons (create new primary busines).  AFTER THE ROWS ARE ADDED TO THE GRID.
        '  The primary business row will be updated only if Name is in transaction (see PlugIn.UpdateConstituentPrimBus).
        '  See UpdateOrgName function
        '  The row is recognized as primary Business by itself
        'Note:  Set PrimaryBusRadioButtons (make Primary businees) 
        'Note:  If an oOrgLink is not found in the oOrgLinks collection and
        '  Primary Business is being made, then a Business link will always be created.  Ask if it should be reversed.

        If PrimaryBusiness Is Nothing Then
            opt_MakePrimBus.Enabled = False
            ' Checking this radio raises CheckedChanged, which runs EnableCheck and re-enables
            ' chk_MakeNewPrimBus while the radio is still enabled, and also calls SetUserModified.
            ' The lines after this one disable both controls again, so they must stay after it.
            opt_AddNewPrimBus.Checked = True
            opt_AddNewPrimBus.Enabled = False
            chk_MakeNewPrimBus.Checked = True
            chk_MakeNewPrimBus.Enabled = False
            mbPrimBusIsConstit = False
        Else
            ' Both radios need a non-empty incoming organization name. Len treats Nothing as 0, so
            ' a missing name disables them.
            opt_MakePrimBus.Enabled = (Len(DataProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationName)) > 0)
            opt_AddNewPrimBus.Enabled = (Len(DataProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationName)) > 0)
            chk_MakeNewPrimBus.Enabled = False
            ' Feeds EnableUpdateOrgName below, and the rename choice in UpdateOrganization.
            mbPrimBusIsConstit = CBool(PrimaryBusiness.Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FISCONSTIT))
        End If

        'Enable the "update name" checkbox, if necessary
        EnableUpdateOrgName()
    End Sub

    ''' <summary>
    ''' Grid rows are 1-based. An empty grid, or no processed row whose source is the organization
    ''' name, returns False.
    ''' </summary>
    Private Function UpdateOrgName(ByVal oCurrentGrid As AxGridWrapper) As Boolean
        'Return True if you should update the Primary Business name with the data provider
        'All other cases return false
        Dim Row As Integer
        With oCurrentGrid
            For Row = 1 To .RowCount
                ' Or is not short-circuit, so getText is read even in bulk processing, where every
                ' row counts as checked.
                If CBool(.getText(Row, EGridColumns.ProcessCheckBox)) Or IsBulkProcessing Then
                    If CInt(.getText(Row, EGridColumns.SourceColumn)) = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationName Then
                        Return True
                    End If
                End If
            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' Returns True when the tab has nothing to process or the update succeeds. It returns False
    ''' only after an exception, once the transaction has been rolled back and the current
    ''' constituent cleared.
    ''' </summary>
    Private Function UpdatePrimaryBusiness() As Boolean

        'This will update the primary business that is toggled in the addpe tools of the constituent profile
        '126734 7/7/2011 Do not create a constituent record for a primary business if make new primary business checkbox
        'or if the primary business constituent row exists, get it from the database (do not create it).

        'Currently, the only reason for this function, UpdatePrimaryBusiness, is to point the Constit row to the Primary Org row
        'in RE_tblConstit.fBusinessOrganization (see WriteToConstitRecord).
        Dim oGrid As AxGridWrapper
        Dim oTab As TabPage
        Dim oOrganization As COrganization2 = Nothing

        'Get the tab that corresponds to the question data in the grid.
        oGrid = grd_PrimBus
        oTab = TabPagePriBusiness
        'The next visible tab may contain a control for populating the question data grid.  
        'This is done so the code is invoked only once: when the final question is asked.

        If Not TabHasUpdates(oTab, oGrid) Then Return True ' There's nothing to process
        If Not GridHasUpdatesForProcessing(oGrid) Then Return True ' There's nothing to process
        Try
            'Hit the database for the existing (if any) Primary Business data for the constituent
            oOrganization = PrimaryBusiness()

            If DataProvider.RemovePrimaryBusiness Then
                ' Remove mode looks only at row 1, which matches the single row
                ' LoadPrimaryBusinessGrid adds in that mode. In bulk processing the checkbox is
                ' ignored.
                If CBool(oGrid.getText(1, EGridColumns.ProcessCheckBox)) Or IsBulkProcessing Then
                    If CInt(oGrid.getText(1, EGridColumns.SourceColumn)) = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationName Then
                        ' A delete happens only for an org already in the database (ID > 0).
                        ' Otherwise nothing is removed, but the function still returns True and
                        ' refreshes the grid.
                        If oOrganization IsNot Nothing AndAlso oOrganization.Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FORGANIZATIONID) > 0 Then
                            oOrganization.OverrideMembershipCheck = True 'required for null constit code (see COrganization2 class)... Deleting primary business removes link if it exists and updates the Constit row.
                            oOrganization.Delete(True)
                        End If
                    End If
                End If
            Else
                'Update Org info with this data (if shown in grid)
                'Create the NEW primary business as the Make New Primary Business radio button may be toggled
                oOrganization = UpdateOrganization(oOrganization, oGrid)

                'Update any grid values (Address) for this org.
                UpdateOrganizationRows(oOrganization, oGrid)

                If Constituent.Dirty Then
                    Constituent.Save()
                End If
                ' The org is saved before its ID is copied into the data provider below, so the ID
                ' written to fBusinessOrganization refers to a stored row. The constituent is
                ' saved first, and only when dirty.
                oOrganization.Save()

                'set the Org ID here (RE_tblConstit.fBusinessOrganization)
                'FR the org row does not exist then an error is thrown on the call to fully save the mainframe constituent
                DataProvider.SetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationRelationID, CStr(oOrganization.Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FORGANIZATIONID)))
            End If

            'Update the Grid
            'Display the existing values for any changed fields
            UpdateGrid(oGrid, oTab)
            Return True
        Catch ex As Exception
            ' The exception is reported here and not rethrown. Callers see only the False result,
            ' after the rollback below has run.
            Me.Plugin.HandleException(ex, Me.Plugin.SessionContext.MsgBoxCaption, IsBulkProcessing)
            'Rollback transaction
            'Moved from ProcessThisQuestionGroup (was ran when there was an exception)
            DBTransactionWrapper.Rollback(Me.Plugin, System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name)
            'This is done outside of the DBTransactionWrapper
            'if the constituent record is not removed a null constituent record is created upon addpe
            moCurrentConstit = Nothing
            Return False
        Finally
            ' This runs on success and on failure, and closes whichever org object
            ' UpdateOrganization returned. The early returns above happen before the Try, where
            ' oOrganization is still Nothing.
            CloseDown(oOrganization) : oOrganization = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Flag summary: with Add New checked, create an org and make it primary only if
    ''' chk_MakeNewPrimBus is checked. With no existing org, create it and make it primary. With
    ''' Make Primary checked, a constituent business, update-name unchecked and the name in the
    ''' transaction, create it and make it primary. With Make Primary alone, keep the existing org.
    ''' </summary>
    Private Function UpdateOrganization(ByVal oOrganization As COrganization2, ByVal oCurrentGrid As AxGridWrapper) As COrganization2
        'Update the organization based on the new Controls on the form (opt_AddNewPrimBus, opt_MakePrimBus, chk_UpdateOrgName...).
        'If the primary business was updated (organization name) in the transaction processor then update it.
        'Primary business fields match on the PDP
        Dim bIsPrimBusConstit As Boolean
        If oOrganization IsNot Nothing Then
            ' This flag comes from the org passed in. The name check at 327 uses
            ' mbPrimBusIsConstit instead, which was captured when the options were set.
            bIsPrimBusConstit = CBool(oOrganization.Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FISCONSTIT))   'When updating the top level organization, always set the business as constituent flag of the org based on the top level org
        End If
        Dim ocNewPrimBus As CRecord
        Dim bCreateNewPrimBus As Boolean
        Dim bMakeNewPrimBus As Boolean
        'Set up flags
        If opt_AddNewPrimBus.Checked Then
            'Create a new organization for the constituent
            bCreateNewPrimBus = True
            'See if we should make this a primary business
            bMakeNewPrimBus = chk_MakeNewPrimBus.Checked
            'There is an existing Primary Org record (which may be null) and we are overriding it.
            'Either way, we're making it a primary business unless the user elects not to.
        ElseIf oOrganization Is Nothing Then
            'Make a new primary business since there is no other primary business record
            bCreateNewPrimBus = True
            bMakeNewPrimBus = True

        ElseIf opt_MakePrimBus.Checked AndAlso bIsPrimBusConstit AndAlso Not chk_PrimBus_UpdateName.Checked AndAlso mbPrimaryOrganizationNameIsInTransaction Then
            'Used to create a new Org with a Business Link to the top level Org by the transaction processor.  Now this scenario is treated the same as (opt_AddNewPrimBus.Checked AndAlso chk_MakeNewPrimBus.Checked) above.
            'Create a new organization for the constituent
            bCreateNewPrimBus = True
            bMakeNewPrimBus = True

        ElseIf opt_MakePrimBus.Checked Then
            'Make primary business has been selected.  Indicate that the primary business should be made just in case
            'the record that was previously primary is removed.

            bMakeNewPrimBus = True

        End If

        ' Update name fields if requested.
        Dim bUpdateName As Boolean
        ' A newly created org always takes the name. An existing org is renamed only when the
        ' update-name checkbox applies, or when a processed grid row carries the organization
        ' name.
        If bCreateNewPrimBus Then
            ' Requires the name fields always.
            bUpdateName = True
        ElseIf mbPrimBusIsConstit AndAlso mbPrimaryOrganizationNameIsInTransaction AndAlso chk_PrimBus_UpdateName.Checked Then
            ' The primary business is also a constituent and we are explicitly told to update changes on both 
            ' places where name is shown.
            bUpdateName = True
        ElseIf UpdateOrgName(oCurrentGrid) Then
            ' this shuld never occur in lieu of other primary business changes but this code path still
            ' exists for backwards compatibility reasons.
            bUpdateName = True
        End If


        'Changes to the primary business other than the Org Name (which is set via the FillGrdPrimBus... section of the addpe
        'in the transaction processor) now show in the grid but are not updated or processed how they were formerly
        'The update below is not the first save on a new org.  It only updates the org data when Make New Primary Business and Make
        'Primary Business (if toggle is from one constituent to another) Radio Buttons are toggled to display updates to the
        'organization data while in the transaction processor.  After the transaction is complete, the new or updated org data is
        'saved to the DB and gets added as a row in thRE_tblOrganization or updated, respectively.

        ' Set the values
        Dim sOrgName As String = DataProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationName)

        If bUpdateName Then

            If bCreateNewPrimBus Then
                'Create a new Organization for this Constituent.
                'Create/Update the new primary business record, if necessary. Don't create constituent for primary business if row exists
                Dim nRecNum As Integer
                ' The business constituent record is created only for gift and registration
                ' transactions. For other types nRecNum stays 0, and the org is not marked as a
                ' constituent at 404.
                If TypeOf TransactionType Is GiftsAndRegistrationsTransactionType Then
                    'Create a CRecord with the primary business org name, if we don't already have an ID
                    ocNewPrimBus = New CRecord
                    If BypassRequiredFields Then
                        ' The bypass context with the same flag is also used for the org Init at
                        ' 390.
                        ocNewPrimBus.Init(Plugin.CommonCode.GetBypassContext(CType(41439, BYPASS_FLAG), Plugin.SDLK1))
                    Else
                        ocNewPrimBus.Init(Plugin.SessionContext)
                    End If
                    With ocNewPrimBus
                        .Fields(ERECORDSFields.ERECFIELD_FBUSINESSTYPE) = True 'business constituent
                        ' This record is saved without a duplicate check.
                        .Fields(ERECORDSFields.ERECFIELD_FDUPEINDICATOR) = bbKeyIndicator.bbKeyNoCheck 'dont dupe check this record
                        If Len(sOrgName) > 0 Then
                            ' The name is cut to the field's maximum length. For example, with a
                            ' limit of 60, a 75-character name keeps its first 60 characters.
                            .Fields(ERECORDSFields.ERECFIELD_FNAME) = Strings.Left(sOrgName, CType(ocNewPrimBus, IBBMetaField).MaxFieldLength(ERECORDSFields.ERECFIELD_FNAME))
                        Else
                            'It is impossible to have an unknown org.
                            'If Transaction is from Batch import, then name is not present in this instance, fii it with a default value
                            'that will identify it from the EZ Form.
                            .Fields(ERECORDSFields.ERECFIELD_FNAME) = "Unknown"
                        End If

                        If Plugin.Options.OrgDefaultsEnabled Then
                            LoadOrgDefaults(ocNewPrimBus, Plugin)
                        End If

                        LuminateOnlineREPluginUI.ConstituentHelper.AddConstitCode(Plugin, ocNewPrimBus, Plugin.Options.SignupConstitCodeTableEntryID)
                        .Save()
                        ' The record ID is read after Save. The record is then closed, and only
                        ' this ID is carried into the org at 407.
                        nRecNum = CInt(ocNewPrimBus.Fields(ERECORDSFields.ERECFIELD_FRECORDID))
                        ocNewPrimBus.CloseDown() : ocNewPrimBus = Nothing
                    End With
                End If

                'Add the org record that ties the constituent to the top level organization.  This has
                'already been created, dupe checked, added address and constituent codes,...
                'and therefore should not be set to the constituents primary address here.
                oOrganization = New COrganization2
                With oOrganization
                    .Init(Plugin.CommonCode.GetBypassContext(CType(41439, BYPASS_FLAG), Plugin.SDLK1))
                    'Set the values
                    'DLM 5745 Set the organization record id based on whether this is a batch
                    .Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FINDVIDUALRECORDID) = Constituent.Fields(ERECORDSFields.ERECFIELD_FRECORDID)
                    ' Every newly created org gets the primary link and primary allocation flags,
                    ' whichever radio was chosen.
                    .Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FPRIMARYORGLINK) = True
                    .Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FPRIMARALLOCATION) = True
                    'Don't hit database on ManagePEData btn event
                    If Plugin.Options.OrgDefaultsEnabled Then
                        LoadOrgDefaults(oOrganization, Plugin)
                    End If
                    ' A new organization of orgcon will not break this property.
                    If bMakeNewPrimBus Then
                        ' The new org is flagged as the primary organization only when
                        ' bMakeNewPrimBus is set. With Add New checked and Make New unchecked, it
                        ' is created as a plain link.
                        .Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FISPRIMARYORGANIZATION) = True
                    End If
                    If TypeOf TransactionType Is GiftsAndRegistrationsTransactionType Then
                        ' Only set if not batch
                        .Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FISCONSTIT) = True 'business constituent
                        .Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FBUSINESSCONSTITID) = nRecNum
                    End If

                    If Len(sOrgName) > 0 Then
                        .Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FBUSINESSNAME) = Strings.Left(sOrgName, CType(oOrganization, IBBMetaField).MaxFieldLength(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FBUSINESSNAME))
                    Else
                        'It is impossible to have an unknown org.
                        'If Transaction is from Batch import, then name is not present in this instance, fii it with a default value
                        'that will identify it from the EZ Form.
                        .Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FBUSINESSNAME) = "Unknown"
                    End If
                End With
            ElseIf bIsPrimBusConstit Then
                ' Update the existing Business CRecord because this was apparently a constituent before
                'Set fields and update the existing Organization object
                If oOrganization IsNot Nothing AndAlso Len(sOrgName) > 0 Then
                    ' The business constituent is loaded by the ID stored on the org, then saved
                    ' and closed within this branch.
                    Dim ocExistingConstit As New CRecord
                    'Init the constit record and load
                    With ocExistingConstit
                        .Init(Plugin.SessionContext)
                        .Load(CInt(oOrganization.Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FBUSINESSCONSTITID)))

                        'Set Business Name
                        .Fields(ERECORDSFields.ERECFIELD_FNAME) = Strings.Left(sOrgName, CType(oOrganization, IBBMetaField).MaxFieldLength(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FBUSINESSNAME))
                        .Save()
                        .CloseDown()
                    End With
                End If
            Else
                ' In this scenario, the primary business is updated only - not the individual constituent record
                'Set fields and update the existing Organization object
                oOrganization.Fields(EORGANIZATION2FIELDS.ORGANIZATION2FIELD_FBUSINESSNAME) = sOrgName
            End If
        End If

        Return oOrganization
    End Function

    ''' <summary>
    ''' Only rows that are checked, or every row in bulk processing, are written to the org. Rows
    ''' whose GridRowID is 0 or less are skipped.
    ''' </summary>
    Private Sub UpdateOrganizationRows(ByVal oOrganization As COrganization2, ByVal oCurrentGrid As Object)
        'Update any grid values (Address) for this org.
        Dim Row, nColSelect As Integer
        Dim nElement As Integer
        Dim sNewValue As String
        Dim oMetaObject As IBBMetaField

        With oCurrentGrid
            For Row = 1 To .RowCount
                If CBool(.getText(Row, EGridColumns.ProcessCheckBox)) Or IsBulkProcessing Then
                    'Use GridRowID.  This is either the SourceColumnId or a MIVOTRAColumnId depending on the field changed.
                    nElement = CInt(.getText(Row, EGridColumns.GridRowID))

                    If nElement > 0 Then
                        nColSelect = ConstituentDataProvider.GetRERecordIDFromDorrivoID(nElement)
                        ' The value only of the grid is not well aligned with any products that use this (CE doesn't use the value, it 
                        ' uses a provider to pull the value) so use the DataProvider to get values on CE (used when Links are present).
                        sNewValue = ""
                        Select Case CType(nElement, ConstituentDataProvider.EConstituentFieldsDorrivo)
                            Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessAddressLine1, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressLine1, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressLine2, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressLine3, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressLine4, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressLine5
                                ' These rows write the whole address-lines block into the field
                                ' mapped from the row. Nothing is written when the org has no
                                ' Address object.
                                sNewValue = DataProvider.GetAddressLines(ConstituentDataProvider.EAddressType.PrimaryBusiness)
                                'If the row is primary business address go back to the mainframecode enums and 
                                'get the record field id (quick reference)
                                If oOrganization.Address IsNot Nothing Then
                                    oOrganization.Address.Fields(CType(nColSelect, ECONSTIT_ADDRESSFields)) = sNewValue
                                End If
                            Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldAddressLine1, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldAddressLine2, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldAddressLine3, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldAddressLine4, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldAddressLine5, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldCity, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldCountry, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessCity, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessCountry, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessNZCity, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessNZSuburb, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessState, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessZip, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldState, _
                                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldZip
                                ' Get a formatted address line for location (may be mailing address)
                                oMetaObject = MetaObjectForCategory(ConstituentDataProvider.EConstituentFieldCategories.EFldCatPrimaryBusinessPrimaryAddress)
                                sNewValue = FormatUpdatedValueToUserPrefs(oMetaObject, nColSelect, DataProvider.GetFieldById(CType(nElement, ConstituentDataProvider.EConstituentFieldsDorrivo)))
                                If oOrganization.Address IsNot Nothing Then
                                    oOrganization.Address.Fields(CType(nColSelect, ECONSTIT_ADDRESSFields)) = sNewValue
                                End If

                            Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessIndustry, _
                                ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationName, _
                                ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessNAICSDescription, _
                                ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessNAICSCode
                                ' The organization name is left out here because
                                ' UpdateOrganization already set it from the data provider.
                                ' Writing it again here would replace that with the formatted grid
                                ' value.
                                If nElement <> ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationName Then
                                    oMetaObject = MetaObjectForCategory(ConstituentDataProvider.EConstituentFieldCategories.EFldCatPrimaryBusiness)
                                    sNewValue = FormatUpdatedValueToUserPrefs(oMetaObject, nColSelect, DataProvider.GetFieldById(CType(nElement, ConstituentDataProvider.EConstituentFieldsDorrivo)))
                                    oOrganization.Fields(nColSelect) = sNewValue
                                End If
                            Case Else
                                oMetaObject = MetaObjectForCategory(ConstituentDataProvider.EConstituentFieldCategories.EFldCatPrimaryBusiness)
                                sNewValue = FormatUpdatedValueToUserPrefs(oMetaObject, nColSelect, DataProvider.GetFieldById(CType(nElement, ConstituentDataProvider.EConstituentFieldsDorrivo)))
                                oOrganization.Fields(nColSelect) = sNewValue
                        End Select
                    End If
                End If
            Next
        End With
    End Sub
#End Region

#Region "Form Control Handlers"
    Public Sub EnableUpdateOrgName()
        'Update the enabled state of the Update Organization Name checkbox
        'This function controls its enabled state.  The checkbox sets the data provider property.
        'Do not hide the checkbox but disable it by requirements
        chk_PrimBus_UpdateName.Enabled = (mbPrimaryOrganizationNameIsInTransaction And opt_MakePrimBus.Checked And opt_MakePrimBus.Enabled) AndAlso mbPrimBusIsConstit
        ' Unchecking here keeps a disabled, checked box from driving the rename branch in
        ' UpdateOrganization.
        If Not chk_PrimBus_UpdateName.Enabled Then
            'If the user cannot check the box, then do not allow check
            chk_PrimBus_UpdateName.Checked = False
        End If
    End Sub

    Private Sub opt_AddNewPrimBus_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles opt_AddNewPrimBus.CheckedChanged
        EnableCheck(chk_MakeNewPrimBus, opt_AddNewPrimBus)
        SetUserModified()
    End Sub

    ''' <summary>
    ''' Fires on every check-state change of the select-all box and applies it to every grid row.
    ''' </summary>
    Private Sub PriBus_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxPriBusAll.CheckStateChanged
        SelectAll(grd_PrimBus, CheckBoxPriBusAll.Checked)
    End Sub

    ''' <summary>
    ''' The checkbox follows the radio's Enabled state. When the radio is enabled, the checkbox is
    ''' usable only while the radio is checked. When the radio is disabled, the checkbox keeps its
    ''' checked state, which the no-business case in SetPrimaryBusinessOptions relies on.
    ''' </summary>
    Private Sub EnableCheck(ByVal chk As CheckBox, ByVal optNew As RadioButton)
        chk.Enabled = optNew.Enabled
        If optNew.Enabled Then
            'if new record is enabled, then enable checkbox only if new record is selected
            chk.Enabled = optNew.Checked
            If Not chk.Enabled Then
                'if new record not checked, then disable & uncheck checkbox
                chk.Checked = False
            End If
        End If
        EnableUpdateOrgName()
    End Sub

    'Controls use this property
    <SuppressMessage("Microsoft.Globalization", "CA1304"),
  SuppressMessage("Microsoft.Globalization", "CA1311"),
  SuppressMessage("Microsoft.Performance", "CA1811")> _
    Private ReadOnly Property IsAutomationEnvironment() As Boolean
        Get
            ' Returns True only when the Environment app setting is present and equals AUTOMATION,
            ' ignoring case. A missing setting returns False.
            If System.Configuration.ConfigurationManager.AppSettings("Environment") IsNot Nothing Then
                If UCase(System.Configuration.ConfigurationManager.AppSettings("Environment")) = "AUTOMATION" Then
                    Return True
                End If
            End If

            Return False
        End Get
    End Property
#End Region

End Class
