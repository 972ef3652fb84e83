Imports Eltelix.WebServices.Adapter.RE.LO.Data

''' <summary>
''' Gift filter on the fund of the gift, or of one of its designations. A registration passes on
''' its fee or its extra gift.
''' </summary>
Friend Class FundFilterControl
    Inherits ComboBoxFilter

    Public ReadOnly Property FundID As Integer
        Get
            Return selectedItem.id
        End Get
    End Property

    Friend Overrides Function GetName() As String
        Return "Fund"
    End Function

    ''' <summary>
    ''' An inactive filter lets every gift through, and a missing gift always fails. Otherwise the
    ''' gift passes on its own fund or on any designation; for example, with fund 7 chosen, a gift
    ''' on fund 3 that has a designation with BackOfficeID 7 passes.
    ''' </summary>
    Public Overrides Function Passes(trans As GiftTransaction) As Boolean
        If Not IsActive() Then Return True
        If trans Is Nothing OrElse trans.Gift Is Nothing Then Return False
        If trans.Gift.FundID = selectedItem.id Then Return True
        If trans.Gift.Designations IsNot Nothing Then
            For Each designation As GiftInformation.DesignationInformation In trans.Gift.Designations
                If designation.BackOfficeID = selectedItem.id Then Return True
            Next
        End If
        Return False
    End Function

    Public Overrides Function Passes(trans As TeamRaiserRegistrationTransaction) As Boolean
        ' When active, a registration passes if either its fee or its extra gift passes; a missing
        ' extra gift fails at the gift's null check.
        Return Passes(trans.RegistrationFee) OrElse (IsActive() AndAlso Passes(trans.ExtraGift))
    End Function

    Public Overrides Function Passes(trans As LOCalendarEventRegistrationTransaction) As Boolean
        Return Passes(trans.RegistrationFee) OrElse (IsActive() AndAlso Passes(trans.ExtraGift))
    End Function

End Class
