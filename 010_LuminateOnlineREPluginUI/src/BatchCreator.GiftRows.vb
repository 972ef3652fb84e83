Imports Eltelix.PIA.RE7.BatchData
Imports Eltelix.PIA.RE7.EventData
Imports Eltelix.PIA.RE7.GiftData
Imports Eltelix.WebServices.Adapter.RE.LO.Data

Partial Friend NotInheritable Class BatchCreator

    Private WithEvents moParticipant As CParticipant

    ''' <summary>The donations left out of the batch (split gifts with unlinked write-ins).</summary>
    Friend ReadOnly UnbatchedIDs As New List(Of Integer)

    ''' <summary>
    ''' Writes one temp record per gift: a registration's fee and its extra gift are separate
    ''' rows (SeparateFeesRegGift), and a registration without a fee or extra gift gets no row
    ''' but is reported as a free registration. Each row carries the donor, the amount in the
    ''' locale currency, the date, funds, payment, tribute, the online IDs and attributes; with
    ''' LoadDefaults the batch's defaults fill the cells left empty.
    ''' </summary>
    Private Sub PutGiftsInBatch()
        For Each oTran As GiftAndRegistrationTransactionData In SeparateFeesRegGift(moTrans)
            System.Windows.Forms.Application.DoEvents()
            If Not oTran.Donation.onlyReg Then AddEventParticipant(oTran)

            If oTran.Gift Is Nothing OrElse oTran.Gift.Amount <= 0 Then
                If oTran.Registration IsNot Nothing OrElse oTran.CalendarRegistration IsNot Nothing Then mbFreeRegistrations = True
                Continue For
            End If

            ' A split gift with a write-in not yet linked to a fund waits for the link (counted for the prompt).
            If oTran.Gift.Designations IsNot Nothing AndAlso oTran.Gift.Designations.Length > 1 AndAlso oTran.Gift.Designations.Any(Function(d) d.BackOfficeID <= 0) Then
                GiftUnmappedWriteInCount += 1
                UnbatchedIDs.Add(oTran.Donation.ID)
                Continue For
            End If

            Dim currency As CurrencyInfo = GetCurrencyConverter(oTran)
            Dim amount As Double = oTran.Gift.Amount * If(currency.Process, currency.Rate, 1)
            Dim oTempRecord As CTempRecord = moTempRecords.Add()

            With oTempRecord
                .Fields(HeaderFieldLocation(EBatchFields.Constit_ID)) = CStr(ConstituentIDOf(oTran))
                .Fields(HeaderFieldLocation(EBatchFields.Amount)) = amount.ToString("F2")
                .Fields(HeaderFieldLocation(EBatchFields.ReceiptAmount)) = amount.ToString("F2")
                If Not String.IsNullOrWhiteSpace(oTran.Gift.GiftDate) Then
                    .Fields(HeaderFieldLocation(EBatchFields.Gift_Date)) = FormatGiftDate(oTran.Gift.GiftDate).ToLocalTime().ToShortDateString()
                End If
                .Fields(HeaderFieldLocation(EBatchFields.Type)) = GiftType(oTran.Gift)
                .Fields(HeaderFieldLocation(EBatchFields.Anonymous)) = CStr(CInt(oTran.Gift.Anonymous))

                HandleDesignations(oTempRecord, oTran)
                AddPaymentTypeFieldsToBatch(oTempRecord, oTran)
                HandleTribute(oTempRecord, oTran.Gift.Tribute)

                .Fields(HeaderFieldLocation(EBatchFields.Attribute_LuminateDonationType)) = DonationType(oTran)
                .Fields(HeaderFieldLocation(EBatchFields.Attribute_LuminateDonationFormName)) = oTran.Gift.LuminateDonationFormName
                .Fields(HeaderFieldLocation(EBatchFields.Attribute_LuminateTicketDescription)) = oTran.Gift.LuminateTicketDescription
                .Fields(HeaderFieldLocation(EBatchFields.Attribute_LuminateGiftID)) = oTran.Gift.LuminateGiftID
                .Fields(HeaderFieldLocation(EBatchFields.Attribute_LuminateRecurringGiftID)) = oTran.Gift.LuminateRecurringGiftID
                If oTran.Registration IsNot Nothing Then
                    .Fields(HeaderFieldLocation(EBatchFields.Attribute_LuminateEventName)) = oTran.Registration.LOEventName
                    .Fields(HeaderFieldLocation(EBatchFields.Attribute_LuminateTeamName)) = oTran.Registration.TeamName
                ElseIf oTran.CalendarRegistration IsNot Nothing Then
                    .Fields(HeaderFieldLocation(EBatchFields.Attribute_LuminateEventName)) = oTran.CalendarRegistration.LOEventName
                End If

                AddOtherGiftAttributes(oTempRecord, oTran)
                AddSurveyDataAttributes(oTempRecord, oTran)
            End With

            If mbLoadDefaults Then AddDefaultDataToRow(oTempRecord)
        Next
    End Sub

    ''' <summary>
    ''' Registers the donor of a registration (or of an event ticket gift) for the host event it
    ''' is linked to: a participant with the fee, the calendar price unit and the participant
    ''' attributes of the registration and its surveys (the Registration ID among them, which
    ''' TransactionCleanup reads to drop repeated free registrations).
    ''' </summary>
    Private Sub AddEventParticipant(ByVal oTran As GiftAndRegistrationTransactionData)
        Dim eventID As Integer = If(oTran.REEventID > 0, oTran.REEventID, oTran.Donation.Data.EEREEventID)
        If eventID <= 0 OrElse ConstituentIDOf(oTran) <= 0 Then Return

        Dim attributes As List(Of AttributeInformation)
        If oTran.Registration IsNot Nothing Then
            attributes = GetParticipantAttributes(oTran.Registration)
            attributes.AddRange(GetParticipantSurveyAttributesByRegistration(oTran.Registration))
        ElseIf oTran.CalendarRegistration IsNot Nothing Then
            attributes = GetParticipantSurveyAttributesByCal(oTran.CalendarRegistration)
        Else
            attributes = GetParticipantSurveyAttributesByDonation(oTran.Donation)
        End If

        moParticipant = New CParticipant
        Try
            moParticipant.Init(Plugin.SessionContext)
            moParticipant.Fields(EParticipantFields.EVENTID) = eventID
            moParticipant.Fields(EParticipantFields.RECORDSID) = ConstituentIDOf(oTran)
            If oTran.Gift IsNot Nothing Then moParticipant.Fields(EParticipantFields.FEE) = oTran.Gift.Amount
            If oTran.CalendarRegistration IsNot Nothing AndAlso Not String.IsNullOrEmpty(oTran.CalendarRegistration.PriceUnitID) Then
                Dim price As Eltelix.WebServices.DTO.RE.Events.EventPrice = MatchRegFeeToEventPrice(oTran.CalendarRegistration.PriceUnitID, RetrieveEventPriceByEvent(eventID))
                If price IsNot Nothing Then moParticipant.Fields(EParticipantFields.UNIT) = price.EntryID
            End If
            AddParticipantAttributes(moParticipant.Attributes, Now, attributes)
            moParticipant.Save()
        Finally
            moParticipant.CloseDown()
            moParticipant = Nothing
        End Try
    End Sub

    ''' <summary>The donor's record: the donor link first, then the gift's, then the registration fee's.</summary>
    Private Shared Function ConstituentIDOf(ByVal oTran As GiftAndRegistrationTransactionData) As Integer
        If oTran.Donor IsNot Nothing AndAlso oTran.Donor.BackOfficeID > 0 Then Return oTran.Donor.BackOfficeID
        If oTran.Donation IsNot Nothing AndAlso oTran.Donation.Data.RERecordID > 0 Then Return oTran.Donation.Data.RERecordID
        If oTran.Registration IsNot Nothing Then Return oTran.Registration.RegistrationFee.Donor.BackOfficeID
        If oTran.CalendarRegistration IsNot Nothing Then Return oTran.CalendarRegistration.RegistrationFee.Donor.BackOfficeID
        Return 0
    End Function

    ''' <summary>A payment toward an existing pledge or recurring gift, a pledge, a recurring gift, else a cash gift.</summary>
    Private Shared Function GiftType(ByVal gift As GiftInformation) As String
        If gift.IsPaymentTowardsExistingPledge Then Return "Pay-Cash"
        If gift.IsPaymentTowardsExistingRecurringGift Then Return "Recurring Gift Pay-Cash"
        If gift.PaymentMethod = GiftInformation.EPaymentMethod.Pledge Then Return "Pledge"
        If gift.Recurrence IsNot Nothing Then Return "Recurring Gift"
        Return "Cash"
    End Function

    ''' <summary>What the row is online: a donation, a registration fee or a registration's extra gift.</summary>
    Private Shared Function DonationType(ByVal oTran As GiftAndRegistrationTransactionData) As String
        If oTran.Registration Is Nothing AndAlso oTran.CalendarRegistration Is Nothing Then Return "Donation"
        Return If(oTran.Donation.onlyReg, "Additional Gift", "Registration Fee")
    End Function

    ''' <summary>
    ''' With the tribute module the gift is linked to the host tribute it was matched to; a
    ''' tribute not yet in the host gets no link, only the gift note HandleTribute writes.
    ''' </summary>
    Private Sub HandleTributeWithModule(ByVal oTempRecord As CTempRecord, ByVal tribute As GiftInformation.TributeInformation)
        If tribute.TributeID > 0 Then
            Dim oGiftTribute As CGiftTribute = oTempRecord.Tributes.Add()
            oGiftTribute.Fields(EGiftTributeFields.Tribute_ID) = tribute.TributeID
            oGiftTribute.Fields(EGiftTributeFields.Tribute_Type) = tribute.TributeType
        End If
    End Sub

    ''' <summary>
    ''' A gift designated to several funds (all linked): the first designation fills the gift's
    ''' fund columns, and each designation becomes a split with its fund, amount and the fund's
    ''' default campaign and appeal.
    ''' </summary>
    Private Sub HandleSplitDesignationFromDesignations(ByVal cTempRecord As CTempRecord, ByVal oTran As GiftAndRegistrationTransactionData)
        HandleSingleDesignationFromDesignations(cTempRecord, oTran)
        For Each oDesignation As GiftInformation.DesignationInformation In oTran.Gift.Designations
            Dim oSplit As CGiftSplit = cTempRecord.GiftSplits.Add()
            oSplit.Fields(EGiftSplitFields.Fund) = oDesignation.BackOfficeID
            oSplit.Fields(EGiftSplitFields.Amount) = oDesignation.Amount
            PopulateDefaultSplitFundInfo(oDesignation.BackOfficeID, oSplit)
        Next
    End Sub

End Class
