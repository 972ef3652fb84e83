' Holds a part's ID and name together with its part type ID and type name.
Imports RalsaTec.API.Parts
Imports Eltelix.NetCommunity.WebService.Interfaces

Namespace API.Parts

    Public Class PartInfo
        Public PartId As Integer
        Public PartName As String
        Public PartTypeId As Integer
        Public PartTypeName As String
    End Class

End Namespace
