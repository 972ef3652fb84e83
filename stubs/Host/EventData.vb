' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.EventData: special events
' (SPECIAL_EVENT), their prices (EVENTPRICES, UNIT = a TABLEENTRIES entry) and participants
' (PARTICIPANTS, with their attributes in PARTICIPANTATTRIBUTES).
Imports Eltelix.PIA.RE7.BBInterfaces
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

    ''' <summary>A record registered for an event. Saving a second registration of the record for
    ''' the event asks whether to go on; saving one with a fee asks whether to create its
    ''' registration gift (a GIFT of the fee).</summary>
    Public Class CParticipant
        Inherits DataObject

        Public Event PromptToContinueSave(ByVal sMsg As String, ByRef bContinueSave As Boolean)
        Public Event RequestPermissionToCreateGift(ByRef bContinue As Boolean)
        Private _attributes As CParticipantAttributes

        Public Sub New()
            MyBase.New("PARTICIPANTS", GetType(EParticipantFields))
        End Sub

        Public ReadOnly Property Attributes As IBBAttributesAPI
            Get
                If _attributes Is Nothing Then
                    _attributes = New CParticipantAttributes
                    _attributes.LoadFor(Context, RowID)
                End If
                Return _attributes
            End Get
        End Property

        Public Overrides Sub Save()
            If RowID <= 0 AndAlso CInt(Host.Db.Scalar("SELECT COUNT(*) FROM PARTICIPANTS WHERE EVENTID = @p0 AND RECORDSID = @p1", GetValue("EVENTID"), GetValue("RECORDSID"))) > 0 Then
                Dim goOn As Boolean
                RaiseEvent PromptToContinueSave("The constituent is already a participant of this event.", goOn)
                If Not goOn Then Return
            End If
            MyBase.Save()
            If _attributes IsNot Nothing Then _attributes.SaveFor(RowID)
            Dim createGift As Boolean = CDec(If(GetValue("FEE"), 0)) > 0
            If createGift Then RaiseEvent RequestPermissionToCreateGift(createGift)
            If createGift Then Host.Db.Execute("INSERT INTO GIFT (ID, CONSTIT_ID, TYPE, AMOUNT, DTE) SELECT COALESCE(MAX(ID), 0) + 1, @p0, 1, @p1, @p2 FROM GIFT", GetValue("RECORDSID"), GetValue("FEE"), Now)
        End Sub
    End Class

    Public Class CParticipantAttribute
        Inherits CAttributeBase

        Public Sub New()
            MyBase.New("PARTICIPANTATTRIBUTES")
        End Sub
    End Class

    Public Class CParticipantAttributes
        Inherits CAttributeList(Of CParticipantAttribute)
    End Class

    Public Enum EParticipantFields
        ID = 1
        EVENTID = 2
        RECORDSID = 3
        UNIT = 4
        FEE = 5
    End Enum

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
