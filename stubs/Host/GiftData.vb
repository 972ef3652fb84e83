' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.GiftData: committed gifts
' (GIFT) with their splits, tributes and soft credits (see HostStandIn.vb).
Imports HostStandIn

Namespace Eltelix.PIA.RE7.GiftData

    Public Class CGift
        Inherits DataObject

        Private _softCredits As CGiftSoftCredits

        Public Sub New()
            MyBase.New("GIFT", GetType(EGiftFields))
        End Sub

        Public ReadOnly Property SoftCredits As CGiftSoftCredits
            Get
                If _softCredits Is Nothing Then
                    _softCredits = New CGiftSoftCredits
                    _softCredits.LoadFor(Context, RowID)
                End If
                Return _softCredits
            End Get
        End Property

        Public Overrides Sub Save()
            MyBase.Save()
            If _softCredits IsNot Nothing Then _softCredits.SaveFor(RowID)
        End Sub
    End Class

    Public Class CGiftSoftCredit
        Inherits DataObject

        Public Sub New()
            MyBase.New("GIFTSOFTCREDIT", GetType(EGiftSoftCreditFields))
        End Sub
    End Class

    Public Class CGiftSoftCredits
        Inherits DataObjectList(Of CGiftSoftCredit)

        Public Sub New()
            MyBase.New("GIFTID")
        End Sub
    End Class

    Public Class CGiftSplit
        Inherits DataObject

        Public Sub New()
            MyBase.New("GIFTSPLIT", GetType(EGiftSplitFields))
        End Sub
    End Class

    Public Class CGiftSplits
        Inherits DataObjectList(Of CGiftSplit)

        Public Sub New()
            MyBase.New("GIFTID")
        End Sub
    End Class

    Public Class CGiftTribute
        Inherits DataObject

        Public Sub New()
            MyBase.New("GIFTTRIBUTE", GetType(EGiftTributeFields))
        End Sub
    End Class

    Public Class CGiftTributes
        Inherits DataObjectList(Of CGiftTribute)

        Public Sub New()
            MyBase.New("GIFTID")
        End Sub
    End Class

    Public Enum EGiftFields
        ID = 1
        CONSTIT_ID = 2
        AMOUNT = 3
        DTE = 4
        FUND = 5
        APPEAL = 6
        TRANSACTION_ID = 7
        [TYPE] = 8
    End Enum

    Public Enum EGiftSoftCreditFields
        ID = 1
        GIFTID = 2
        CONSTIT_ID = 3
        gift_fld_CONSTIT_ID = 3
        BACK_OFFICE_ID = 4
        gift_fld_BACK_OFFICE_ID = 4
        AMOUNT = 5
    End Enum

    Public Enum EGiftSplitFields
        ID = 1
        GIFTID = 2
        FUND = 3
        APPEAL = 4
        CAMPAIGN = 5
        Campaign_Lookup_ID = 5
        AMOUNT = 6
    End Enum

    Public Enum EGiftTributeFields
        ID = 1
        GIFTID = 2
        Tribute_ID = 3
        Tribute_Type = 4
    End Enum
End Namespace
