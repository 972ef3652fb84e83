' Stand-in for the online service adapter's host-side DTOs (Eltelix.WebServices.DTO.RE, .RE.Events): the
' attribute types and table entry mappings the merge sends, and the event prices and registration fee
' unit of the batch code.
Namespace Eltelix.WebServices.DTO.RE

    ''' <summary>The host's AttributeTypes.TypeOfData.</summary>
    Public Enum AttributeDataType
        Text = 1
        Number = 2
        DateTime = 3
        Currency = 4
        YesNo = 5
        Table = 7
        PartialDate = 8
    End Enum

    ''' <summary>The host's AttributeTypes.RecordType.</summary>
    Public Enum AttributeRecordType
        Constituent = 1
    End Enum

    Public Class AttributeType
        Public ID As Integer?
        Public Name As String
        Public RecordType As AttributeRecordType
        Public DataType As AttributeDataType
    End Class

    Public Class TableEntryMapping
        Public ID As Integer
        Public Name As String
        Public UniversalFieldName As String
    End Class

End Namespace

Namespace Eltelix.WebServices.DTO.RE.Events

    Public Class RegistrationFee
        Public Unit As String
    End Class

    Public Class EventPrice
        Public EntryID As Integer?
        Public EventPriceID As Integer
        Public Unit As String
        Public GiftAmount As Single
        Public ReceiptAmount As Single
    End Class

End Namespace
