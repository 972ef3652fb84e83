' Stand-in for the AppFx web API library: 003's API.NetCommunity only names the provider type
' as the return type of a property that the web host implements.
Namespace Eltelix.AppFx.WebAPI
    Public Class AppFxWebServiceProvider
    End Class
End Namespace
