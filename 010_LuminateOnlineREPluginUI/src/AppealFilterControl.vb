Imports Eltelix.WebServices.Adapter.RE.LO.Data

''' <summary>
''' Gift filter on the appeal of the gift. A registration passes on its fee or its extra gift.
''' </summary>
Friend Class AppealFilterControl
    Inherits ComboBoxFilter

    Public ReadOnly Property AppealID As Integer
        Get
            Return selectedItem.id
        End Get
    End Property

    Friend Overrides Function GetName() As String
        Return "Appeal"
    End Function

    Public Overrides Function Passes(trans As GiftTransaction) As Boolean
        ' An inactive filter lets every gift through, Nothing included.
        If Not IsActive() Then Return True
        ' When active, a missing transaction or gift fails rather than throwing.
        Return trans IsNot Nothing AndAlso trans.Gift IsNot Nothing AndAlso trans.Gift.AppealID = selectedItem.id
    End Function

    Public Overrides Function Passes(trans As TeamRaiserRegistrationTransaction) As Boolean
        ' The fee goes through the gift overload, which passes everything when inactive; the extra
        ' gift counts only when active. For example, with appeal 7 selected, a fee on appeal 5
        ' plus an extra gift on 7 passes.
        Return Passes(trans.RegistrationFee) OrElse (IsActive() AndAlso Passes(trans.ExtraGift))
    End Function

    Public Overrides Function Passes(trans As LOCalendarEventRegistrationTransaction) As Boolean
        Return Passes(trans.RegistrationFee) OrElse (IsActive() AndAlso Passes(trans.ExtraGift))
    End Function

End Class
