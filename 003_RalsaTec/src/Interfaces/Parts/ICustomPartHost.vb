' Host of a custom part: a settable Content, plus the read-only NetCommunity interface and the
' concrete API object.
Namespace Interfaces.Parts
Public Interface ICustomPartHost

   Property Content() As ICurrentContent

   ReadOnly Property NetCommunity() As INetCommunity

   ReadOnly Property API() As RalsaTec.API.NetCommunity
End Interface
End Namespace
