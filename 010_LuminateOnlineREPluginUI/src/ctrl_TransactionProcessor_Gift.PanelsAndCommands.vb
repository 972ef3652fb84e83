' Builds the bank, registration, event and designation panels of the gift transaction control and
' handles its toolbar commands. Each Build method reads linked IDs from GiftHelper or
' TREventRegistrationHelper, fills a source text box and a match text box, sets their tooltips,
' picks a header link-status image through SetHeaderImage and enables toolbar buttons from those
' same IDs. Toolbar clicks forward to HandleEvent_* methods with an EHandleEventTypes value.
' Completing first creates any pending constituent, then runs SaveTransaction (validate, finish by
' transaction type, update data) and raises TransactionProcessChanged, and it rebuilds the form if
' that fails. CheckForProfileUpdates loads the matched constituent into a hidden constituent
' control to detect profile updates and optionally process them.
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.ExportData
Imports Eltelix.PIA.RE7.EventData
Imports Eltelix.PIA.RE7.SuperData7_2
Imports Eltelix.PIA.RE7.GiftData

Imports ctrl_TransactionProcessor_Constituent = LuminateOnlineREPluginUI.ctrl_TransactionProcessor_Constituent
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Eltelix.WebServices
Imports Eltelix.WebServices.DTO.RE

Partial Public Class ctrl_TransactionProcessor_Gift
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Builds the constit bank grid.
    ''' </summary>
    Private Sub BuildConstitBankGrid()

        ' The match box is styled as a required field and can be edited only while the transaction
        ' is writable.
        With Me.TextBoxMatch_Bank

            ' The second "=" is a comparison, so Enabled is True exactly when
            ' TransactionIsReadonly is False.
            .Enabled = TransactionIsReadonly = False

            .BackColor = Me.Plugin.RequiredFieldBackColor

        End With
        ' Called before either bank block is built and before BankID is read below.
        GiftHelper.LookupBankRelationships()

        Dim sBankAccountInfo As String = String.Empty

        Me.TextBox_Bank.Text = GiftHelper.BuildLOBankBlock()

        Me.ToolTip1.SetToolTip(Me.TextBox_Bank, Me.TextBox_Bank.Text)
        ' The routing lookup always runs, but its result is used only when no bank is linked yet.
        ' Example: BankID 0 and a lookup result of 12 make BankID 12. BankID 5 stays 5.
        Dim readBankIdFromRouting As Integer = GiftHelper.GetBankIDFromRouting(GiftHelper.DirectDebitInformation.RoutingNumber)

        If GiftHelper.BankID <= 0 Then
            GiftHelper.BankID = readBankIdFromRouting
        End If

        ' Built from the BankID that may have just been filled from the routing number. Blank text
        ' means there is no linked bank to show.
        Me.TextBoxMatch_Bank.Text = GiftHelper.BuildREBankBlock(GiftHelper.BankID, GiftHelper.ConstituentBankID)

        ' Non-blank match text shows the linked label and the full block as the tooltip. Otherwise
        ' the label is cleared and the tooltip gives the F7 linking hint.
        If (Me.TextBoxMatch_Bank.Text.Trim.Length > 0) Then
            Me.LabelAutoMatch_Bank.Text = LINKED_TEXT
            Me.ToolTip1.SetToolTip(Me.TextBoxMatch_Bank, Me.TextBoxMatch_Bank.Text)
        Else
            Me.LabelAutoMatch_Bank.Text = String.Empty
            Me.ToolTip1.SetToolTip(Me.TextBoxMatch_Bank, LINK_TEXT_TOOLTIP_F7)
        End If

        ' The header status depends only on BankID. BuildDesignations also sets
        ' LabelMatchGiftHeader, so whichever of the two runs later decides the final image.
        If (GiftHelper.BankID > 0) Then
            Me.SetHeaderImage(LabelMatchGiftHeader, ELinkStatus.Linked)
        Else
            Me.SetHeaderImage(LabelMatchGiftHeader, ELinkStatus.NotLinked)
        End If

        ' Runs last so the buttons reflect the final BankID, including one taken from the routing
        ' number.
        Me.EnableBankButtons()

    End Sub

    ''' <summary>
    ''' Enables the bank context menu items if a bank is not already linked, or disables them if a bank is already linked
    ''' </summary>
    Private Sub EnableBankButtons()
        ' Create New and Open are never enabled together. A BankID of 0 or less enables only
        ' Create New, and a positive one enables only Open.
        Me.ToolStripButton_CreateNewBank.Enabled = Not GiftHelper.BankID > 0
        Me.ToolStripButton_OpenBank.Enabled = GiftHelper.BankID > 0
    End Sub

    ''' <summary>
    ''' Resizes the grid to fit its rows: column header height minus 5, plus each row height.
    ''' Example: a 23-pixel header and three 22-pixel rows give 18 + 66 = 84. The height is
    ''' recomputed from scratch on every add, so repeated adds do not stack up.
    ''' </summary>
    Private Sub DataGridViewRegistrationFields_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles DataGridViewRegistrationFields.RowsAdded

        Me.DataGridViewRegistrationFields.Height = Me.DataGridViewRegistrationFields.ColumnHeadersHeight - 5

        For Each row In Me.DataGridViewRegistrationFields.Rows
            Me.DataGridViewRegistrationFields.Height += row.height
        Next

    End Sub

    ''' <summary>
    ''' Adds a row only when both category and value have text, so blank optional fields produce no
    ''' row. The two array cells fill the category column and then the value column.
    ''' </summary>
    Private Sub AddParticipantAttribute(ByVal category As String, ByVal value As String)
        If Not String.IsNullOrWhiteSpace(value) AndAlso Not String.IsNullOrWhiteSpace(category) Then
            Dim rows(1) As Object
            rows(0) = category
            rows(1) = value
            Me.DataGridViewRegistrationFields.Rows.Add(rows)
        End If
    End Sub

    ''' <summary>
    ''' Shows registration details in one of two places, chosen in priority order. A TeamRaiser
    ''' registration goes in the grid. A calendar registration, or else a gift that carries an event
    ''' ID, goes in the list view. If both stay empty, the Registrations tab is removed.
    ''' </summary>
    Private Sub SetRegistrationInfo()
        ' Clearing first stops repeated calls from duplicating grid rows. The list view is not
        ' cleared here.
        Me.DataGridViewRegistrationFields.Rows.Clear()

        If Not Me.TREventRegistrationHelper Is Nothing AndAlso Not Me.TREventRegistrationHelper.EventRegistrationInformation Is Nothing Then

            Dim TeamraiserRegInfo As TeamRaiserRegistrationTransaction = Me.TREventRegistrationHelper.EventRegistrationInformation

            ' In the TeamRaiser branch only the grid is used, so the list view is hidden.
            Me.registrationListview.Visible = False

            AddParticipantAttribute(TeamRaiserRegistrationTransaction.CompanyNameCategory, TeamraiserRegInfo.CompanyName)
            AddParticipantAttribute(TeamRaiserRegistrationTransaction.ParticipantPageCategory, TeamraiserRegInfo.ParticipantPageURL)
            AddParticipantAttribute(TeamRaiserRegistrationTransaction.TeamNameCategory, TeamraiserRegInfo.TeamName)
            ' A captain gets a "Yes" row. Anyone else gets no captain row at all.
            If TeamraiserRegInfo.IsTeamCaptain Then
                AddParticipantAttribute(TeamRaiserRegistrationTransaction.CaptainCategory, "Yes")
            End If
            AddParticipantAttribute(TeamRaiserRegistrationTransaction.ParticipationTypeCategory, TeamraiserRegInfo.ParticipationType)
            ' Discount amount and code are shown as a pair, and only when the amount is positive.
            If TeamraiserRegInfo.DiscountAmount > 0 Then
                AddParticipantAttribute(TeamRaiserRegistrationTransaction.DiscountAmountCategory, TeamraiserRegInfo.DiscountAmount.ToString)
                AddParticipantAttribute(TeamRaiserRegistrationTransaction.DiscountCodeCategory, TeamraiserRegInfo.DiscountCode)
            End If

            ' A missing Upsells collection is skipped. Otherwise each upsell adds its own row
            ' under the same category.
            If Not TeamraiserRegInfo.Upsells Is Nothing Then
                For Each upsell In TeamraiserRegInfo.Upsells
                    AddParticipantAttribute(TeamRaiserRegistrationTransaction.UpsellCategory, upsell.DisplayValue)
                Next
            End If

            TeamraiserRegInfo = Nothing
        ElseIf Not Me.TREventRegistrationHelper Is Nothing AndAlso Not Me.TREventRegistrationHelper.CalendarEventRegistrationInformation Is Nothing Then
            ' In the calendar branch only the list view is used, so the grid is hidden.
            Me.DataGridViewRegistrationFields.Visible = False

            Dim calendarEventId As Integer = Me.TREventRegistrationHelper.CalendarEventRegistrationInformation.REEventID
            Dim calendarEventDateId As Integer = Me.TREventRegistrationHelper.CalendarEventRegistrationInformation.InteractionID

            Dim itemList As List(Of EventAttendee)


            ' With InteractionID 0 or no PriceUnitID, no item lookup is made. A single placeholder
            ' attendee is built instead, with an empty ticket type, a zero amount and GuestCount
            ' as its count. "Or" evaluates both sides, which is fine here because
            ' CalendarEventRegistrationInformation was already checked as non-null.
            If (calendarEventDateId = 0 Or String.IsNullOrEmpty(Me.TREventRegistrationHelper.CalendarEventRegistrationInformation.PriceUnitID)) Then
                ' If there is no calendar event date id, then get the information from the transaction.
                Dim guestCount = Me.TREventRegistrationHelper.CalendarEventRegistrationInformation.GuestCount

                Dim emptyCount As New EventAttendee()
                emptyCount.TicketType = ""
                emptyCount.AmountTotal = 0
                emptyCount.CountType = guestCount
                emptyCount.LuminateID = Me.TREventRegistrationHelper.CalendarEventRegistrationInformation.LuminateID
                emptyCount.EventID = Me.TREventRegistrationHelper.CalendarEventRegistrationInformation.REEventID
                itemList = New List(Of EventAttendee)
                itemList.Add(emptyCount)

            Else
                ' Otherwise the ticket lines come from RetrieveRegistrationItems, keyed by the
                ' event ID and the event date (InteractionID).
                itemList = RetrieveRegistrationItems(calendarEventId, calendarEventDateId)
            End If

            PopulateRegistrationList(itemList, "")

        ElseIf Me.Transaction.GetDorrivoTransactionObject(Of GiftTransaction)().EEREEventID > 0 Then
            Me.DataGridViewRegistrationFields.Visible = False
            Dim dorrivoObj = Me.Transaction.GetDorrivoTransactionObject(Of GiftTransaction)()
            ' Third case: the gift itself carries a positive EEREEventID, and its items are
            ' fetched by that event ID and the gift's online ID.
            Dim giftId As Integer = CInt(dorrivoObj.Gift.LuminateGiftID)
            Dim eventId As Integer = dorrivoObj.EEREEventID

            Dim itemList As List(Of EventAttendee)
            itemList = RetrieveRegistrationItemsByGiftId(eventId, giftId)
            Dim additionalGift As String = String.Empty
            ' The additional gift is whatever text follows the marker. Example: "... Additional
            ' gift of $25.00" has the marker at index p. Right takes Length - p - 18 characters,
            ' 18 being the marker's length, which yields " $25.00", and trimming gives "$25.00".
            If dorrivoObj.Gift IsNot Nothing AndAlso Not String.IsNullOrEmpty(dorrivoObj.Gift.LuminateTicketDescription) _
                    AndAlso dorrivoObj.Gift.LuminateTicketDescription.IndexOf("Additional gift of") >= 0 Then
                additionalGift = dorrivoObj.Gift.LuminateTicketDescription
                additionalGift = Strings.Right(additionalGift, additionalGift.Length - additionalGift.IndexOf("Additional gift of") - 18)
                additionalGift = additionalGift.Trim()
            End If
            PopulateRegistrationList(itemList, additionalGift)
        End If

        ' "And" evaluates both counts. The tab is removed only when neither the grid nor the list
        ' view received any item.
        If Me.DataGridViewRegistrationFields.RowCount <= 0 And Me.registrationListview.Items.Count <= 0 Then
            Me.TabControl1.TabPages.Remove(Me.TabPageRegistrations)
        End If

    End Sub

    ''' <summary>
    ''' Populates the Registration Information section of the Registration tab when the transaction is for the event.
    ''' </summary>
    ''' <param name="itemList">List of items of type itemInfo.</param>
    Private Sub PopulateRegistrationList(ByVal itemList As Generic.List(Of EventAttendee), ByVal additionalGift As String)
        ' Writes one data row plus one blank spacer row per attendee, then an optional
        ' additional-gift row with its spacer, then a dashed separator, and finally a bold Total
        ' row.
        Dim ticketDescr As String   'Holds ticket desciption
        Dim count As Integer        'Holds count
        Dim amount As Decimal       'Holds ticket amount
        Dim totalAmount As Decimal = 0
        Dim subItems(3) As String   'Array to hold the sub items of the list view item
        Dim lvItem As New ListViewItem   'Sets up an instance of a new listview item

        For Each myItem In itemList
            ticketDescr = myItem.TicketType
            count = myItem.CountType
            ' Each attendee amount goes through FormatCurrency and is added to totalAmount, which
            ' feeds the Total row. Example: attendees of 25 and 40 plus an additional "$10.00"
            ' give a total of 75.
            amount = FormatCurrency(myItem.AmountTotal, 2)
            totalAmount += amount

            ' subItems has four slots (0 to 3). Only the first three are filled (count,
            ' description, amount), and the same array is refilled for every row.
            subItems(0) = count
            subItems(1) = ticketDescr
            subItems(2) = amount

            lvItem = New ListViewItem(subItems)
            Me.registrationListview.Items.Add(lvItem)

            subItems(0) = ""
            subItems(1) = ""
            subItems(2) = ""
            lvItem = New ListViewItem(subItems)
            Me.registrationListview.Items.Add(lvItem)
        Next

        If additionalGift.Length > 0 Then
            subItems(0) = ""
            subItems(1) = "Additional gift"
            subItems(2) = additionalGift
            lvItem = New ListViewItem(subItems)
            Me.registrationListview.Items.Add(lvItem)

            subItems(0) = ""
            subItems(1) = ""
            subItems(2) = ""
            lvItem = New ListViewItem(subItems)
            Me.registrationListview.Items.Add(lvItem)

            ' The additional gift is text taken from the ticket description, so "$" is stripped
            ' before parsing. Example: "$25.00" becomes 25.00. Text that is still not a number
            ' makes Convert.ToDecimal throw a FormatException, which is not caught in this method.
            totalAmount += Convert.ToDecimal(additionalGift.Replace("$", ""))
        End If

        subItems(0) = "----------------------"
        subItems(1) = "----------------------"
        subItems(2) = "----------------------"
        lvItem = New ListViewItem(subItems)
        Me.registrationListview.Items.Add(lvItem)


        subItems(0) = ""
        subItems(1) = "Total"
        subItems(2) = FormatCurrency(totalAmount, 2)
        lvItem = New ListViewItem(subItems)
        Me.registrationListview.Items.Add(lvItem)
        ' The last item added is the Total row, and only that row is made bold.
        Me.registrationListview.Items(Me.registrationListview.Items.Count - 1).Font = New Font("Times New Roman", 10, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Sets the event name in the event registration info groupbox.
    ''' </summary>
    Private Sub SetEventNameInRegistration()

        ' Uses the same priority as SetRegistrationInfo: TeamRaiser, then calendar, then the
        ' gift's EEREEventID. The first source with a positive event ID names the group box. A
        ' registration with REEventID 0 falls through to the next check.
        If Not Me.TREventRegistrationHelper Is Nothing _
            AndAlso Not Me.TREventRegistrationHelper.EventRegistrationInformation Is Nothing _
            AndAlso Me.TREventRegistrationHelper.EventRegistrationInformation.REEventID > 0 Then

            Me.GroupBoxEventName.Text = GetEventName(Me.TREventRegistrationHelper.EventRegistrationInformation.REEventID, Me.Plugin)
            Exit Sub

        ElseIf Not Me.TREventRegistrationHelper Is Nothing _
                AndAlso Not Me.TREventRegistrationHelper.CalendarEventRegistrationInformation Is Nothing _
                AndAlso Me.TREventRegistrationHelper.CalendarEventRegistrationInformation.REEventID > 0 Then

            Me.GroupBoxEventName.Text = GetEventName(Me.TREventRegistrationHelper.CalendarEventRegistrationInformation.REEventID, Me.Plugin)
            Exit Sub

        ElseIf Me.Transaction.GetDorrivoTransactionObject(Of GiftTransaction)().EEREEventID > 0 Then
            Dim giftDorrivoTransactionObj = Me.Transaction.GetDorrivoTransactionObject(Of GiftTransaction)()
            Me.GroupBoxEventName.Text = GetEventName(giftDorrivoTransactionObj.EEREEventID, Me.Plugin)
            Exit Sub

        End If

        ' Reached only when none of the three sources holds a positive event ID.
        Me.GroupBoxEventName.Text = "Unlinked event"

    End Sub


    ''' <summary>
    ''' Method which sets up the datagridview for the events list.
    ''' </summary>
    Private Sub BuildEventsGrid()

        ' The whole event panel is skipped unless the plugin's product is Events, and that
        ' includes the registration tab contents.
        If Not Me.Plugin.ProductIsEvents Then Exit Sub

        SetRegistrationInfo()

        With Me.TextBoxMatch_Event

            .Enabled = TransactionIsReadonly = False

            .BackColor = Me.Plugin.RequiredFieldBackColor

        End With


        ' The source block is always built from the registration helper, whether or not an event
        ' is linked.
        Me.TextBox_Event.Text = Me.TREventRegistrationHelper.BuildEventLOBlock(True)
        Me.ToolTip1.SetToolTip(Me.TextBox_Event, Me.TextBox_Event.Text)

        ' These flags record which source supplied the linked event and are passed to
        ' EnableEventButtons.
        Dim bHasEvent As Boolean = False
        Dim bIsTeamraiser As Boolean = True

        ' Same priority as the other event methods. All three branches call the same
        ' BuildEventMatchBlock and differ only in the flags they set.
        If Not Me.TREventRegistrationHelper.EventRegistrationInformation Is Nothing AndAlso Me.TREventRegistrationHelper.EventRegistrationInformation.REEventID > 0 Then

            Me.TextBoxMatch_Event.Text = Me.TREventRegistrationHelper.BuildEventMatchBlock(True)
            bHasEvent = Me.TREventRegistrationHelper.EventRegistrationInformation.REEventID > 0
            bIsTeamraiser = True

        ElseIf Not Me.TREventRegistrationHelper.CalendarEventRegistrationInformation Is Nothing AndAlso Me.TREventRegistrationHelper.CalendarEventRegistrationInformation.REEventID > 0 Then
            Me.TextBoxMatch_Event.Text = Me.TREventRegistrationHelper.BuildEventMatchBlock(True)
            bHasEvent = Me.TREventRegistrationHelper.CalendarEventRegistrationInformation.REEventID > 0
            bIsTeamraiser = False

        ElseIf (Not Me.TREventRegistrationHelper.GiftInformation Is Nothing) AndAlso Me.TREventRegistrationHelper.GiftInformation.EEREEventID > 0 Then

            Me.TextBoxMatch_Event.Text = Me.TREventRegistrationHelper.BuildEventMatchBlock(True)
            bHasEvent = Me.TREventRegistrationHelper.GiftInformation.EEREEventID > 0
            bIsTeamraiser = False

        Else

            ' With no linked event the match text is empty, so the tooltip below falls back to the
            ' F7 hint.
            Me.TextBoxMatch_Event.Text = String.Empty

        End If

        If (Me.TextBoxMatch_Event.Text.Trim.Length > 0) Then
            Me.ToolTip1.SetToolTip(Me.TextBoxMatch_Event, Me.TextBoxMatch_Event.Text)
        Else
            Me.ToolTip1.SetToolTip(Me.TextBoxMatch_Event, LINK_TEXT_TOOLTIP_F7)
        End If

        Me.LabelAutoMatch_Event.Visible = False

        ' The event header always shows LinkOptional, whether or not an event is linked, so an
        ' unlinked event never marks the panel as incomplete.
        SetHeaderImage(Me.LabelEventHeader, ELinkStatus.LinkOptional)

        Me.EnableEventButtons(bHasEvent, bIsTeamraiser)

    End Sub

    Private Sub EnableEventButtons(ByVal hasEvent As Boolean, ByVal isTeamRaiser As Boolean)
        ' Only one registration object exists, TeamRaiser or calendar, and it decides. With
        ' neither (a ticketed gift), Find Event keeps whatever enabled state it had.
        If Not Me.TREventRegistrationHelper.EventRegistrationInformation Is Nothing Then
            ' Example: REEventID 0 enables Find Event, and 42 disables it.
            Me.ToolStripButton_FindEvent.Enabled = Me.TREventRegistrationHelper.EventRegistrationInformation.REEventID <= 0
        ElseIf Not Me.TREventRegistrationHelper.CalendarEventRegistrationInformation Is Nothing Then
            Me.ToolStripButton_FindEvent.Enabled = Me.TREventRegistrationHelper.CalendarEventRegistrationInformation.REEventID <= 0
        End If
    End Sub

    ''' <summary>
    ''' Fills the designation panel from the gift's fund plus any TeamRaiser extra gift, sets the
    ''' gift header status from the designations' back-office links and enables Reset from the same
    ''' data.
    ''' </summary>
    Private Sub BuildDesignations()

        With Me.TextBoxMatch_Designation

            .Enabled = TransactionIsReadonly = False

            .BackColor = Me.Plugin.RequiredFieldBackColor

        End With
        ' A gift amount of zero or less shows no fund block for the gift itself.
        If Me.GiftHelper.mGiftInformation.Amount > 0 Then
            Me.TextBox_Designation.Text = GiftAndRegInformationHelper.BuildFundBlock(Me.GiftHelper.mGiftInformation, Me.Plugin, True)
        Else
            Me.TextBox_Designation.Text = String.Empty
        End If

        If Not Me.TREventRegistrationHelper Is Nothing AndAlso Not Me.TREventRegistrationHelper.EventRegistrationInformation Is Nothing AndAlso Not Me.TREventRegistrationHelper.EventRegistrationInformation.ExtraGift Is Nothing Then
            If Me.TextBox_Designation.Text.Length > 0 Then
                ' Separates the gift's fund block from the extra gift's block, but only when the
                ' gift block is not empty.
                Me.TextBox_Designation.Text &= vbNewLine
            End If
            Me.TextBox_Designation.Text &= GiftAndRegInformationHelper.BuildFundBlock(Me.TREventRegistrationHelper.EventRegistrationInformation.ExtraGift.Gift, Me.Plugin, True)
        End If

        Me.ToolTip1.SetToolTip(Me.TextBox_Designation, Me.TextBox_Designation.Text)


        ' The match box simply mirrors the source text, so both show the same designation blocks.
        Me.TextBoxMatch_Designation.Text = Me.TextBox_Designation.Text

        If Me.TextBoxMatch_Designation.Text.Trim.Length > 0 Then
            Me.ToolTip1.SetToolTip(Me.TextBoxMatch_Designation, Me.TextBoxMatch_Designation.Text)
        Else
            Me.ToolTip1.SetToolTip(Me.TextBoxMatch_Designation, String.Concat(LINK_TEXT_TOOLTIP_F7, " ", LINK_TEXT_TOOLTIP_CTRLN))
        End If

        Me.LabelAutoMatch_Designation.Visible = False

        ' A positive FundID on the gift counts as linked even when it has no designations.
        Dim bHasLinkedFunds As Boolean = Me.GiftHelper.mGiftInformation.FundID > 0

        ' Overrides the bank header status set by BuildConstitBankGrid. The header shows Linked
        ' unless some designation has BackOfficeID <= 0, and the first such designation switches
        ' it to NotLinked and stops the loop. Example: IDs 7 then 0 leave bHasLinkedFunds True and
        ' the header NotLinked. IDs 0 then 7 stop at once, so only FundID decides bHasLinkedFunds.
        ' An empty list leaves the header Linked.
        If Not Me.GiftHelper.mGiftInformation.Designations Is Nothing Then
            Me.SetHeaderImage(LabelMatchGiftHeader, ELinkStatus.Linked)
            For Each designation In Me.GiftHelper.mGiftInformation.Designations
                If designation.BackOfficeID <= 0 Then
                    Me.SetHeaderImage(LabelMatchGiftHeader, ELinkStatus.NotLinked)
                    Exit For
                Else
                    bHasLinkedFunds = True
                End If
            Next
        End If

        Me.EnableFundButtons(bHasLinkedFunds)

    End Sub

    Private Sub EnableFundButtons(ByVal bHasLinkedFunds As Boolean)
        Me.ToolStripButton_ResetFunds.Enabled = bHasLinkedFunds
    End Sub

    ''' <summary>
    ''' Image index 1 is used only for NotLinked, and the other three statuses use index 0 with
    ''' their own tooltip. A null label, or a status not listed here, leaves everything unchanged.
    ''' </summary>
    Private Sub SetHeaderImage(ByVal oLabel As Label, ByVal e As ELinkStatus)

        If Not (oLabel Is Nothing) Then

            Select Case e

                Case ELinkStatus.Automatched

                    oLabel.ImageIndex = 0
                    Me.ToolTip1.SetToolTip(oLabel, String.Concat("Record has been auto-matched", vbNewLine, "and is ready for processing."))

                Case ELinkStatus.Linked

                    oLabel.ImageIndex = 0
                    Me.ToolTip1.SetToolTip(oLabel, String.Concat("Record has been linked", vbNewLine, "and is ready for processing."))

                Case ELinkStatus.NotLinked

                    oLabel.ImageIndex = 1
                    Me.ToolTip1.SetToolTip(oLabel, String.Concat("Record has not been linked.", vbNewLine, "Please link before processing."))

                Case ELinkStatus.LinkOptional

                    oLabel.ImageIndex = 0
                    Me.ToolTip1.SetToolTip(oLabel, "Record linking is optional.")

            End Select

        End If

    End Sub

    Private Sub ToolStripButton_FindConstit_Click(ByVal oSender As System.Object, ByVal oEventArgs As System.EventArgs) Handles ToolStripButton_FindConstit.Click
        HandleEvent_Constituent(EHandleEventTypes.FindExisting)
    End Sub

    Private Sub ToolStripButton_OpenConstit_Click(ByVal oSender As System.Object, ByVal oEventArgs As System.EventArgs) Handles ToolStripButton_OpenConstit.Click
        HandleEvent_Constituent(EHandleEventTypes.Open)
    End Sub

    Private Sub ToolStripButton_CreateNewConstit_Click(ByVal oSender As System.Object, ByVal oEventArgs As System.EventArgs) Handles ToolStripButton_CreateNewConstit.Click
        HandleEvent_Constituent(EHandleEventTypes.CreateNewEdit)
    End Sub

    ''' <summary>
    ''' This handler and the next have no Handles clause, so they run only if attached elsewhere.
    ''' They differ in that CreateNew does not open the new record for editing.
    ''' </summary>
    Private Sub ToolStripMenuItem_CreateNewConstituent_Click(ByVal oSender As System.Object, ByVal oEventArgs As System.EventArgs)
        HandleEvent_Constituent(EHandleEventTypes.CreateNew)
    End Sub

    Private Sub ToolStripMenuItem_CreateNewConstituentAndEdit_Click(ByVal oSender As System.Object, ByVal oEventArgs As System.EventArgs)
        HandleEvent_Constituent(EHandleEventTypes.CreateNewEdit)
    End Sub

    Private Sub ToolStripButton_ResetConstit_Click(ByVal oSender As System.Object, ByVal oEventArgs As System.EventArgs) Handles ToolStripButton_ResetConstit.Click
        HandleEvent_Constituent(EHandleEventTypes.Unlink)
    End Sub

    Private Sub ToolStripButton_FindTribute_Click(ByVal oSender As System.Object, ByVal oEventArgs As System.EventArgs) Handles ToolStripButton_FindTribute.Click
        HandleEvent_Tribute(EHandleEventTypes.FindExisting)
    End Sub

    Private Sub ToolStripButton_CreateNewTribute_Click(ByVal oSender As System.Object, ByVal oEventArgs As System.EventArgs) Handles ToolStripButton_CreateNewTribute.Click
        HandleEvent_Tribute(EHandleEventTypes.CreateNew)
    End Sub

    Private Sub ToolStripButton_ResetTribute_Click(ByVal oSender As System.Object, ByVal oEventArgs As System.EventArgs) Handles ToolStripButton_ResetTribute.Click
        HandleEvent_Tribute(EHandleEventTypes.Unlink)
    End Sub

    Private Sub ToolStripButtonFindEvents_Click(ByVal oSender As System.Object, ByVal oEventArgs As System.EventArgs) Handles ToolStripButton_FindEvent.Click
        HandleEvent_Events(EHandleEventTypes.FindExisting)
    End Sub

    Private Sub ToolStripButtonFindDesignation_Click(ByVal oSender As System.Object, ByVal oEventArgs As System.EventArgs) Handles ToolStripButton_FindFunds.Click
        HandleEvent_Funds(EHandleEventTypes.FindExisting)
    End Sub

    Private Sub ToolStripButton_OpenBank_Click(ByVal oSender As System.Object, ByVal oEventArgs As System.EventArgs) Handles ToolStripButton_OpenBank.Click
        HandleEvent_ConstitBank(EHandleEventTypes.Open)
    End Sub

    Private Sub ToolStripButton_CreateNewBank_Click(ByVal oSender As System.Object, ByVal oEventArgs As System.EventArgs) Handles ToolStripButton_CreateNewBank.Click
        HandleEvent_ConstitBank(EHandleEventTypes.CreateNew)
    End Sub

    ''' <summary>
    ''' The button is disabled during the work and re-enabled afterwards, so a second click cannot
    ''' start a parallel completion.
    ''' </summary>
    Private Sub ToolStripButton_Complete_ButtonClick(sender As Object, e As EventArgs) Handles ToolStripButton_Complete.ButtonClick

        Me.ToolStripButton_Complete.Enabled = False

        ' A pending new constituent is created before saving. The transaction is then pointed at
        ' the new ConstituentID with LuminateID cleared, so the save uses the new record.
        If Me.GiftHelper.PendingCreateNewConstituent Then

            Me.CreateNew_Constituent(True)

            Me.Transaction.RecordID = Me.ConstituentID
            Me.Transaction.LuminateID = Nothing
        End If

        ' A failed completion rebuilds the form so the panels reflect the current state.
        If Not Me.CompleteTransaction() Then Me.BuildForm()

        Me.ToolStripButton_Complete.Enabled = True

    End Sub

    ''' <summary>
    ''' Saves without completing the transaction. On success the constituent auto-match flag is
    ''' reset, and the form is rebuilt whatever the outcome.
    ''' </summary>
    Private Sub ToolStripMenuItem_DoNotMarkCompleted_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem_DoNotMarkCompleted.Click
        If Me.SaveTransaction(False) Then
            MsgBox(String.Format(TRANSACTION_SAVED_TEXT, transactionNameSingular), MsgBoxStyle.OkOnly, Me.Plugin.SessionContext.MsgBoxCaption)
            mbConstituentAutomatched = False
        End If
        'We're just going to do a full form refresh here just in case there are any UI issues from things like setting nothing as the bank account in the dropdown
        Me.BuildForm()
    End Sub

    Private Sub ToolStripButtonDeleteTransaction_Click(sender As Object, e As EventArgs) Handles ToolStripButtonDeleteTransaction.Click

        ' Deletion only sets the flag and raises TransactionDeletedChanged after a Yes answer.
        ' Nothing is deleted in this method.
        If MsgBox(String.Format(DELETE_TRANSACTION_TEXT, transactionNameSingular.ToLower), MsgBoxStyle.YesNo, Me.Plugin.SessionContext.MsgBoxCaption) = MsgBoxResult.Yes Then
            Me.DeleteTransaction = True
            RaiseEvent TransactionDeletedChanged(True, True)
        End If

    End Sub

    Private Sub ToolStripButtonClose_Click(sender As Object, e As EventArgs) Handles ToolStripButtonClose.Click
        RaiseEvent ControlClosing(False)
    End Sub

    ''' <summary>
    ''' Saves and completes the transaction.
    ''' </summary>
    Private Function CompleteTransaction() As Boolean

        ' MarkTransactionAsProcessed is set, and TransactionProcessChanged raised, only after a
        ' successful save.
        Dim success As Boolean = Me.SaveTransaction(True)

        If success Then

            Me.MarkTransactionAsProcessed = True

            RaiseEvent TransactionProcessChanged(True, True)

        End If

        Return success

    End Function

    ''' <summary>
    ''' Validation gates everything, and a failed validation returns False without touching the
    ''' transaction. Each of the four listed transaction type IDs routes to FinishTransaction. Any
    ''' other type leaves bSuccess True from validation, so UpdateTransactionData still runs. Any
    ''' exception is reported through the plugin's HandleException, with the bulk-processing flag
    ''' passed on, and turns into a False result.
    ''' </summary>
    Private Function SaveTransaction(ByVal bCompleteTransaction As Boolean) As Boolean

        Dim bSuccess As Boolean = Me.ValidateUserInput()

        If bSuccess Then

            Try

                ' "Select Case True" runs the first case whose comparison is True. Comparisons
                ' ignore case, so the IDs match in either letter case.
                Select Case True
                    Case String.Equals("9DC7AD6E-BDAD-4704-A719-4610D665B33A", Me.Transaction.TransactionType, StringComparison.OrdinalIgnoreCase)
                        bSuccess = Me.FinishTransaction(bCompleteTransaction)
                    Case String.Equals("AB511C88-DD37-4CE6-9E99-18F7E370AAE5", Me.Transaction.TransactionType, StringComparison.OrdinalIgnoreCase)
                        bSuccess = Me.FinishTransaction(bCompleteTransaction)
                    Case String.Equals("F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", Me.Transaction.TransactionType, StringComparison.OrdinalIgnoreCase)
                        bSuccess = Me.FinishTransaction(bCompleteTransaction)
                    Case String.Equals("C35B3AFF-E7F3-4940-9F22-914A61982D6F", Me.Transaction.TransactionType, StringComparison.OrdinalIgnoreCase)
                        bSuccess = Me.FinishTransaction(bCompleteTransaction)
                End Select


                If bSuccess Then
                    Me.UpdateTransactionData()
                End If


            Catch ex As Exception
                Me.Plugin.HandleException(ex, Me.Plugin.SessionContext.MsgBoxCaption, Me.IsBulkProcessing)
                bSuccess = False
            End Try

        End If

        Return bSuccess

    End Function

    ''' <summary>
    ''' Val reads the leading number of the system ID field. Non-numeric or empty text gives 0, and
    ''' "123abc" gives 123. An ID of 0 or less throws a RecordNotLinked ProcessTransactionException
    ''' before any constituent is loaded.
    ''' </summary>
    Private Sub CheckForProfileUpdates(ByVal oDataProvider As ConstituentDataProvider)

        Dim luminateId As Integer = Val(oDataProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId, 0, Nothing, ""))

        Dim oRECons As New CRecord

        If luminateId <= 0 Then

            Throw New TransactionProcessor.ProcessTransactionException("Luminate Online user must be matched to a Raiser's Edge constituent.", TransactionProcessor.EErrorCode.RecordNotLinked)

        End If

        ' The record must be initialised with the session context before Load is called.
        oRECons.Init(Me.Plugin.SessionContext)
        oRECons.Load(luminateId, False)

        ' A hidden constituent control is used only to detect updates. The same data provider is
        ' given as both the current and the pre-update provider, and every property is set before
        ' LoadForm runs.
        Using oFrmCon As New ctrl_TransactionProcessor_Constituent

            With oFrmCon
                .Plugin = Me.Plugin
                .Constituent = oRECons
                .AutoMatched = Me.mbConstituentAutomatched
                .DataProvider = oDataProvider
                .PreProfileUpdateDataProvider = oDataProvider
                .TransactionType = Me.TransactionType
                .ControlWillBeHidden = True
                ' The TypeOf test checks the control's own type, and Resolve-and-Continue mode is
                ' set only when it implements ISupportsResolveAndContinue.
                If TypeOf (oFrmCon) Is ISupportsResolveAndContinue Then
                    CType(oFrmCon, ISupportsResolveAndContinue).ResolveAndContinueFormDisplayMode = TransactionProcessor.EResolveAndContinueFormDisplayMode.ResolveAndContinue
                End If
                .IsBillingAddress = True
                .LoadForm()

                If .HasUpdates Then

                    Dim oResult As MsgBoxResult = MsgBox("This " & transactionNameSingular.ToLower & " has unprocessed constituent updates.  Would you like to process them?", MsgBoxStyle.YesNo, Me.Plugin.SessionContext.MsgBoxCaption)

                    ' Yes processes the updates against the loaded record and then refreshes
                    ' transaction data. No leaves the updates unprocessed.
                    If oResult = MsgBoxResult.Yes Then
                        ProcessProfileUpdates(oDataProvider, oRECons)
                        Me.UpdateTransactionData()
                    End If

                End If

                .Dispose()
            End With

        End Using

        ' The record is closed only after the control that used it has been disposed.
        ForceGC()

        oRECons.CloseDown()
        oRECons = Nothing

    End Sub

End Class
