' Copies an UnprocessedDonationOrReg into one set of fields: donor, gift and solicitor always come
' from its Data. When the donation is an event registration, the team or calendar registration and
' its RE event ID are also copied.
Imports Eltelix.WebServices.Adapter.RE.LO.Data

Friend Class GiftAndRegistrationTransactionData
    Friend Donor As DonorInformation
    Friend Gift As GiftInformation
    Friend Solicitor As SolicitorInformation
    Friend REEventID As Integer
    Friend Registration As TeamRaiserRegistrationTransaction
    Friend CalendarRegistration As LOCalendarEventRegistrationTransaction
    Friend Donation As UnprocessedDonationOrReg

    Friend Sub New(ByVal donation As UnprocessedDonationOrReg)
        Me.Donor = donation.Data.Donor
        Me.Gift = donation.Data.Gift
        Me.Solicitor = donation.Data.Solicitor
        Me.Donation = donation

        ' The check matches the exact type, so subclasses are not treated as event registrations.
        ' For other donations REEventID stays 0 and both registration fields stay Nothing.
        If donation.GetType() Is GetType(UnprocessedEventReg) Then
            With CType(donation, UnprocessedEventReg)
                ' RegData takes priority, and the calendar registration is used only when RegData
                ' is Nothing.
                If .RegData Is Nothing Then
                    Me.CalendarRegistration = .CalRegData
                    Me.REEventID = Me.CalendarRegistration.REEventID
                Else
                    Me.Registration = .RegData
                    Me.REEventID = Me.Registration.REEventID
                End If
            End With
        End If
    End Sub

End Class
