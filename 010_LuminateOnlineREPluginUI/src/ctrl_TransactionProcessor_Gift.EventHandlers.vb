' Handles the gift transaction control's user actions. Key presses in the match text boxes become
' an EHandleEventTypes action, which is routed to a handler for the constituent, tribute, bank,
' funds or events panel. Each handler changes links through GiftHelper, moConstituentHelper,
' dialog forms or host UI objects, then calls UpdateTransactionData to re-initialise and save
' Transaction, and rebuilds the matching grid or panel. FinishTransaction writes the constituent
' and organisation-relationship IDs into moConstituent, saves, and on request runs a
' GiftAndRegTransactionProcessor built from UserOptions. Constituent-code combo events, status-bar
' hints trimmed to the label width, and two SQL reads of event attendee rows complete the file.
#Region "Imports"

Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.Common
Imports Eltelix.PIA.RE7.ConstitUI
Imports Eltelix.PIA.RE7.RELibUI
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports System.Windows.Forms.Layout
Imports LuminateOnlineREPluginUI.CyneVik
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports Eltelix.WebServices.DTO.RE.LO

#End Region

Partial Public Class ctrl_TransactionProcessor_Gift
    Inherits System.Windows.Forms.UserControl
    Implements IPluginTransactionProcessor, IPluginBatchTransactionProcessor, ISupportsResolveAndContinue

#Region "ProcessProfileUpdates"


    ''' <summary>
    ''' Opens the profile editor as an explicitly linked, not auto-matched edit of the given record,
    ''' with automatic completion off, so the user reviews the differing profile data and the form
    ''' itself does not finish the transaction; nothing is read back from the form after it closes.
    ''' </summary>
    Private Sub ProcessProfileUpdates(ByRef oDataProvider As ConstituentDataProvider, ByVal constit As Eltelix.PIA.RE7.ConstitData.CRecord)

        Dim iBioSystemID = CInt(Val(oDataProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId)))

        ''Bugfix 115696 - if we got here,  we have nonmatching info.
        Using objForm As frm_ProfileEditor = New frm_ProfileEditor
            objForm.Plugin = Me.Plugin
            objForm.Constituent = constit
            objForm.AutoMatched = False
            objForm.ExplicitlyLinked = True

            objForm.DataProvider = oDataProvider

            objForm.TransactionType = Me.TransactionType
            objForm.AutoCompleteTransaction = False

            ' The run-time interface test means the display mode is only set when
            ' frm_ProfileEditor implements ISupportsResolveAndContinue; it must be set before
            ' ShowDialog to take effect for this showing.
            If TypeOf objForm Is ISupportsResolveAndContinue Then
                DirectCast(objForm, ISupportsResolveAndContinue).ResolveAndContinueFormDisplayMode = TransactionProcessor.EResolveAndContinueFormDisplayMode.DefaultMode
            End If
            objForm.ShowDialog()

        End Using

        ' Runs after the Using block has already disposed the editor form.
        ForceGC()

    End Sub

#End Region

#Region "FinishTransaction"

    ''' <summary>
    ''' Returns True when bCompleteTransaction is False, because the initial value is kept;
    ''' otherwise it returns the result of ProcessTransactions.
    ''' </summary>
    Private Function FinishTransaction(ByVal bCompleteTransaction As Boolean) As Boolean
        Dim bTransactionProcess As Boolean = True

        ' A relationship row is created only when an organisation is set and none is recorded yet,
        ' so a second call does not add a second relationship.
        If OrganizationID > 0 AndAlso OrganizationRelationshipID <= 0 Then
            OrganizationRelationshipID = moConstituentHelper.AddOrgRelationship(OrganizationID, ConstituentID)
        End If
        ' The IDs are written as strings into the provider before UpdateTransactionData saves, so
        ' the saved transaction carries the current link; a missing relationship is written as
        ' "0".
        moConstituent.SetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId, CStr(ConstituentID))
        moConstituent.SetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationRelationID, CStr(OrganizationRelationshipID))

        UpdateTransactionData()

        If bCompleteTransaction Then

            ' Profile differences are only checked for gifts with a positive amount; a zero-amount
            ' gift goes straight to processing.
            If moGiftInformation.Amount > 0 Then
                CheckForProfileUpdates(moConstituent)
            End If

            ' UserOptions is rebuilt on every read, and GiftHelper is handed over so the processor
            ' works on the same gift state this control edited.
            Dim oTransactionProcessor As New GiftAndRegTransactionProcessor(Plugin, TransactionType, UserOptions, Transaction)
            oTransactionProcessor.GiftHelper = GiftHelper
            bTransactionProcess = oTransactionProcessor.ProcessTransactions()
        End If

        Return bTransactionProcess
    End Function

#End Region


#Region "Constituent"
    ''' <summary>
    ''' Central dispatcher for constituent actions. Create-new and legacy find only act when no
    ''' constituent is linked or the link came from automatch, so an explicit link must be unlinked
    ''' first. Whatever the action, the constituent panel is rebuilt afterwards, and the bank panel
    ''' is cleared when shown.
    ''' </summary>
    Private Sub HandleEvent_Constituent(ByVal args As EHandleEventTypes)
        Dim bDirty As Boolean

        Select Case args
            Case EHandleEventTypes.CreateNewEdit, EHandleEventTypes.CreateNew
                ' Create-new does not build the record now; it sets PendingCreateNewConstituent
                ' and clears RecordID and LuminateID so the transaction is saved unlinked until
                ' processing creates the record.
                If ConstituentID = 0 OrElse mbConstituentAutomatched Then
                    GiftHelper.PendingCreateNewConstituent = True

                    bDirty = True
                    ' RecordID and LuminateID change together throughout this handler: each time
                    ' RecordID is set, LuminateID is cleared.
                    Me.Transaction.RecordID = 0
                    Me.Transaction.LuminateID = Nothing
                End If
            Case EHandleEventTypes.Open
                moConstituentHelper.OpenConstituent(ConstituentID, True)

            Case EHandleEventTypes.Unlink
                ' Unlink only proceeds on Yes; No leaves every ID and the pending flag unchanged.
                If MsgBox(RESET_LINK_CONSTITUENT, MsgBoxStyle.YesNo, Plugin.SessionContext.MsgBoxCaption) = MsgBoxResult.Yes Then
                    GiftHelper.PendingCreateNewConstituent = False
                    ConstituentID = 0
                    Me.Transaction.RecordID = 0
                    Me.Transaction.LuminateID = Nothing
                    bDirty = True
                End If

            Case EHandleEventTypes.FindExisting_Legacy
                If ConstituentID = 0 OrElse mbConstituentAutomatched Then

                    FindConstituent_Legacy()

                    ' The legacy search can recurse into CreateNewEdit and leave ConstituentID at
                    ' 0, in which case this block is skipped because the recursive call has
                    ' already saved.
                    If ConstituentID > 0 AndAlso Not mbConstituentAutomatched Then
                        If Me.Transaction.RecordID <> ConstituentID Then
                            'ID from old find constituent
                            Me.Transaction.RecordID = ConstituentID
                            Me.Transaction.LuminateID = Nothing
                        End If
                        bDirty = True
                    End If
                End If
            Case EHandleEventTypes.FindExisting
                ' OpenAdvancedConstituent returns True only when the editor explicitly linked a
                ' constituent, and only then is a pending create cancelled.
                bDirty = OpenAdvancedConstituent()

                If bDirty Then
                    GiftHelper.PendingCreateNewConstituent = False
                End If
                ' Runs even when nothing was linked: if the editor reset ConstituentID to 0,
                ' RecordID is set to 0 as well.
                If Me.Transaction.RecordID <> ConstituentID Then
                    'ID from advanced constituent form
                    Me.Transaction.RecordID = ConstituentID
                    Me.Transaction.LuminateID = Nothing
                End If
        End Select

        If bDirty Then
            If mbConstituentAutomatched Then
                'Reset the constituent ID so that the transaction is saved with the LuminateID
                'If an exact match is found in later processing LuminateID that Transaction.RecordID will be set
                ConstituentID = 0
            End If
            UpdateTransactionData()
        End If

        BuildConstituent()

        If mMatchingPanels.Contains(ETransactionMatchingPanel.ConstituentBank) Then
            ClearConstitBank()
        End If
    End Sub

    ''' <summary>
    ''' Returns False on every path except an explicit link, including a cancelled editor or a
    ''' handled exception, because a Function that reaches its end without Return yields the default
    ''' False.
    ''' </summary>
    Private Function OpenAdvancedConstituent() As Boolean

        Try
            'make a copy of the DTO because the legacy org doesn't inherit from the BB Base Object
            Dim oDTO As Eltelix.WebServices.Adapter.RE.LO.Data.ConstitData = CloneConstitData(moConstituent.ConstituentData)

            Using frm As New frm_ProfileEditor

                With frm
                    .Plugin = Me.Plugin
                    .AutoMatched = True
                    .DataProvider = moConstituent
                    .TransactionType = Me.TransactionType
                    .ConstituentCodeID = miConstituentCode
                    ' The editor starts as explicitly linked only when a positive ID exists that
                    ' did not come from automatch.
                    .ExplicitlyLinked = ConstituentID > 0 AndAlso Not mbConstituentAutomatched
                    .ShowDialog()

                    ' With UpdateProperties set, the edited provider replaces moConstituent; a
                    ' link that is not explicit drops ConstituentID to 0, so the record is treated
                    ' as unlinked.
                    If .UpdateProperties Then
                        moConstituent = .DataProvider

                        If .ExplicitlyLinked Then
                            mbConstituentAutomatched = False
                            ' The new ID is read back from the provider's bio system ID field, and
                            ' ProfileInfoProcessed is copied so later processing knows the profile
                            ' step already ran.
                            ConstituentID = CInt(moConstituent.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId))
                            Me.Transaction.ProfileInfoProcessed = moConstituent.ProfileInfoProcessed
                            Return True
                        Else
                            ConstituentID = 0
                        End If
                    Else
                        'Passing the DTO to a BB shell object wipes out the legacy org data
                        'so we need to start with a fresh copy.

                        Dim oEncryption As New RELOEncryption
                        ' The rebuilt provider needs the session's encryption key together with
                        ' the copy taken before the dialog opened.
                        Dim bbKey As String = oEncryption.GetEncryptionKey(Plugin.SessionContext)

                        moConstituent = New ConstituentDataProvider(oDTO, bbKey)
                    End If
                End With

            End Using
        Catch ex As Exception
            ' Errors go to the plugin's handler with IsBulkProcessing passed along, and the
            ' function then returns False.
            Plugin.HandleException(ex, Plugin.SessionContext.MsgBoxCaption, IsBulkProcessing)
        End Try

    End Function

#Region "Deprecated - Legacy Constituent"
    ''' <summary>
    ''' Shows the host's late-bound constituent search screen, pre-filled from moConstituent's last
    ''' name, first name and, when present, preferred city. The screen object is released in Finally
    ''' whether the search succeeds or throws.
    ''' </summary>
    Private Sub FindConstituent_Legacy()
        'Use Legacy Constituent
        Dim objSearchForm As IBBSearchScreen = Nothing

        Try
            Dim oReg As New Eltelix.PIA.RE7.RELibA.CPathsClass()
            oReg.RegRoot = Plugin.SessionContext.RegRoot

            ' The COM object is created from a ProgID resolved through the session's registry
            ' root, then initialised with the same session context before any setting is applied.
            objSearchForm = CreateObject(oReg.GetProgIDForDLL(Eltelix.PIA.RE7.RELibA.bbOLEDlls.bbOLEDLLrelib, "CSearchScreen"))
            objSearchForm.Init(Plugin.SessionContext)

            ' Configure the IBBSearchScreen object to search for constituents.
            objSearchForm.AllowAddNew(CType(0, bbSearchTypes)) = True
            ' Search types are cleared first so constituents are the only type offered, and the
            ' default.
            objSearchForm.ClearSearchTypes()
            objSearchForm.AddSearchType(bbSearchTypes.bbSTConstituents)
            objSearchForm.DefaultSearchType = bbSearchTypes.bbSTConstituents
            objSearchForm.CustomProperty("KEY_NAME") = moConstituent.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioLastName)
            objSearchForm.CustomProperty("FIRST_NAME") = moConstituent.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioFirstName)
            ' Len of Nothing is 0 in Visual Basic, so a missing city is simply not passed.
            If Len(moConstituent.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressCity)) > 0 Then
                objSearchForm.CustomProperty("CITY") = moConstituent.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressCity)
            End If

            ' The search runs on load only when a last name exists; otherwise the user starts it.
            If Len(moConstituent.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioLastName)) > 0 Then
                objSearchForm.SearchOnLoad = True
            End If


            ' Nothing changes when the search form returns False.
            If objSearchForm.ShowSearchForm Then
                Select Case objSearchForm.SelectedOption()
                    ' Choosing a constituent makes an explicit link.
                    Case bbSearchScreenOption.bbSSConstituent
                        ConstituentID = objSearchForm.SelectedID
                        mbConstituentAutomatched = False
                    ' The other three handled options, 2, 4 and 5, clear the link and re-enter
                    ' HandleEvent_Constituent with CreateNewEdit, which, with ConstituentID now 0,
                    ' marks a new constituent as pending and saves.
                    Case CType(2, bbSearchScreenOption), CType(4, bbSearchScreenOption), CType(5, bbSearchScreenOption)
                        ConstituentID = 0
                        HandleEvent_Constituent(EHandleEventTypes.CreateNewEdit)
                End Select
            End If
        Finally
            LateBoundCloseDown(objSearchForm, "Eltelix.PIA.RE7.BBInterfaces.IBBSearchScreen", "Eltelix.PIA.RE7.BBInterfaces")
        End Try

    End Sub

    ''' <summary>
    ''' Creates or fetches the host record for moConstituent, tags it with the combo's constituent
    ''' code and opens it in the profile editor. When bFullUpdate is True, Commit in the editor also
    ''' completes the transaction. The link is marked as not automatched whether or not the editor
    ''' returned OK.
    ''' </summary>
    Private Sub CreateNew_Constituent(ByVal bFullUpdate As Boolean)
        Dim objRecord As CRecord = Nothing


        Try

            ' The code is read first so AddConstitCode below uses the combo's current value;
            ' GetConstituentCodeID may prompt the user.
            miConstituentCode = GetConstituentCodeID()

            Me.ConstituentID = 0

            ' ConstituentID is reset first so the helper works from the provider data rather than
            ' the old link.
            objRecord = moConstituentHelper.GetOrCreateConstituent(moConstituent, True)

            If objRecord Is Nothing = False Then

                ConstituentHelper.AddConstitCode(Plugin, objRecord, miConstituentCode)


                Using oEditor As New frm_ProfileEditor
                With oEditor
                    .Plugin = Me.Plugin
                    .TransactionType = Me.TransactionType

                    .Constituent = objRecord
                    .DataProvider = moConstituent

                    .AutoMatched = False
                    .ExplicitlyLinked = True

                    ''completes the transaction if "Commit" is clicked.
                    .AutoCompleteTransaction = bFullUpdate

                    ' Only OK copies the edited provider back and saves; any other result leaves
                    ' moConstituent as it was.
                    If .ShowDialog = DialogResult.OK Then
                        moConstituent = .DataProvider
                        Me.Transaction.ProfileInfoProcessed = moConstituent.ProfileInfoProcessed
                        UpdateTransactionData()
                    End If

                End With
                End Using

                mbConstituentAutomatched = False

            ElseIf (Me.ComboBoxConstitCode.Focused) Then
                ' When no record came back and focus is still on the code combo, focus moves to
                ' the constituent text box.
                Me.TextBox_Constit.Focus()
            End If

        Catch ex As Exception
            Plugin.HandleException(ex, Plugin.SessionContext.MsgBoxCaption, IsBulkProcessing)
        Finally
            ' The record is released in Finally, both after the editor and after an exception.
            LateBoundCloseDown(objRecord)

        End Try

    End Sub
#End Region


#End Region

#Region "Constituent Code"

    ''' <summary>
    ''' The text on entry is kept so GetConstituentCodeID can tell whether the user actually changed
    ''' the code.
    ''' </summary>
    Private Sub ComboBoxConstitCode_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxConstitCode.GotFocus
        msPreConstitCodeEdit = Me.ComboBoxConstitCode.Text

    End Sub

    Private Sub ComboBoxConstitCode_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxConstitCode.LostFocus

        ' mbFormLoaded stops focus and selection changes during form setup from saving the
        ' transaction.
        If mbFormLoaded Then
            miConstituentCode = GetConstituentCodeID()
            UpdateTransactionData()
        End If
    End Sub

    ''' <summary>
    ''' Same as LostFocus; either event re-reads the code and saves.
    ''' </summary>
    Private Sub ComboBoxConstitCode_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxConstitCode.SelectedValueChanged
        If mbFormLoaded Then
            miConstituentCode = GetConstituentCodeID()
            UpdateTransactionData()
        End If
    End Sub

    ''' <summary>
    ''' Resolves the combo text to a constituent code table ID, consulting the table only when the
    ''' text changed since GotFocus. Example: unchanged text "Alumni" returns miConstituentCode; a
    ''' cleared combo with miConstituentCode 5 returns 0.
    ''' </summary>
    Private Function GetConstituentCodeID(Optional ByVal bAllowCancel As Boolean = False) As Integer
        Dim iid As Integer
        Dim iConstitCodeTypeID As Integer = 0

        If ComboBoxConstitCode.Text.Length > 0 Then

            ' The comparison ignores case, so changing "alumni" to "Alumni" counts as unchanged
            ' and triggers no lookup.
            If EqualsIgnoreCase(msPreConstitCodeEdit, ComboBoxConstitCode.Text) = False Then

                iConstitCodeTypeID = Plugin.CodeTableServer.GetTableEntryID(ComboBoxConstitCode.Text, ECodeTableNumbers.BBREECodeTableTenConstituentCodeTable)


                ' Text missing from the table prompts to add it; Cancel is offered only when
                ' bAllowCancel is True.
                If iConstitCodeTypeID <= 0 Then
                    Dim style As MsgBoxStyle
                    If bAllowCancel Then
                        style = MsgBoxStyle.YesNoCancel
                    Else
                        style = MsgBoxStyle.YesNo
                    End If
                    Select Case MsgBox("The Constituent Code specified is invalid. Do you wish to add " + ComboBoxConstitCode.Text + " to the code table?", style, Plugin.SessionContext.MsgBoxCaption)
                        Case MsgBoxResult.Yes
                            ' Yes adds the text to the table and uses the new entry's ID.
                            iConstitCodeTypeID = CodeTable.EnsureTableEntry(Plugin, ECodeTableNumbers.BBREECodeTableTenConstituentCodeTable, ComboBoxConstitCode.Text, False)

                        ' No returns 0 at once, skipping the fallback below.
                        Case MsgBoxResult.No
                            iConstitCodeTypeID = 0
                            Me.TextBox_Constit.Focus()
                            Return 0
                        ' Cancel sets -1, which is not positive, so the fallback below returns the
                        ' existing miConstituentCode, not -1.
                        Case MsgBoxResult.Cancel
                            If (bAllowCancel) Then
                                iConstitCodeTypeID = -1
                            End If
                    End Select
                End If

                ' Focus moves to the constituent text box after any changed text has been checked.
                TextBox_Constit.Focus()
            End If
        End If


        ' Fallback order: a positive looked-up ID wins; an emptied combo with an existing code
        ' yields 0; anything else keeps miConstituentCode.
        If iConstitCodeTypeID > 0 Then
            'Save Constituent Code
            iid = iConstitCodeTypeID
        ElseIf ComboBoxConstitCode.Text.Length = 0 AndAlso miConstituentCode > 0 Then
            'default if constit has a constit code and you clear the combo box.
            iid = 0
        Else

            iid = miConstituentCode

        End If

        Return iid

    End Function

#End Region

#Region "Events"

    ''' <summary>
    ''' Does nothing unless the product is Events. Only the two find actions open the event search;
    ''' the other actions fall through but still save and refresh the events grid, event name and
    ''' registration info.
    ''' </summary>
    Private Sub HandleEvent_Events(ByVal args As EHandleEventTypes)
        If Plugin.ProductIsEvents Then

            Select Case args
                Case EHandleEventTypes.FindExisting, EHandleEventTypes.FindExisting_Legacy
                    TREventRegistrationHelper.FindEvents()
                Case EHandleEventTypes.CreateNew
                Case EHandleEventTypes.CreateNewEdit
                Case EHandleEventTypes.Open
                Case EHandleEventTypes.Unlink
            End Select

            UpdateTransactionData()

            BuildEventsGrid()
            SetEventNameInRegistration()
            SetRegistrationInfo()

        End If
    End Sub
#End Region

#Region "Funds"

    ''' <summary>
    ''' Find and Open both edit fund splits, choosing the event helper's dialog when its
    ''' registration carries an ExtraGift, else GiftHelper's. The save and designation rebuild run
    ''' for every action.
    ''' </summary>
    Private Sub HandleEvent_Funds(ByVal args As EHandleEventTypes)
        Select Case args
            Case EHandleEventTypes.FindExisting, EHandleEventTypes.Open

                'Yes. This is based on system settings data and whether we charge suppmental fee
                '(In which case the system setting data is stored in the Transaction PER ROW as opposed different extra gift records)
                'Also, either soft credit is not allowed (get split amount is zero), OR we are already split without extra gift records
                'E.G. memberships (For one time gifts)
                If TREventRegistrationHelper IsNot Nothing AndAlso TREventRegistrationHelper.EventRegistrationInformation IsNot Nothing AndAlso
                CType(TREventRegistrationHelper.EventRegistrationInformation, LOEventRegistrationTransaction).ExtraGift IsNot Nothing Then
                    'We open the data grid in a custom dialog
                    TREventRegistrationHelper.EditSplitGiftFunds(Plugin)
                Else
                    GiftHelper.EditSplitGiftFunds()
                End If
        End Select
        'Fix popup appearing inside grid.
        UpdateTransactionData()

        BuildDesignations()

    End Sub

#End Region

#Region "Tribute"
    ''' <summary>
    ''' Create-new refuses by throwing when a tribute is already linked; TextBox_KeyUp catches it
    ''' and reports it through Plugin.HandleException, so the save and grid rebuild below are
    ''' skipped then.
    ''' </summary>
    Private Sub HandleEvent_Tribute(ByVal args As EHandleEventTypes)

        Select Case args
            Case EHandleEventTypes.CreateNewEdit, EHandleEventTypes.CreateNew
                ' A TributeRecordID of 0 means no tribute is linked, so only a pending create is
                ' flagged here.
                If GiftHelper.TributeRecordID = 0 Then
                    'Tribute looks like the constituent pap along with an acknowlegee row.
                    GiftHelper.PendingCreateNewTribute = True
                Else
                    Throw New Exception(Plugin.StringLocalizer.BBString("Tribute record is already linked. If you would like to create a new record, please unlink this one first."))
                End If
            Case EHandleEventTypes.Open, EHandleEventTypes.FindExisting
                GiftHelper.OpenAdvancedTribute()
            Case EHandleEventTypes.Unlink
                ' Tribute IDs are reset only after the user confirms.
                If MsgBox(RESET_LINK_TRIBUTE, MsgBoxStyle.YesNo, Plugin.SessionContext.MsgBoxCaption) = MsgBoxResult.Yes Then
                    ResetTributeIDs()
                End If
        End Select

        UpdateTransactionData()
        BuildTributeGrid()
    End Sub
#End Region

#Region "BNK"

    ''' <summary>
    ''' New and find/open both go through ShowBankForm and store the returned ID in
    ''' GiftHelper.BankID; the transaction is then saved and the bank grid rebuilt.
    ''' </summary>
    Private Sub HandleEvent_ConstitBank(ByVal args As EHandleEventTypes)

        Select Case args
            Case EHandleEventTypes.CreateNew, EHandleEventTypes.CreateNewEdit
                'Special CASE Bank form is created in either the constituent or the new constituent adapter 
                GiftHelper.BankID = ShowBankForm(0)
            Case EHandleEventTypes.FindExisting, EHandleEventTypes.Open
                'Special case open finds the bank form is created in either the constituent or the new constituent adapter 
                Dim constitID As Integer = GiftHelper.GetBankIDFromRouting(GiftHelper.DirectDebitInformation.RoutingNumber)
                GiftHelper.BankID = ShowBankForm(constitID)

        End Select

        UpdateTransactionData()
        BuildConstitBankGrid()
    End Sub

    ''' <summary>
    ''' Opens the host's bank record (a new one when bankID is 0) in its modal form and returns the
    ''' bank's ID once the form closes (0 when a new bank was not saved).
    ''' </summary>
    Private Function ShowBankForm(ByVal bankID As Integer) As Integer
        Dim bank As New Eltelix.PIA.RE7.RELibB.CBankClass
        bank.Init(Plugin.SessionContext)
        Try
            ' Only a positive ID is loaded; 0 leaves the object as a new bank.
            If bankID > 0 Then bank.Load(bankID, False)
            Dim miscui As IBBMiscUI = New Eltelix.PIA.RE7.RELibUI.CMiscUIClass
            miscui.Init(Plugin.SessionContext)
            miscui.ShowUIForDataObjectO(bbDataObjConstants.eBank, bank, True, 0, Nothing, Nothing)
            miscui.CloseDown()
            ' Val gives 0 for an empty or non-numeric ID field, so an unsaved new bank returns 0
            ' instead of throwing.
            Return CInt(Val(bank.Fields(Eltelix.PIA.RE7.RELibB.EBANKFields.ID)))
        Finally
            ' The bank object is closed in Finally, after its ID has been read.
            bank.CloseDown()
        End Try
    End Function

    ''' <summary>
    ''' Removes a trailing " (digits)" from a bank name. Example: "Main Street Bank (402)" returns
    ''' "Main Street Bank". The pattern is not anchored and .* is greedy, so "A (1) (2)" returns "A
    ''' (1)" and "Bank ()" returns "Bank"; a name without the pattern comes back unchanged.
    ''' </summary>
    Private Function StripSortCode(ByVal bankName As String) As String
        Dim oMatch As Match
        oMatch = Regex.Match(bankName, "(.*) \(\d*\)")
        If oMatch.Success = True Then
            Return oMatch.Groups(1).ToString
        Else
            Return bankName
        End If

    End Function

#End Region

#Region "Update Transaction"

    ''' <summary>
    ''' Shared save step used by the handlers here after a change: Transaction is re-initialised
    ''' with the current plugin and type, UpdateProviders runs, then Save is called with True; the
    ''' commit result is only held in a local.
    ''' </summary>
    Private Sub UpdateTransactionData()
        With Me.Transaction
            .Init(Plugin, TransactionType)
            UpdateProviders()
            Dim commitResult As Integer
            .Save(commitResult, True)
        End With
    End Sub

#End Region

#Region "Extra"

    ''' <summary>
    ''' The getter ignores any earlier Set: each read replaces moUserOption with fresh options from
    ''' BatchNumber and LoadDefaults, with automatch off, profile data rejected, errors prompted and
    ''' unlinked records failing.
    ''' </summary>
    Private Property UserOptions() As TransactionProcessingOptions

        Set(ByVal value As TransactionProcessingOptions)
            moUserOption = value
        End Set

        Get
            moUserOption = New TransactionProcessingOptions
            With moUserOption
                .Automatch = False

                .BatchNumber = BatchNumber
                .LoadDefaults = LoadDefaults
                .ProfileDataAction = TransactionProcessor.EProfileDataAction.Reject
                .PromptErrors = True

                .UnlinkedRecordAction = TransactionProcessor.EUnlinkedRecordAction.Fail

            End With
            Return moUserOption
        End Get
    End Property

#End Region


#Region "Validate"

    ''' <summary>
    ''' Checks apply only when the constituent panel is shown. A visible, non-blank code combo must
    ''' name an existing code table entry or the result is False; a blank combo passes.
    ''' </summary>
    Private Function ValidateUserInput() As Boolean
        Dim bResult As Boolean = True


        If Me.mMatchingPanels.Contains(ETransactionMatchingPanel.Constituent) Then
            If ComboBoxConstitCode.Visible Then 'lors 036895
                If Not String.IsNullOrWhiteSpace(ComboBoxConstitCode.Text) Then
                    If Not CodeTable.IsTableEntry(Plugin, ECodeTableNumbers.BBREECodeTableTenConstituentCodeTable, ComboBoxConstitCode.Text) Then
                        bResult = False
                    End If
                End If
            End If

            ' Besides validating, this adds the acknowledgee's country to the country table when
            ' missing; it needs a gift helper with a tribute and an acknowledgee.
            If (moGiftHelper IsNot Nothing) AndAlso moGiftHelper.HasTribute AndAlso moGiftHelper.TributeInformation.Acknowledgee IsNot Nothing Then
                CodeTable.EnsureTableEntry(Plugin, ECodeTableNumbers.AddressTableCountryTable, moGiftHelper.TributeInformation.Acknowledgee.Address.Country, False)
            End If

        End If

        Return bResult
    End Function


#End Region

#Region "Handle and Process Key Events"

    ''' <summary>
    ''' Maps F7, Ctrl+N, Ctrl+Shift+N and Ctrl+O in the match text boxes to actions, tested in that
    ''' order, so F7 wins over any modifier; any other key exits. Read-only transactions ignore all
    ''' keys. Exceptions from the handlers are caught here and shown through the plugin.
    ''' </summary>
    Private Sub TextBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBoxMatch_Constit.KeyUp, TextBoxMatch_Tribute.KeyUp, TextBoxMatch_Bank.KeyUp, TextBoxMatch_Designation.KeyUp, TextBoxMatch_MatchingGift.KeyUp, TextBoxMatch_Event.KeyUp
        Try

            'Begin:  F7, Shift+F7, Ctrl+O
            'Check this before making the call.

            If Me.TransactionIsReadonly Then
                Exit Sub
            End If

            'F7
            Dim bIsF7 As Boolean = (e.KeyCode = Windows.Forms.Keys.F7)
            Dim bIsCreateNew As Boolean = (e.Control AndAlso e.KeyCode = Windows.Forms.Keys.N)
            Dim bIsCreateNewEdit As Boolean = (e.Control AndAlso e.Shift AndAlso e.KeyCode = Windows.Forms.Keys.N)
            Dim bIsOpen As Boolean = (e.Control AndAlso e.KeyCode = Windows.Forms.Keys.O)
            Dim bIsShift As Boolean = (e.Shift)

            Dim eAction As EHandleEventTypes

            If bIsF7 Then
                eAction = EHandleEventTypes.FindExisting
            ElseIf bIsCreateNew Then
                eAction = EHandleEventTypes.CreateNew
            ElseIf bIsCreateNewEdit Then
                eAction = EHandleEventTypes.CreateNewEdit
            ElseIf bIsOpen Then
                eAction = EHandleEventTypes.Open
            Else
                Exit Sub
            End If

            If sender Is TextBoxMatch_Constit Then
                ' bIsShift is only used here: Shift with F7 in the constituent box switches to the
                ' legacy search.
                If eAction = EHandleEventTypes.FindExisting AndAlso bIsShift Then
                    'Extra special  - uses old find constituent.
                    eAction = EHandleEventTypes.FindExisting_Legacy
                End If

                HandleEvent_Constituent(eAction)

            ElseIf sender Is TextBoxMatch_Tribute Then
                HandleEvent_Tribute(eAction)

            ElseIf sender Is TextBoxMatch_Bank Then
                HandleEvent_ConstitBank(eAction)
            ElseIf sender Is TextBoxMatch_Designation Then
                HandleEvent_Funds(eAction)
            ElseIf sender Is TextBoxMatch_Event Then
                HandleEvent_Events(eAction)
            End If

        Catch ex As Exception
            Plugin.HandleException(ex, Plugin.SessionContext.MsgBoxCaption, IsBulkProcessing)


        End Try

    End Sub


#Region "Deprecated"

    ''' <summary>
    ''' This method is invoked when the user click the link in a status field.
    ''' </summary>
    ''' <param name="sender">The LinkLabel.</param>
    ''' <param name="e">The event details.</param>
    ''' <remarks>
    ''' Sets the LinkLabel.LinkVisited value to True and opens the URL.
    ''' </remarks>
    Private Sub LinkLabelPageLink_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        ' Other senders are ignored; the URL comes from the label's Tag.
        If TypeOf sender Is LinkLabel Then
            Dim lbl = DirectCast(sender, LinkLabel)
            lbl.LinkVisited = True
            System.Diagnostics.Process.Start(lbl.Tag)
        End If
    End Sub

#End Region

#End Region

#Region "Status Bar Support"

    ''' <summary>
    ''' Constituent and tribute boxes advertise find, create and open; bank and matching-gift boxes
    ''' only find and open; the event box gets a no-create hint.
    ''' </summary>
    Private Sub TextBoxMatch_GotFocus(sender As Object, e As EventArgs) Handles TextBoxMatch_Constit.GotFocus, TextBoxMatch_Tribute.GotFocus
        SetStatusBarText(LINK_TEXT_TOOLTIP_F7 & " " & LINK_TEXT_TOOLTIP_CTRLN & " " & LINK_TEXT_TOOLTIP_CTRLO)
    End Sub

    Private Sub TextBoxMatchGift_GotFocus(sender As Object, e As EventArgs) Handles TextBoxMatch_Bank.GotFocus, TextBoxMatch_MatchingGift.GotFocus
        SetStatusBarText(LINK_TEXT_TOOLTIP_F7 & " " & LINK_TEXT_TOOLTIP_CTRLO)
    End Sub

    Private Sub TextBoxMatchEvent_GotFocus(sender As Object, e As EventArgs) Handles TextBoxMatch_Event.GotFocus
        SetStatusBarText(LINK_TEXT_TOOLTIP_F7_NO_CREATE)
    End Sub

    ''' <summary>
    ''' An empty string makes SetStatusBarText fall back to the default text.
    ''' </summary>
    Private Sub TextBoxMatch_LostFocus(sender As Object, e As EventArgs) Handles TextBoxMatch_Constit.LostFocus, TextBoxMatch_Tribute.LostFocus, TextBoxMatch_Bank.LostFocus, TextBoxMatch_Designation.LostFocus, TextBoxMatch_MatchingGift.LostFocus, TextBoxMatch_Event.LostFocus
        SetStatusBarText("")
    End Sub

    Private Sub TextBoxMatch_Designation_GotFocus(sender As Object, e As EventArgs) Handles TextBoxMatch_Designation.GotFocus
        SetStatusBarText("Press F7 to search and link fund. Press Ctrl+O to open gift fund details.")
    End Sub

    ''' <summary>
    ''' Truncates the status bar text based on the length of the controll
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Private Sub SetStatusBarText(value As String)

        If String.IsNullOrEmpty(value) Then
            currentStatusBarText = defaultStatusBarText
        Else
            currentStatusBarText = value
        End If
        ToolStripStatusLabel1.ToolTipText = currentStatusBarText

        ' MeasureText with ModifyString rewrites the measured string in place to the ellipsised
        ' form that fits the label size; working on a copy keeps currentStatusBarText whole, so
        ' the tooltip and later resizes still have the full text.
        Dim shortStatusBar As String = String.Copy(currentStatusBarText)
        ToolStripStatusLabel1.Text = shortStatusBar
        TextRenderer.MeasureText(ToolStripStatusLabel1.Text, ToolStripStatusLabel1.Font, ToolStripStatusLabel1.Size,
                                 TextFormatFlags.EndEllipsis Or TextFormatFlags.ModifyString)
    End Sub

    ''' <summary>
    ''' Each resize starts again from the full text and re-truncates it for the new label size, so
    ''' widening the control shows more of it.
    ''' </summary>
    Private Sub ctrl_TransactionProcessor_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        'When the ctrl is resized, maintain the meaningful part of the status text at the end of the strip
        ToolStripStatusLabel1.Text = String.Copy(currentStatusBarText)
        TextRenderer.MeasureText(ToolStripStatusLabel1.Text, ToolStripStatusLabel1.Font, ToolStripStatusLabel1.Size,
                                 TextFormatFlags.EndEllipsis Or TextFormatFlags.ModifyString)
    End Sub

#End Region

    ''''''Bug fix 22622 PS 2835
    Private Function RetrieveRegistrationItemsByGiftId(ByVal eventid As Integer, ByVal giftId As Integer) As List(Of EventAttendee)

        ' Returns an empty list unless both IDs are positive; otherwise reads distinct attendee
        ' rows for one Luminate gift and RE event, with ISNULL defaults for missing values and
        ' both IDs passed as parameters.
        Dim eventAttendeeLst As New List(Of EventAttendee)

        If (eventid > 0 AndAlso giftId > 0) Then
            Dim odb As New REDataBaseAccess(Plugin.SessionContext)
            ' Columns are read by position below, so the select list must stay in the order ticket
            ' type, amount, count, survey data, Luminate ID, event ID.
            Dim strSQL As String = "select distinct isnull(tickettype,'')  , isnull(amounttotal,0), isnull(counttype,0) , isnull(surveydata,'') , isnull(luminateid,0) , isnull(reeventid,0) from LuminateEventAttendee (nolock) where LuminateGiftID=@LUMINATEID and reeventid=@REEVENTID"

            odb.OpenConnection(REDataBaseAccess.EConnectionType.User)
            Using sqlConnection As SqlConnection = odb.SQLConnection

                Using sqlCommmand As SqlCommand = sqlConnection.CreateCommand()
                    sqlCommmand.CommandType = CommandType.Text
                    sqlCommmand.CommandText = strSQL
                    sqlCommmand.Parameters.AddWithValue("@LUMINATEID", giftId)
                    sqlCommmand.Parameters.AddWithValue("@REEVENTID", eventid)
                    Using sqlReader As SqlDataReader = sqlCommmand.ExecuteReader()

                        Do While (sqlReader.Read())

                            Dim eventAttendee As New EventAttendee
                            eventAttendee.TicketType = sqlReader.GetString(0)
                            eventAttendee.AmountTotal = Convert.ToDecimal(sqlReader.GetString(1))
                            eventAttendee.CountType = Convert.ToInt32(sqlReader.GetString(2))
                            eventAttendee.SurveyData = sqlReader.GetString(3)
                            eventAttendee.LuminateID = Convert.ToInt32(sqlReader.GetString(4))
                            eventAttendee.EventID = sqlReader.GetInt32(5)
                            eventAttendeeLst.Add(eventAttendee)
                        Loop
                    End Using
                End Using
            End Using
            odb.CloseConnection()
        End If
        Return eventAttendeeLst
    End Function

    ''' <summary>
    ''' Same query and mapping as RetrieveRegistrationItemsByGiftId, but filtered by interaction ID
    ''' instead of Luminate gift ID.
    ''' </summary>
    Private Function RetrieveRegistrationItems(ByVal eventId As Integer, ByVal interactionId As Integer) As List(Of EventAttendee)
        Dim eventAttendeeLst As New List(Of EventAttendee)
        If (eventId > 0 AndAlso interactionId > 0) Then
            Dim odb As New REDataBaseAccess(Plugin.SessionContext)
            Dim strSQL As String = "select distinct isnull(tickettype,'')  , isnull(amounttotal,0), isnull(counttype,0) , isnull(surveydata,'') , isnull(luminateid,0) , isnull(reeventid,0) from LuminateEventAttendee (nolock) where interactionid=@INTERACTIONID and reeventid=@REEVENTID"
            odb.OpenConnection(REDataBaseAccess.EConnectionType.User)
            Using sqlConnection As SqlConnection = odb.SQLConnection
                Using sqlCommmand As SqlCommand = sqlConnection.CreateCommand()
                    sqlCommmand.CommandType = CommandType.Text
                    sqlCommmand.CommandText = strSQL
                    sqlCommmand.Parameters.AddWithValue("@INTERACTIONID", interactionId)
                    sqlCommmand.Parameters.AddWithValue("@REEVENTID", eventId)
                    Using sqlReader As SqlDataReader = sqlCommmand.ExecuteReader()
                        Do While (sqlReader.Read())
                            Dim eventAttendee As New EventAttendee
                            eventAttendee.TicketType = sqlReader.GetString(0)
                            eventAttendee.AmountTotal = Convert.ToDecimal(sqlReader.GetString(1))
                            eventAttendee.CountType = Convert.ToInt32(sqlReader.GetString(2))
                            eventAttendee.SurveyData = sqlReader.GetString(3)
                            eventAttendee.LuminateID = Convert.ToInt32(sqlReader.GetString(4))
                            eventAttendee.EventID = sqlReader.GetInt32(5)
                            eventAttendeeLst.Add(eventAttendee)
                        Loop
                    End Using
                End Using
            End Using
            odb.CloseConnection()

        End If
        Return eventAttendeeLst
    End Function

    ''' <summary>
    ''' Actions the HandleEvent_ methods accept; TextBox_KeyUp produces all of them except Unlink.
    ''' </summary>
    Private Enum EHandleEventTypes
        FindExisting = 0
        FindExisting_Legacy = 1
        CreateNew = 2
        CreateNewEdit = 3
        Open = 4
        Unlink = 5
    End Enum

    Private Enum ELinkStatus
        Linked = 0
        Automatched = 1
        NotLinked = 2
        LinkOptional = 3
    End Enum

    ''' <summary>
    ''' Panels held in mMatchingPanels; the constituent panel gates ValidateUserInput and the bank
    ''' panel gates ClearConstitBank.
    ''' </summary>
    Private Enum ETransactionMatchingPanel
        Constituent = 0
        Tribute = 1
        MatchingGift = 2
        ConstituentBank = 3
        [Event] = 4
        Designations = 5
    End Enum


End Class
