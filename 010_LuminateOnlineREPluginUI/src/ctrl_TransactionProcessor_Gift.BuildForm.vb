' Builds the gift transaction processor form and writes its edits back to the transaction.
' LoadForm stamps the record ID onto the gift or registration-fee objects and trims the tab pages.
' It then calls BuildProviders, which turns the donor into constituent data and queues matching
' panels. BuildForm builds each queued panel into FlowLayoutPanel1. UpdateProviders copies the
' constituent, code and origin data back into the transaction object before saving. The shared
' fields mMatchingPanels, moConstitData, moConstituent, miConstituentCode and ConstituentID tie
' these steps together, so BuildProviders has to run before BuildForm.
Imports Eltelix.Web.Content.Common

Imports Eltelix.WebServices.DTO.RE.Common.FinancialTransactions
Imports Eltelix.WebServices.Adapter
Imports Eltelix.WebServices.DTO
Imports Eltelix.WebServices.DTO.RE.GiftsAndPledges
Imports Eltelix.WebServices.DTO.RE.Constituent
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports Providers = Eltelix.WebServices.Adapter
Imports Eltelix.PIA.RE7.RELibB
Imports Newtonsoft.Json
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.BBInterfaces


Partial Public Class ctrl_TransactionProcessor_Gift
    Inherits UserControl
    Implements IPluginTransactionProcessor
    Implements ISupportsResolveAndContinue
    Implements IPluginBatchTransactionProcessor

#Region " Form Controls "

#Region " Form Procedures "

    '*************************************************************************************************************
    ' Form Procedures
    '
    ' The following section contains the majority of the logic for this form

#Region " Property Backers "

    Public Property BatchNumber() As String Implements IPluginBatchTransactionProcessor.BatchNumber
        Get
            Return _BatchNumber
        End Get
        Set(ByVal value As String)
            _BatchNumber = value
        End Set
    End Property

    Public Property LoadDefaults() As Boolean Implements IPluginBatchTransactionProcessor.LoadDefaults
        Get
            Return _LoadDefaults
        End Get
        Set(ByVal value As Boolean)
            _LoadDefaults = value
        End Set
    End Property

#End Region ' Property Backers

#Region " ISupportsResolveAndContinue "

    ''' <summary>
    ''' Gets or sets the result of the Resolve and Continue transaction form. 
    ''' </summary>
    ''' <value>The result of the Resolve and Continue form.</value>
    ''' <remarks>
    ''' The containing plug in will provide the value back after either being polled from the <see cref="ResolveAndContinueDialogResult" />
    ''' property or simply replacing a handler for the <see cref="RalsaTec.ResolveAndContinueDialog.Complete"/> event.
    ''' </remarks>
    Public Property ResolveAndContinueDialogResult As TransactionProcessor.EResolveAndContinueDialogResult _
      Implements ISupportsResolveAndContinue.ResolveAndContinueDialogResult

    ''' <summary>
    ''' Gets or sets the display mode of the Transaction Processor.
    ''' </summary>
    ''' <value>The control's mode.</value>
    ''' <remarks>
    ''' The plugin will use this information to set the form/usercontrol as read only or editable.
    ''' </remarks>
    Public Property ResolveAndContinueFormDisplayMode _
       As TransactionProcessor.EResolveAndContinueFormDisplayMode Implements ISupportsResolveAndContinue.ResolveAndContinueFormDisplayMode

#End Region ' ISupportsResolveAndContinue

    Public Property IsFirstClassTransaction As Boolean Implements IPluginTransactionProcessor.IsFirstClassTransaction

    ''' <summary>
    ''' Form loading, Runs each time the form is loaded.
    ''' </summary>
    Public Sub LoadForm() Implements IPluginTransactionProcessor.LoadForm

        ' The control stays hidden while tabs and panels are rebuilt and is shown again at the end
        ' of this method, so the user never sees a half-built form.
        Me.Visible = False
        transactionNameSingular = TransactionType.Name
        ' TrimEnd removes every trailing "s" character, so a type name of "Gifts" gives "Gift";
        ' the result is used in the toolbar tooltips and status text below.
        transactionNameSingular = transactionNameSingular.TrimEnd("s")

        ' Everything that reads the transaction needs both values; without them only the tooltips,
        ' status text and visibility are set.
        If Me.Transaction IsNot Nothing AndAlso TransactionType IsNot Nothing Then

            ' Load ControlPanels
            Dim bIsAttendee As Boolean = False
            If GiftsAndRegistrationsTransactionType.IsGiftTransaction(Me.Transaction.TransactionType) Then
                Dim giftTransaction As Providers.RE.LO.Data.GiftTransaction = _
                        Me.Transaction.GetDorrivoTransactionObject(Of Providers.RE.LO.Data.GiftTransaction)
                ' The record ID is stamped on both the gift and its donor, so the back-office ID
                ' stays with the object that is later saved.
                giftTransaction.RERecordID = Me.Transaction.RecordID
                giftTransaction.Donor.BackOfficeID = Me.Transaction.RecordID

                ' A gift that lists related attendees keeps the Registrations tab, and
                ' BuildProviders also uses this flag to add the Event panel.
                If (Not String.IsNullOrEmpty(giftTransaction.Gift.RelatedAttendees)) Then
                    bIsAttendee = True
                End If
                If TabControl1.TabPages.Contains(TabPageRegistrations) And Not bIsAttendee Then
                    TabControl1.TabPages.Remove(TabPageRegistrations)
                End If
            ElseIf String.Equals(Me.Transaction.TransactionType, "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", StringComparison.OrdinalIgnoreCase) Then
                ' For this registration type the donor lives on the registration fee, which is a
                ' GiftTransaction, so the record ID is stamped there.
                Dim regFeeTrans As Providers.RE.LO.Data.GiftTransaction = _
                                        Me.Transaction.GetDorrivoTransactionObject(Of Providers.RE.LO.Data.TeamRaiserRegistrationTransaction).RegistrationFee
                regFeeTrans.RERecordID = Me.Transaction.RecordID
                regFeeTrans.Donor.BackOfficeID = Me.Transaction.RecordID
                ' The extra gift is optional and is only stamped when the registration carries
                ' one.
                If Me.Transaction.GetDorrivoTransactionObject(Of Providers.RE.LO.Data.TeamRaiserRegistrationTransaction).ExtraGift IsNot Nothing Then
                    Dim extraTran As Providers.RE.LO.Data.GiftTransaction = _
                                        Me.Transaction.GetDorrivoTransactionObject(Of Providers.RE.LO.Data.TeamRaiserRegistrationTransaction).ExtraGift
                    extraTran.RERecordID = Me.Transaction.RecordID
                    extraTran.Donor.BackOfficeID = Me.Transaction.RecordID
                End If

            ElseIf String.Equals(Me.Transaction.TransactionType, "C35B3AFF-E7F3-4940-9F22-914A61982D6F", StringComparison.OrdinalIgnoreCase) Then
                ' Same stamping as the branch above, for the calendar event registration object.
                Dim regFeeTrans As Providers.RE.LO.Data.GiftTransaction = _
                                        Me.Transaction.GetDorrivoTransactionObject(Of Providers.RE.LO.Data.LOCalendarEventRegistrationTransaction).RegistrationFee
                regFeeTrans.RERecordID = Me.Transaction.RecordID
                regFeeTrans.Donor.BackOfficeID = Me.Transaction.RecordID
                If Me.Transaction.GetDorrivoTransactionObject(Of Providers.RE.LO.Data.LOCalendarEventRegistrationTransaction).ExtraGift IsNot Nothing Then
                    Dim extraTran As Providers.RE.LO.Data.GiftTransaction = _
                                        Me.Transaction.GetDorrivoTransactionObject(Of Providers.RE.LO.Data.LOCalendarEventRegistrationTransaction).ExtraGift
                    extraTran.RERecordID = Me.Transaction.RecordID
                    extraTran.Donor.BackOfficeID = Me.Transaction.RecordID
                End If
            Else
                ' Any other transaction type has no registration data, so its Registrations tab is
                ' dropped.
                If TabControl1.TabPages.Contains(TabPageRegistrations) Then
                    TabControl1.TabPages.Remove(TabPageRegistrations)
                End If
            End If
            ' Without the events product the Registrations tab is removed whatever the branches
            ' above decided.
            If Not Plugin.ProductIsEvents Then
                If TabControl1.TabPages.Contains(TabPageRegistrations) Then
                    TabControl1.TabPages.Remove(TabPageRegistrations)
                End If
            End If

            ' The helper must exist before BuildForm, because BuildConstituent uses it to build
            ' the linked constituent's text block.
            moConstituentHelper = New ConstituentHelper(Plugin)
            ' BuildProviders fills mMatchingPanels and the constituent data that BuildForm reads,
            ' so the two calls must stay in this order.
            BuildProviders(bIsAttendee)
            BuildForm()

        End If

        If Not TransactionIsReadonly AndAlso GiftHelperIsInitialized Then
            TransactionIsReadonly = False
        End If

        If Me.Transaction IsNot Nothing AndAlso TransactionType IsNot Nothing Then
            ' Toolbar visibility and enablement are set only after the panels exist, using the
            ' current Resolve and Continue display mode.
            ConfigureToolstripContext(ResolveAndContinueFormDisplayMode)
        End If

        ' With a singular name of "Gift", the tooltip reads "Process Gift" followed by a line
        ' saying the gift will be marked as processed.
        ToolStripButton_Complete.ToolTipText = "Process " & transactionNameSingular & vbNewLine & transactionNameSingular & " will be marked as processed upon successful completion"
        ToolStripMenuItem_DoNotMarkCompleted.ToolTipText = "Save Changes" & vbNewLine & "The " & transactionNameSingular.ToLower & " data and corresponding links will be saved."
        defaultStatusBarText = "Luminate Online " & transactionNameSingular
        SetStatusBarText(defaultStatusBarText)

        Me.Visible = True
        ' mbFormLoaded becomes True only after every step above has run.
        mbFormLoaded = True

    End Sub

    Private Sub BuildForm()

        ' Panels are built and placed in the same order in which BuildProviders queued them.
        LoadControlPanels(mMatchingPanels)

    End Sub

    Public Sub ReleaseForm() Implements IPluginTransactionProcessor.ReleaseForm
    End Sub

    Private Sub ctrl_TransactionProcessor_Gift_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub ConfigureToolstripContext(ByVal eMode As TransactionProcessor.EResolveAndContinueFormDisplayMode)
        ' Close, Complete and Delete are shown only in DefaultMode; any other Resolve and Continue
        ' mode hides all three.
        ToolStripButtonClose.Visible = (eMode = TransactionProcessor.EResolveAndContinueFormDisplayMode.DefaultMode)
        ToolStripButton_Complete.Visible = (eMode = TransactionProcessor.EResolveAndContinueFormDisplayMode.DefaultMode)
        ToolStripButtonDeleteTransaction.Visible = (eMode = TransactionProcessor.EResolveAndContinueFormDisplayMode.DefaultMode)

        'if we want readonly then dont let user's use ability to FBL an open constit
        ToolStrip_Bank.Enabled = Not (TransactionIsReadonly)
        ToolStrip_Constit.Enabled = Not (TransactionIsReadonly)
        ToolStrip_Fund.Enabled = Not (TransactionIsReadonly)
        ToolStrip_MatchingGift.Enabled = Not (TransactionIsReadonly)
        ToolStrip_Event.Enabled = Not (TransactionIsReadonly)
        ToolStrip_Tribute.Enabled = Not (TransactionIsReadonly)
        ' Every item on the main toolbar follows the read-only flag except Close, which is
        ' re-enabled so that a read-only form can still be closed.
        For Each ti As ToolStripItem In ToolStrip_Main.Items
            ti.Enabled = Not TransactionIsReadonly
            'dont need to prevent closing
            If ti Is ToolStripButtonClose Then
                ti.Enabled = True
            End If
        Next
    End Sub

    ' Controller DataType Flags

    Private Sub BuildProviders(Optional isAttendee As Boolean = False)

        ' This holds the donor's constituent code from a gift or registration; it stays 0 for a
        ' plain constituent transaction.
        Dim miConstitCode As Integer = 0
        ' A constituent transaction already carries constituent data, so that data and its origin
        ' are used directly with no donor conversion.
        If TypeOf (TransactionType) Is ConstituentTransactionType Then
            Dim constituentTransaction As ConstituentTransaction = CType(Me.Transaction.DorrivoTransactionObject, ConstituentTransaction)
            Dim encryptionHelper As New CyneVik.RELOEncryption()
            ' The key comes from the plugin session and is handed to ConstituentDataProvider
            ' together with the constituent data.
            Dim encryptionKey = encryptionHelper.GetEncryptionKey(Plugin.SessionContext)
            mOriginInfo = constituentTransaction.Origin
            moConstitData = constituentTransaction.Data
            moConstituent = New ConstituentDataProvider(moConstitData, encryptionKey)
            constituentTransaction = Nothing

        End If

        ' Gifts and both registration types keep their donor on a GiftTransaction, so they share
        ' one conversion path.
        If GiftsAndRegistrationsTransactionType.IsGiftTransaction(Me.Transaction.TransactionType) OrElse
           String.Equals(Me.Transaction.TransactionType, "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(Me.Transaction.TransactionType, "C35B3AFF-E7F3-4940-9F22-914A61982D6F", StringComparison.OrdinalIgnoreCase) Then
            'determine which kind of Transaction this is and where to get the Donor from
            Dim giftInfoTransaction As Providers.RE.LO.Data.GiftTransaction
            ' The donor is taken from the gift itself for gift types, and from the registration
            ' fee for the two registration types.
            If GiftsAndRegistrationsTransactionType.IsGiftTransaction(Me.Transaction.TransactionType) Then
                giftInfoTransaction = Me.Transaction.GetDorrivoTransactionObject(Of Providers.RE.LO.Data.GiftTransaction)
            ElseIf String.Equals(Me.Transaction.TransactionType, "C35B3AFF-E7F3-4940-9F22-914A61982D6F", StringComparison.OrdinalIgnoreCase) Then
                giftInfoTransaction = Me.Transaction.GetDorrivoTransactionObject(Of Providers.RE.LO.Data.LOCalendarEventRegistrationTransaction).RegistrationFee
            Else
                giftInfoTransaction = Me.Transaction.GetDorrivoTransactionObject(Of Providers.RE.LO.Data.TeamRaiserRegistrationTransaction).RegistrationFee
            End If

            'GetConstitData  (inline fill and conversion)
            Dim encryptionHelper As New CyneVik.RELOEncryption()
            Dim encryptionKey = encryptionHelper.GetEncryptionKey(Plugin.SessionContext)
            ' The donor is converted into constituent data, which the provider below wraps for
            ' field lookups and display.
            moConstitData = ConstituentHelper.CreateConstitDataFromDonorData(Plugin, giftInfoTransaction.Donor)
            'build donor provider and add it to the matching helper
            moConstituent = New ConstituentDataProvider(moConstitData, encryptionKey)
            ' The donor's code is kept aside and is used only if no constituent code is already
            ' set (see the end of this method).
            miConstitCode = giftInfoTransaction.Donor.ConstituentCodeID

            'controler has LO tran data, origin info, giftinfo and Receipt, moConstituent(constit data), constit codes
            mOriginInfo = giftInfoTransaction.Origin
            ' moGiftInformation and PhoneTypeInformation are copied off before the transaction
            ' reference is dropped.
            moGiftInformation = giftInfoTransaction.Gift
            PhoneTypeInformation = giftInfoTransaction.Donor.PhoneTypes

            giftInfoTransaction = Nothing

            'add panels in right order to get them in the right order on the form
            AddMatchingPanel(ETransactionMatchingPanel.Constituent)
            If GiftHelper.HasTribute Then
                AddMatchingPanel(ETransactionMatchingPanel.Tribute)
            End If
            ' AndAlso binds tighter than Or here. The Event panel is added when the events product
            ' is present and the registration helper has either kind of registration information,
            ' or when the product is present and the gift relates to attendees.
            If (Plugin.ProductIsEvents AndAlso TREventRegistrationHelper IsNot Nothing AndAlso _
                    (TREventRegistrationHelper.CalendarEventRegistrationInformation IsNot Nothing _
                     Or TREventRegistrationHelper.EventRegistrationInformation IsNot Nothing)) _
                    Or ((Plugin.ProductIsEvents) AndAlso (isAttendee)) Then
                AddMatchingPanel(ETransactionMatchingPanel.Event)
                SetEventNameInRegistration()
            End If
            ' Designations are shown for a gift with designations, and also for an event
            ' registration that carries an extra gift.
            If GiftHelper.HasDesignations OrElse (TREventRegistrationHelper IsNot Nothing AndAlso
                                                  TREventRegistrationHelper.EventRegistrationInformation IsNot Nothing AndAlso
                                                  TREventRegistrationHelper.EventRegistrationInformation.ExtraGift IsNot Nothing) Then
                AddMatchingPanel(ETransactionMatchingPanel.Designations)
            End If
            If GiftHelper.HasConstitBankInfo Then
                AddMatchingPanel(ETransactionMatchingPanel.ConstituentBank)
            End If

        End If

        ' An existing constituent code is kept and only a 0 is replaced. For example,
        ' miConstituentCode = 0 and a donor code of 12 gives 12, and the code combo is then shown.
        If miConstituentCode = 0 Then
            miConstituentCode = miConstitCode
        End If

        ' Only a positive code turns on the constituent code display; this method never sets the
        ' flag back to False.
        If miConstituentCode > 0 Then
            mbShowConstituentCodes = True
        End If

    End Sub

    Private Sub UpdateProviders()

        ' For this type the provider's current constituent data and the origin are written
        ' straight back onto the constituent transaction.
        If String.Equals(Me.Transaction.TransactionType, "DCEAFCC7-0290-488e-A194-953DE66D6AAB", StringComparison.OrdinalIgnoreCase) Then
            'move donor info back into the dorrivo gift object prior to saving
            Dim constituentTransaction As _
                  ConstituentTransaction = Me.Transaction.GetDorrivoTransactionObject(Of ConstituentTransaction)
            constituentTransaction.Data = moConstituent.ConstituentData
            constituentTransaction.Origin = mOriginInfo

        End If

        ' For this type the donor is rebuilt from the edited provider data and gets the chosen
        ' code, origin and the gift helper's gift information.
        If String.Equals(Me.Transaction.TransactionType, "9DC7AD6E-BDAD-4704-A719-4610D665B33A", StringComparison.OrdinalIgnoreCase) Then
            'move donor info back into the dorrivo gift object prior to saving
            Dim giftInfoTransaction As Providers.RE.LO.Data.GiftTransaction = _
                  Me.Transaction.GetDorrivoTransactionObject(Of Providers.RE.LO.Data.GiftTransaction)
            giftInfoTransaction.Donor = ConstituentHelper.CreateDonorDataFromConstitData(giftInfoTransaction.Donor, moConstituent)
            giftInfoTransaction.Donor.ConstituentCodeID = miConstituentCode
            giftInfoTransaction.Origin = mOriginInfo
            giftInfoTransaction.Gift = moGiftHelper.mGiftInformation
        End If
        ' For both registration types the donor and code are written into the registration fee,
        ' while the origin and gift are read back from it into the form fields.
        If String.Equals(Me.Transaction.TransactionType, "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", StringComparison.OrdinalIgnoreCase) Then
            Dim giftInfoTransaction As Providers.RE.LO.Data.GiftTransaction =
                                              Me.Transaction.GetDorrivoTransactionObject(Of Providers.RE.LO.Data.TeamRaiserRegistrationTransaction).RegistrationFee
            'move donor info back into the dorrivo gift object prior to saving
            giftInfoTransaction.Donor = ConstituentHelper.CreateDonorDataFromConstitData(giftInfoTransaction.Donor, moConstituent)
            giftInfoTransaction.Donor.ConstituentCodeID = miConstituentCode
            mOriginInfo = giftInfoTransaction.Origin
            moGiftInformation = giftInfoTransaction.Gift

            giftInfoTransaction = Nothing
        ElseIf String.Equals(Me.Transaction.TransactionType, "C35B3AFF-E7F3-4940-9F22-914A61982D6F", StringComparison.OrdinalIgnoreCase) Then
            Dim giftInfoTransaction As Providers.RE.LO.Data.GiftTransaction =
                                              Me.Transaction.GetDorrivoTransactionObject(Of Providers.RE.LO.Data.LOCalendarEventRegistrationTransaction).RegistrationFee
            'move donor info back into the dorrivo gift object prior to saving
            giftInfoTransaction.Donor = ConstituentHelper.CreateDonorDataFromConstitData(giftInfoTransaction.Donor, moConstituent)
            giftInfoTransaction.Donor.ConstituentCodeID = miConstituentCode
            mOriginInfo = giftInfoTransaction.Origin
            moGiftInformation = giftInfoTransaction.Gift

            giftInfoTransaction = Nothing
        End If

    End Sub

    Private Sub AddMatchingPanel(ByVal e As ETransactionMatchingPanel)
        ' The list is created on first use; entries keep their insertion order, which
        ' LoadControlPanels follows.
        If mMatchingPanels Is Nothing Then mMatchingPanels = New List(Of ETransactionMatchingPanel)
        mMatchingPanels.Add(e)
    End Sub

    Private Sub RemoveMatchingPanel(ByVal e As ETransactionMatchingPanel)
        If mMatchingPanels IsNot Nothing Then
            ' List.Remove removes only the first matching entry and does nothing when the value is
            ' absent.
            mMatchingPanels.Remove(e)
        End If
    End Sub

    Private Sub LoadControlPanels(ByVal ePanels As List(Of ETransactionMatchingPanel))
        ' The flow panel is cleared first, so each call replaces the panel set rather than
        ' appending to it.
        FlowLayoutPanel1.Controls.Clear()
        Dim lList As New List(Of Panel)

        If ePanels.Count > 0 Then
            ' Each queued value builds its panel's contents, and the panel is then collected so
            ' that all of them are added in one AddRange, in queue order.
            For Each panel As ETransactionMatchingPanel In ePanels
                Select Case panel
                    Case ETransactionMatchingPanel.Constituent
                        BuildConstituent()
                        lList.Add(PanelConstit)
                    Case ETransactionMatchingPanel.ConstituentBank
                        BuildConstitBankGrid()
                        lList.Add(PanelBank)
                    Case ETransactionMatchingPanel.Designations
                        BuildDesignations()
                        lList.Add(PanelDesignation)
                    Case ETransactionMatchingPanel.Event
                        ' The Event panel is checked against the events product a second time, so
                        ' it is skipped even when it was queued.
                        If Plugin.ProductIsEvents Then
                            BuildEventsGrid()
                            lList.Add(PanelEvent)
                        End If
                    Case ETransactionMatchingPanel.Tribute
                        BuildTributeGrid()
                        lList.Add(PanelTribute)
                End Select
            Next
        End If
        If lList.Count > 0 Then
            FlowLayoutPanel1.Controls.AddRange(lList.ToArray)
        End If

    End Sub

#Region " Subordinate Controls "

    Private Sub BuildConstituent()

        ' The match box is coloured as a required field and is locked when the transaction is
        ' read-only.
        With TextBoxMatch_Constit
            .Enabled = Not (TransactionIsReadonly)
            .BackColor = Plugin.RequiredFieldBackColor
        End With

        LabelAutoMatch_Constit.Visible = True
        ' An existing ConstituentID that is a real constituent, and not one set by an earlier
        ' automatch, is shown as linked with its text block. Otherwise the automatch ID from the
        ' constituent data is tried.
        Dim constitText As String = String.Empty

        'If we have already automatched and the user has reset then we dont need to keep doing it on load
        If ConstituentID > 0 AndAlso CType(Plugin.CommonCode, _CCommonCode).IsConstituent(ConstituentID) AndAlso Not mbConstituentAutomatched Then
            LabelAutoMatch_Constit.Text = LINKED_TEXT
            ToolTip1.SetToolTip(LabelAutoMatch_Constit, TOOLTIP_TEXT_LINKED)
            constitText = moConstituentHelper.BuildConstitBlock(ConstituentID)
        Else
            ' When there is no automatch data, ConstituentID keeps its previous value, and any
            ' value above 0 is then flagged as automatched.
            If Not IsNothing(moConstitData.AutoMatchData) Then _
                    ConstituentID = moConstitData.AutoMatchData.MatchID
            If ConstituentID > 0 Then
                mbConstituentAutomatched = True
                LabelAutoMatch_Constit.Text = AUTOMATCH_TEXT
                ToolTip1.SetToolTip(LabelAutoMatch_Constit, TOOLTIP_TEXT_AUTOMATCHED)
            Else
                ' With no match the label is hidden, and the automatch flag is cleared so later
                ' builds start fresh.
                LabelAutoMatch_Constit.Visible = False
                mbConstituentAutomatched = False
            End If
        End If

        ' ConstituentID is then overwritten by the provider's system ID field. Val turns empty or
        ' non-numeric text into 0, so "" gives 0 and "1234" gives 1234; the header and buttons
        ' below follow this value.
        ConstituentID = Val(moConstituent.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId,
                                                      0, Nothing, ""))

        'always check the GiftHelper First Cuz that is where i put it when i create it.
        If GiftHelper.PendingCreateNewConstituent Then
            ' A pending new constituent takes priority over any linked text, and the donor's own
            ' information is shown instead.
            TextBoxMatch_Constit.Text = "New constituent: " & vbCrLf & moConstituent.BuildDonorInformation(Plugin)
        Else
            TextBoxMatch_Constit.Text = constitText

        End If

        ' A filled box repeats its text as the tooltip; an empty box shows the keyboard hints for
        ' linking instead.
        If Len(TextBoxMatch_Constit.Text) > 0 Then
            'we have infomation so just show the infomation.
            ToolTip1.SetToolTip(TextBoxMatch_Constit, TextBoxMatch_Constit.Text)
        Else
            'no information so show the steps to add info.
            ToolTip1.SetToolTip(TextBoxMatch_Constit, LINK_TEXT_TOOLTIP_F7 & " " & _
                                                      LINK_TEXT_TOOLTIP_CTRLN)
        End If

        ' Automatched takes priority over Linked for the header image; NotLinked is shown only
        ' when there is no ID and no automatch.
        If mbConstituentAutomatched Then
            SetHeaderImage(LabelConstitHeader, ELinkStatus.Automatched)
        Else
            If ConstituentID > 0 Then
                SetHeaderImage(LabelConstitHeader, ELinkStatus.Linked)
            Else
                SetHeaderImage(LabelConstitHeader, ELinkStatus.NotLinked)
            End If
        End If

        ' The code dropdown is loaded with miConstituentCode preselected, and it is blanked when
        ' no code is set so that no stale selection shows.
        CodeTable.LoadCodeTableDD(Plugin, ComboBoxConstitCode, _
        CType(43, ECodeTableNumbers), miConstituentCode)
        If miConstituentCode <= 0 Then ComboBoxConstitCode.Text = String.Empty

        EnableConstitButtons()


    End Sub

    Private Sub EnableConstitButtons()

        ComboBoxConstitCode.Enabled = Not (TransactionIsReadonly)

        ' There are four states. A manual link allows only Reset and Open. An automatch allows
        ' Create, Find and Open but not Reset. A pending new constituent allows only Reset. No
        ' link allows Create and Find.
        If ConstituentID > 0 Then
            If mbConstituentAutomatched Then
                ToolStripButton_CreateNewConstit.Enabled = True
                ToolStripButton_FindConstit.Enabled = True
                ToolStripButton_ResetConstit.Enabled = False
            Else
                ToolStripButton_CreateNewConstit.Enabled = False
                ToolStripButton_FindConstit.Enabled = False
                ToolStripButton_ResetConstit.Enabled = True
            End If
            ToolStripButton_OpenConstit.Enabled = True
        Else
            If GiftHelper.PendingCreateNewConstituent Then
                ToolStripButton_OpenConstit.Enabled = False
                ToolStripButton_CreateNewConstit.Enabled = False
                ToolStripButton_FindConstit.Enabled = False
                ToolStripButton_ResetConstit.Enabled = True
            Else
                ToolStripButton_OpenConstit.Enabled = False
                ToolStripButton_CreateNewConstit.Enabled = True
                ToolStripButton_FindConstit.Enabled = True
                ToolStripButton_ResetConstit.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears the tribute link and the pending-create flag so that the panel reads as unlinked.
    ''' Acknowledgee IDs are cleared only when tribute and acknowledgee information exist.
    ''' </summary>
    Private Sub ResetTributeIDs()
        With GiftHelper
            .PendingCreateNewTribute = False
            .TributeID = 0
            .TributeRecordID = 0

            If .TributeInformation IsNot Nothing AndAlso .TributeInformation.Acknowledgee IsNot Nothing Then
                .TributeInformation.Acknowledgee.AcknowledgeeID = 0
                .TributeInformation.Acknowledgee.LinkedRelationshipID = 0
                .TributeInformation.Acknowledgee.SelfAcknowledge = False
            End If

        End With
    End Sub

    ''' <summary>
    ''' Records whether the relative layout shift below has already been applied to this control
    ''' instance.
    ''' </summary>
    Private mbTributeLayoutShifted As Boolean = False

    Private Sub BuildTributeGrid()

        ' GiftHelper has loaded LO or RE data as needed
        ' Common GUI Build procedure can kick in now

        TextBox_Tribute.Text = GiftHelper.BuildTributeBlockFromLO
        ' The online tribute text is always shown, and the tooltip repeats it so that long text
        ' can be read in full.
        ToolTip1.SetToolTip(TextBox_Tribute, TextBox_Tribute.Text)

        ' The matching controls are used only when the tribute product is present; otherwise only
        ' the online text is shown.
        If Plugin.ProductIsTribute Then

            With TextBoxMatch_Tribute
                .Enabled = Not (TransactionIsReadonly)
                .BackColor = Plugin.RequiredFieldBackColor
            End With

            ' A stored tribute link is kept only when its record is a constituent and the tribute
            ' ID belongs to that record's tributes; any other case resets the IDs.
            If GiftHelper.TributeRecordID > 0 Then
                Dim collibConstitRecord As CRecord = Nothing
                Try
                    'make sure this is a constit and the tributeid is a member
                    If CType(Plugin.CommonCode, _CCommonCode).IsConstituent(GiftHelper.TributeRecordID) Then

                        ' The record is loaded only to test membership and is closed in Finally
                        ' whether or not the load succeeds.
                        collibConstitRecord = New CRecordClass
                        With collibConstitRecord
                            .Init(Plugin.SessionContext)
                            .Load(GiftHelper.TributeRecordID, False)
                            ' When the tribute is not a member, the name is first taken from a
                            ' field of the loaded record and the IDs are then cleared.
                            If .Tributes.IsMember(GiftHelper.TributeID) = False Then
                                GiftHelper.TributeInformation.Name = .Fields _
                                    (CType(59, ERECORDSFields))
                                ResetTributeIDs()
                            End If
                        End With

                    Else
                        ResetTributeIDs()
                    End If
                Catch oEx As Exception
                    ' Any failure is reported (quietly during bulk processing, as IsBulkProcessing
                    ' is passed) and the link is reset, so an unverified link is never shown as
                    ' linked.
                    Plugin.HandleException(oEx, Plugin.SessionContext.MsgBoxCaption, IsBulkProcessing)
                    ResetTributeIDs()
                Finally
                    If collibConstitRecord IsNot Nothing Then
                        collibConstitRecord.CloseDown()
                        collibConstitRecord = Nothing
                    End If
                End Try
            End If

            ' A pending new tribute shows the online data, while an existing link shows the
            ' back-office block.
            If GiftHelper.PendingCreateNewTribute Then
                TextBoxMatch_Tribute.Text = GiftHelper.BuildTributeBlockFromLO
            Else
                TextBoxMatch_Tribute.Text = GiftHelper.BuildTributeBlockFromRE
            End If

            If Len(TextBoxMatch_Tribute.Text) > 0 Then
                'we have infomation so just show the infomation.
                ToolTip1.SetToolTip(TextBoxMatch_Tribute, TextBoxMatch_Tribute.Text)
            Else
                'no information so show the steps to add info.
                ToolTip1.SetToolTip(TextBoxMatch_Tribute,
                    LINK_TEXT_TOOLTIP_F7)
            End If

            ' The header counts as linked for either a verified record or a pending new tribute.
            If GiftHelper.TributeRecordID > 0 OrElse GiftHelper.PendingCreateNewTribute Then
                LabelAutoMatch_Tribute.Text = LINKED_TEXT
                ToolTip1.SetToolTip(LabelAutoMatch_Tribute, TOOLTIP_TEXT_LINKED)
                SetHeaderImage(LabelTributeHeader, ELinkStatus.Linked)
            Else
                LabelAutoMatch_Tribute.Visible = False
                SetHeaderImage(LabelTributeHeader, ELinkStatus.NotLinked)
            End If

            EnableTributeButtons()

        Else

            ' We don't have Tribute installed ... so just show the text
            ToolStrip_Tribute.Visible = False
            LabelLinkedTribute.Visible = False
            LabelAutoMatch_Tribute.Visible = False
            TextBoxMatch_Tribute.Visible = False
            ' With the tribute-only controls hidden, the online text box is widened to fill the
            ' panel.
            TextBox_Tribute.Width = 420
            ' These moves are relative, so they are applied only once per control instance, or
            ' the tribute panel would keep shrinking.
            If Not mbTributeLayoutShifted Then
                LabelTributeOnlineData.Top -= 17
                TextBox_Tribute.Top -= 17
                PanelTribute.Height -= 17
                mbTributeLayoutShifted = True
            End If

        End If

    End Sub

    Private Sub EnableTributeButtons()

        ' Any record ID, tribute ID or pending create counts as existing information. Create is
        ' then disabled and Reset enabled, while Find is always available.
        Dim bSomeInfo As Boolean = GiftHelper.TributeRecordID > 0 OrElse
                                   GiftHelper.TributeID > 0 OrElse
                                   GiftHelper.PendingCreateNewTribute

        ToolStripButton_CreateNewTribute.Enabled = Not (bSomeInfo)
        ToolStripButton_ResetTribute.Enabled = bSomeInfo
        ToolStripButton_FindTribute.Enabled = True

    End Sub

    Private Sub ClearConstitBank()
        ' Clearing the bank ID and rebuilding the grid makes the bank panel show as unlinked
        ' straight away.
        GiftHelper.BankID = 0
        BuildConstitBankGrid()
    End Sub

#End Region ' Subordinate Controls

#End Region ' Form Procedures

#End Region ' Form Controls

End Class
