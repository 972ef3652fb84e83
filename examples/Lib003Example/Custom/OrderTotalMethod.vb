Imports RalsaTec.CustomServiceMethods

''' <summary>The reply of the custom method: the order's total and how many lines it had.</summary>
Public Class OrderTotal
    Public Lines As Integer
    Public Total As Decimal
End Class

''' <summary>A custom web-service method: totals the amounts it is sent.</summary>
<CustomServiceMethod("6f1c2a10-0000-4000-8000-000000000001:6f1c2a10-0000-4000-8000-000000000002:6f1c2a10-0000-4000-8000-000000000003")>
Public Class OrderTotalMethod
    Inherits CustomMethodBase

    Public Overrides Function GetResponse(sender As Eltelix.NetCommunity.WebService.Interfaces.IRequestSender, args As Object) As Object
        Dim amounts = CType(args, Decimal())
        Return New OrderTotal With {.Lines = amounts.Length, .Total = amounts.Sum()}
    End Function
End Class
