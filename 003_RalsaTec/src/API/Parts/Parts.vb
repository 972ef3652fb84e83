Imports RalsaTec.API.Parts
Imports Eltelix.NetCommunity.WebService.Interfaces

Namespace API.Parts

    ''' <summary>
    ''' LoadCustomContentFromPartId returns Object, so callers must cast the result to the Type they
    ''' pass. SaveCustomContentToPartId writes the object back to the same part id.
    ''' </summary>
    Public MustInherit Class Parts

#Region "Custom Content Methods"

        Public MustOverride Function GetAllPartsOfType(ByVal PartTypeId As Integer) As System.Collections.Generic.List(Of PartInfo)

        Public MustOverride Function GetPartTypeInfoByName(ByVal PartTypeName As String) As PartTypeInfo


        ''' <summary>
        ''' Loads the custom content object from the partId that is passed and returns it as the specified Type
        ''' </summary>
        Public MustOverride Function LoadCustomContentFromPartId(ByVal partId As Integer, ByVal Type As Type) As Object
        ''' <summary>
        ''' Saves the custom content object to the part identified by its partId
        ''' </summary>
        Public MustOverride Sub SaveCustomContentToPartId(ByVal partId As Integer, ByVal CustomContent As Object)

#End Region

#Region "Create New Part"
        Public MustOverride Function CreateNewPartInstance(ByVal args As NewPartInstanceArgs) As Integer
#End Region

    End Class

    ''' <summary>
    ''' Returned by GetPartTypeInfoByName.
    ''' </summary>
    Public Class PartTypeInfo
        Public Name As String
        Public Id As Integer
    End Class
End Namespace
