' Wraps one online transaction of one of three kinds (a team-event registration, a calendar-event
' registration, or a gift tied to an event) and turns it into text blocks and interactive edits.
' The constructor checks the transaction type and fills one of the three Friend fields, or throws;
' every later member chooses its path by testing which field is set. Each of the three
' Build*InfoBlock functions reads only its own field, so callers must pick the one that matches
' the constructed kind, while BuildEventLOBlock and BuildEventMatchBlock dispatch on their own.
' FindEvents writes a chosen event ID into the registration objects, and later builds read that ID
' through GetEventName.
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports Eltelix.WebServices.DTO.RE.Action
Imports System.Text
Public Class EventRegistrationHelper

    ''' <summary>
    ''' Supplies the options used for currency formatting, the session for the search screen and the
    ''' common code used for appeal descriptions.
    ''' </summary>
    Private plugin As Plugin

    'We have to either have an Event Registration Transaction
    'or a NC Transaction. They both make sense in different contexts,
    'but are not interchangable. So we might have both, but only one will be
    'specified.

    Friend EventRegistrationInformation As TeamRaiserRegistrationTransaction
    ''' <summary>
    ''' Set only for calendar-event registrations; otherwise left Nothing.
    ''' </summary>
    Friend CalendarEventRegistrationInformation As LOCalendarEventRegistrationTransaction
    ''' <summary>
    ''' Set only for gift transactions, whose event is identified by EEREEventID rather than
    ''' REEventID.
    ''' </summary>
    Friend GiftInformation As GiftTransaction

    ''' <summary>
    ''' The TransactionType string decides which of the three fields is filled, so any later null
    ''' test on a field tells which kind this helper holds.
    ''' </summary>
    Public Sub New(ByVal mPlugin As Plugin, ByVal moNetCommunityTransaction As Transaction)
        Me.plugin = mPlugin
        ' The comparison ignores case, so upper- and lower-case forms of the same identifier both
        ' match.
        If String.Equals(moNetCommunityTransaction.TransactionType, "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", StringComparison.OrdinalIgnoreCase) Then
            EventRegistrationInformation = moNetCommunityTransaction.GetDorrivoTransactionObject(Of TeamRaiserRegistrationTransaction)()
        ElseIf String.Equals(moNetCommunityTransaction.TransactionType, "C35B3AFF-E7F3-4940-9F22-914A61982D6F", StringComparison.OrdinalIgnoreCase) Then
            CalendarEventRegistrationInformation = moNetCommunityTransaction.GetDorrivoTransactionObject(Of LOCalendarEventRegistrationTransaction)()
        ElseIf String.Equals(moNetCommunityTransaction.TransactionType, "9DC7AD6E-BDAD-4704-A719-4610D665B33A", StringComparison.OrdinalIgnoreCase) Then
            GiftInformation = moNetCommunityTransaction.GetDorrivoTransactionObject(Of GiftTransaction)()
        Else
            ' Any other type is rejected here, so a helper never exists with none of its three
            ' kinds recognised.
            Throw New ArgumentException("Can't make an event registration information helper without an event transaction")
        End If
    End Sub

    ''' <summary>
    ''' Requires EventRegistrationInformation to be set; if the helper was built for another kind,
    ''' the first field access fails.
    ''' </summary>
    Friend Function BuildEventInfoBlock() As String
        Dim oRegisterForEvent As New Text.StringBuilder
        Dim moneyAmount As Single
        ' The total is the registration fee plus any extra gift. For example, a fee of 25 with an
        ' extra gift of 10 gives 35, which is formatted on the first line.
        moneyAmount = EventRegistrationInformation.RegistrationFee.Gift.Amount
        If EventRegistrationInformation.ExtraGift IsNot Nothing Then moneyAmount += EventRegistrationInformation.ExtraGift.Gift.Amount

        If moneyAmount > 0 Then
            ' Append rather than AppendLine keeps the converted amount from ConversionAmount on
            ' the same line as the formatted total; both use the fee gift's currency settings.
            oRegisterForEvent.Append(BBFormatCurrency(moneyAmount, EventRegistrationInformation.RegistrationFee.Gift, plugin.Options))
            oRegisterForEvent.AppendLine(ConversionAmount(moneyAmount, EventRegistrationInformation.RegistrationFee.Gift, plugin.Options, LocaleCurrencyType()))
            oRegisterForEvent.AppendLine()
            oRegisterForEvent.AppendLine(FormatGiftDate(EventRegistrationInformation.RegistrationFee.Gift.GiftDate).ToShortDateString)

            oRegisterForEvent.AppendLine(GetEventName(EventRegistrationInformation.REEventID, plugin))
            ' A fee of 0 with an extra gift of 15 still takes this branch because the total is 15,
            ' but only the extra gift's funds are listed, since this test skips the zero fee.
            If EventRegistrationInformation.RegistrationFee.Gift.Amount > 0 Then
                oRegisterForEvent.AppendLine(GiftAndRegInformationHelper.GetFunds(EventRegistrationInformation.RegistrationFee.Gift, plugin))
            End If
            If EventRegistrationInformation.ExtraGift IsNot Nothing Then
                oRegisterForEvent.AppendLine(GiftAndRegInformationHelper.GetFunds(EventRegistrationInformation.ExtraGift.Gift, plugin))
            End If
            ' The appeal line comes only from the registration fee gift, never from the extra
            ' gift.
            If EventRegistrationInformation.RegistrationFee.Gift.AppealID > 0 Then oRegisterForEvent.AppendLine(plugin.CommonCode.Appeal_GetAppealDescription(EventRegistrationInformation.RegistrationFee.Gift.AppealID, plugin.CommonCode.APPEAL_UseShortDesc(), 0, 0))
        Else
            ' With no money involved, the block shrinks to the gift date and the event name, with
            ' no amount, funds or appeal lines.
            oRegisterForEvent.AppendLine(FormatGiftDate(EventRegistrationInformation.RegistrationFee.Gift.GiftDate).ToShortDateString)
            oRegisterForEvent.AppendLine(GetEventName(EventRegistrationInformation.REEventID, plugin))
        End If
        Return oRegisterForEvent.ToString
    End Function

    ''' <summary>
    ''' Mirrors BuildEventInfoBlock line for line but reads CalendarEventRegistrationInformation,
    ''' which must be set.
    ''' </summary>
    Friend Function BuildCalEventInfoBlock() As String
        Dim oRegisterForEvent As New Text.StringBuilder
        Dim moneyAmount As Single
        moneyAmount = CalendarEventRegistrationInformation.RegistrationFee.Gift.Amount
        ' A missing extra gift adds nothing, so the total equals the fee alone.
        If CalendarEventRegistrationInformation.ExtraGift IsNot Nothing Then moneyAmount += CalendarEventRegistrationInformation.ExtraGift.Gift.Amount

        If moneyAmount > 0 Then
            oRegisterForEvent.Append(BBFormatCurrency(moneyAmount, CalendarEventRegistrationInformation.RegistrationFee.Gift, plugin.Options))
            oRegisterForEvent.AppendLine(ConversionAmount(moneyAmount, CalendarEventRegistrationInformation.RegistrationFee.Gift, plugin.Options, LocaleCurrencyType()))
            oRegisterForEvent.AppendLine()
            oRegisterForEvent.AppendLine(FormatGiftDate(CalendarEventRegistrationInformation.RegistrationFee.Gift.GiftDate).ToShortDateString)

            oRegisterForEvent.AppendLine(GetEventName(CalendarEventRegistrationInformation.REEventID, plugin))
            If CalendarEventRegistrationInformation.RegistrationFee.Gift.Amount > 0 Then
                oRegisterForEvent.AppendLine(GiftAndRegInformationHelper.GetFunds(CalendarEventRegistrationInformation.RegistrationFee.Gift, plugin))
            End If
            If CalendarEventRegistrationInformation.ExtraGift IsNot Nothing Then
                oRegisterForEvent.AppendLine(GiftAndRegInformationHelper.GetFunds(CalendarEventRegistrationInformation.ExtraGift.Gift, plugin))
            End If
            ' As with team events, only the fee gift's appeal is described.
            If CalendarEventRegistrationInformation.RegistrationFee.Gift.AppealID > 0 Then oRegisterForEvent.AppendLine(plugin.CommonCode.Appeal_GetAppealDescription(CalendarEventRegistrationInformation.RegistrationFee.Gift.AppealID, plugin.CommonCode.APPEAL_UseShortDesc(), 0, 0))
        Else
            oRegisterForEvent.AppendLine(FormatGiftDate(CalendarEventRegistrationInformation.RegistrationFee.Gift.GiftDate).ToShortDateString)
            oRegisterForEvent.AppendLine(GetEventName(CalendarEventRegistrationInformation.REEventID, plugin))
        End If
        Return oRegisterForEvent.ToString

    End Function

    ''' <summary>
    ''' Builds the same block layout for the gift kind; GiftInformation must be set. There is no
    ''' extra gift here, so the total is just the single gift amount.
    ''' </summary>
    Friend Function BuildTicketEventInfoBlock() As String
        Dim oRegisterForEvent As New Text.StringBuilder
        Dim moneyAmount As Single
        moneyAmount = GiftInformation.Gift.Amount

        If moneyAmount > 0 Then
            oRegisterForEvent.Append(BBFormatCurrency(moneyAmount, GiftInformation.Gift, plugin.Options))
            oRegisterForEvent.AppendLine(ConversionAmount(moneyAmount, GiftInformation.Gift, plugin.Options, LocaleCurrencyType()))
            oRegisterForEvent.AppendLine()
            oRegisterForEvent.AppendLine(FormatGiftDate(GiftInformation.Gift.GiftDate).ToShortDateString)

            ' The event name comes from EEREEventID, the gift's own event link.
            oRegisterForEvent.AppendLine(GetEventName(GiftInformation.EEREEventID, plugin))
            ' Inside the positive-amount branch this test always holds, so the funds line is
            ' always written there.
            If GiftInformation.Gift.Amount > 0 Then
                oRegisterForEvent.AppendLine(GiftAndRegInformationHelper.GetFunds(GiftInformation.Gift, plugin))
            End If
            If GiftInformation.Gift.AppealID > 0 Then oRegisterForEvent.AppendLine(plugin.CommonCode.Appeal_GetAppealDescription(GiftInformation.Gift.AppealID, plugin.CommonCode.APPEAL_UseShortDesc(), 0, 0))
        Else
            oRegisterForEvent.AppendLine(FormatGiftDate(GiftInformation.Gift.GiftDate).ToShortDateString)
            oRegisterForEvent.AppendLine(GetEventName(GiftInformation.EEREEventID, plugin))
        End If
        Return oRegisterForEvent.ToString
    End Function

    ''' <summary>
    ''' Lets the user pick a special event and stores its ID on whichever registration object is
    ''' set; a gift-kind helper is left unchanged.
    ''' </summary>
    Public Sub FindEvents()

        Dim oEvent As Eltelix.PIA.RE7.EventData.CSpecialEventClass = Nothing

        Try
            Dim oForm As New RE7SearchScreen(plugin.SessionContext)
            ' The lambda configures the screen before it is shown, so the search runs as soon as
            ' the screen opens.
            Dim bbDO As Eltelix.PIA.RE7.BBInterfaces.IBBDataObject = oForm.Show(Eltelix.PIA.RE7.BBInterfaces.bbSearchTypes.bdxSpecialEvents, Sub(screen As Eltelix.PIA.RE7.BBInterfaces.IBBSearchScreen)
                                                                                                                              screen.SearchOnLoad = True
                                                                                                                          End Sub)
            ' A cancelled search returns Nothing, which leaves REEventID as it was.
            If bbDO IsNot Nothing AndAlso EventRegistrationInformation IsNot Nothing Then
                oEvent = bbDO
                EventRegistrationInformation.REEventID = oEvent.Fields(Eltelix.PIA.RE7.BBInterfaces.ESpecialEventFields.sefID)
            End If
            If bbDO IsNot Nothing AndAlso CalendarEventRegistrationInformation IsNot Nothing Then
                oEvent = bbDO
                CalendarEventRegistrationInformation.REEventID = oEvent.Fields(Eltelix.PIA.RE7.BBInterfaces.ESpecialEventFields.sefID)
            End If
        Catch ex As Exception
            ' Errors are reported to the user through the plugin and not rethrown, so callers
            ' continue as if no event was chosen.
            plugin.HandleException(ex, plugin.SessionContext.MsgBoxCaption, False)
        Finally
            ' oEvent is only assigned when a registration object received the ID, so only that
            ' case calls CloseDown on the selected event object.
            If oEvent IsNot Nothing Then
                oEvent.CloseDown()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the LO portion of the block with Event. Currently used for
    '''     Event Registration and Ticket Event reports.
    ''' </summary>
    Public Function BuildEventLOBlock(Optional includeAmount As Boolean = False) As String
        ' Checks sources in a fixed order: the team-event name, then the calendar-event name, then
        ' the gift's event ID, and finally the matched-event text from BuildEventMatchBlock.
        Dim rtn As String
        Dim amountString As String

        ' A blank or whitespace-only event name counts as absent, so that registration drops
        ' through to the later checks and, at the end, to the matched-event block.
        If EventRegistrationInformation IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(EventRegistrationInformation.LOEventName) Then
            With EventRegistrationInformation
                If includeAmount Then
                    Dim totalPayment As Double = .RegistrationFee.Gift.Amount
                    If (.ExtraGift IsNot Nothing) Then totalPayment += .ExtraGift.Gift.Amount
                    ' With a fee of 25 and an extra gift of 10, the name is followed by a space
                    ' and the formatted 35 in parentheses; the fee gift's settings drive the
                    ' formatting.
                    amountString = $" ({BBFormatCurrency(totalPayment, .RegistrationFee.Gift, plugin.Options)})"
                Else
                    amountString = String.Empty
                End If

                rtn = $"{ .LOEventName}{amountString}"
            End With
        ElseIf CalendarEventRegistrationInformation IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CalendarEventRegistrationInformation.LOEventName) Then
            With CalendarEventRegistrationInformation
                If includeAmount Then
                    Dim totalPayment As Double = .RegistrationFee.Gift.Amount
                    If (.ExtraGift IsNot Nothing) Then totalPayment += .ExtraGift.Gift.Amount
                    amountString = $" ({BBFormatCurrency(totalPayment, .RegistrationFee.Gift, plugin.Options)})"
                Else
                    amountString = String.Empty
                End If

                rtn = $"{ .LOEventName}{amountString}"
            End With
        ElseIf GiftInformation IsNot Nothing AndAlso GiftInformation.EEREEventID > 0 Then
            If includeAmount Then
                Dim totalPayment As Double = GiftInformation.Gift.Amount
                amountString = $" ({BBFormatCurrency(totalPayment, GiftInformation.Gift, plugin.Options)})"
            Else
                amountString = String.Empty
            End If

            rtn = $"{GetEventName(GiftInformation.EEREEventID, plugin)}{amountString}"
        Else
            ' Reached when no online event name or gift event ID is present, so the text is built
            ' from the matched event IDs.
            rtn = BuildEventMatchBlock(includeAmount)
        End If

        Return rtn
    End Function

    ''' <summary>
    ''' Writes one line per money part of the matched event, each in the form "event name: label"
    ''' with an optional amount, and returns an empty string when the event ID is not positive.
    ''' </summary>
    Public Function BuildEventMatchBlock(Optional IncludeAmount As Boolean = False) As String
        Dim oRegisterForEvent As New Text.StringBuilder
        Dim amountString As String
        If EventRegistrationInformation IsNot Nothing Then
            With EventRegistrationInformation
                ' A non-positive ID means no event has been matched yet, for example before
                ' FindEvents stores one.
                If .REEventID > 0 Then
                    If .RegistrationFee.Gift.Amount > 0 Then
                        If IncludeAmount Then
                            amountString = $" ({BBFormatCurrency(.RegistrationFee.Gift.Amount, .RegistrationFee.Gift, plugin.Options)})"
                        Else
                            amountString = String.Empty
                        End If

                        ' The fee line appears only for a positive fee, so a free registration
                        ' produces no "Registration fee" line.
                        oRegisterForEvent.AppendLine($"{GetEventName(.REEventID, plugin)}: Registration fee{amountString}")
                    End If
                    If .ExtraGift IsNot Nothing Then
                        If IncludeAmount Then
                            amountString = $" ({BBFormatCurrency(.ExtraGift.Gift.Amount, .ExtraGift.Gift, plugin.Options)})"
                        Else
                            amountString = String.Empty
                        End If

                        ' The extra gift line is written whenever an extra gift exists, even one
                        ' with a zero amount.
                        oRegisterForEvent.AppendLine($"{GetEventName(.REEventID, plugin)}: Additional gift{amountString}")
                    End If
                    ' With a zero fee and no extra gift, nothing has been written yet, so the bare
                    ' event name is used to keep the result from being empty.
                    If oRegisterForEvent.Length <= 0 Then
                        oRegisterForEvent.AppendLine(GetEventName(.REEventID, plugin))
                    End If
                End If
            End With

        ElseIf CalendarEventRegistrationInformation IsNot Nothing Then
            With CalendarEventRegistrationInformation
                If .REEventID > 0 Then
                    If .RegistrationFee.Gift.Amount > 0 Then
                        If IncludeAmount Then
                            amountString = $" ({BBFormatCurrency(.RegistrationFee.Gift.Amount, .RegistrationFee.Gift, plugin.Options)})"
                        Else
                            amountString = String.Empty
                        End If

                        oRegisterForEvent.AppendLine($"{GetEventName(.REEventID, plugin)}: Registration fee{amountString}")
                    End If
                    If .ExtraGift IsNot Nothing Then
                        If IncludeAmount Then
                            amountString = $" ({BBFormatCurrency(.ExtraGift.Gift.Amount, .ExtraGift.Gift, plugin.Options)})"
                        Else
                            amountString = String.Empty
                        End If

                        oRegisterForEvent.AppendLine($"{GetEventName(.REEventID, plugin)}: Additional gift{amountString}")
                    End If
                    If oRegisterForEvent.Length <= 0 Then
                        oRegisterForEvent.AppendLine(GetEventName(.REEventID, plugin))
                    End If
                End If
            End With

        ElseIf GiftInformation IsNot Nothing Then
            With GiftInformation
                ' The gift kind has only one money part, so it can write at most the fee line or
                ' the bare name.
                If .EEREEventID > 0 Then
                    If .Gift.Amount > 0 Then
                        If IncludeAmount Then
                            amountString = $" ({BBFormatCurrency(.Gift.Amount, .Gift, plugin.Options)})"
                        Else
                            amountString = String.Empty
                        End If

                        oRegisterForEvent.AppendLine($"{GetEventName(.EEREEventID, plugin)}: Registration fee{amountString}")
                    End If
                    If oRegisterForEvent.Length <= 0 Then
                        oRegisterForEvent.AppendLine(GetEventName(.EEREEventID, plugin))
                    End If
                End If
            End With
        End If
        ' Each written line ends with a line break, so callers get text ending in a newline unless
        ' it is empty.
        Return oRegisterForEvent.ToString
    End Function

    ''' <summary>
    ''' Uses the plugin passed in, not the stored field, and does nothing unless a team-event
    ''' registration is held.
    ''' </summary>
    Public Sub EditSplitGiftFunds(ByVal plugin As Plugin)
        If Me.EventRegistrationInformation IsNot Nothing Then
            Try
                ' The Using block disposes the dialog after ShowDialog returns or throws.
                Using eventFunds As New frm_SplitGifts

                    eventFunds.Plugin = plugin

                    ' The fee and extra gift designations are merged into one list in that order,
                    ' and a missing list from either gift is skipped.
                    Dim designations As New List(Of GiftInformation.DesignationInformation)()

                    If EventRegistrationInformation.RegistrationFee.Gift.Designations IsNot Nothing Then
                        designations.AddRange(EventRegistrationInformation.RegistrationFee.Gift.Designations)
                    End If

                    If EventRegistrationInformation.ExtraGift IsNot Nothing AndAlso EventRegistrationInformation.ExtraGift.Gift.Designations IsNot Nothing Then
                        designations.AddRange(EventRegistrationInformation.ExtraGift.Gift.Designations)
                    End If

                    ' The dialog receives an array built from these references, so any edits made
                    ' through it apply to the same designation objects held by the transaction.
                    eventFunds.Designations = designations.ToArray()

                    'Get the ISO code to pass to the form
                    eventFunds.ISO4217 = GetGiftISO4217(EventRegistrationInformation.RegistrationFee.Gift)

                    ' The currency code set just above comes only from the fee gift, so extra-gift
                    ' designations are shown in that same currency.
                    eventFunds.ShowDialog()
                End Using
            Catch ex As Exception
                plugin.HandleException(ex, plugin.SessionContext.MsgBoxCaption, False)
            End Try
        End If
    End Sub

End Class
