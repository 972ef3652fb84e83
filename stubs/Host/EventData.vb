' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.EventData: special events
' (SPECIAL_EVENT) and their prices (EVENTPRICES, UNIT = a TABLEENTRIES entry).
Imports HostStandIn

Namespace Eltelix.PIA.RE7.EventData

    Public Class CSpecialEvent
        Inherits DataObject

        Public Sub New()
            MyBase.New("SPECIAL_EVENT", GetType(BBInterfaces.ESpecialEventFields))
        End Sub

        Public ReadOnly Property Prices As CEventPrices
            Get
                Dim p As New CEventPrices
                p.LoadFor(Context, RowID)
                Return p
            End Get
        End Property
    End Class

    Public Class CSpecialEventClass
        Inherits CSpecialEvent
    End Class

    Public Class CEventPrice
        Inherits DataObject

        Public Sub New()
            MyBase.New("EVENTPRICES", GetType(EEventPricesFields))
        End Sub

        ''' <summary>The price unit in words.</summary>
        Protected Overrides Function GetField(column As String) As Object
            If column.Equals("UNIT_DESC", StringComparison.OrdinalIgnoreCase) Then
                Return New RELibB.CCodeTablesServer().GetTableEntryLongDescription(CInt(If(GetValue("UNIT"), 0)))
            End If
            Return MyBase.GetField(column)
        End Function
    End Class

    Public Class CEventPrices
        Inherits DataObjectList(Of CEventPrice)

        Public Sub New()
            MyBase.New("EVENTID")
        End Sub
    End Class

    Public Enum EEventPricesFields
        ID = 1
        EVENTID = 2
        UNIT = 3
        GIFTAMOUNT = 4
        RECEIPTAMOUNT = 5
        UNIT_DESC = 6
        EXT_fld_Unit = 6
    End Enum
End Namespace
