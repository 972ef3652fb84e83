' Default request handler whose GetResponse returns Nothing; subclasses override GetResponse to
' produce a reply.
Imports Eltelix.NetCommunity.WebService.Interfaces

Namespace CustomServiceMethods
  Public Class CustomMethodBase
    Implements IRequestHandler

    Public Overridable Function GetResponse(ByVal sender As IRequestSender, ByVal args As Object) As Object Implements IRequestHandler.GetResponse
      Return Nothing
    End Function
  End Class
End Namespace
