' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.REVBAMT: the macro
' application object the host hands to a macro class.
Namespace Eltelix.PIA.RE7.REVBAMT
    Public Interface IBBMacroClass
        Inherits _IBBMacroClass
    End Interface

    Public Class REApplicationMT
        Public Sub New(userName As String)
            SessionContext = New HostStandIn.SessionContext(userName)
        End Sub

        Public ReadOnly Property SessionContext As BBInterfaces.IBBSessionContext
    End Class
End Namespace
