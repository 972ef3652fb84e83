' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.CFAData: funds (FUND).
Imports HostStandIn

Namespace Eltelix.PIA.RE7.CFAData

    Public Class CFund
        Inherits DataObject

        Public Sub New()
            MyBase.New("FUND", GetType(EfundFields))
        End Sub
    End Class

    Public Enum EfundFields
        ID = 1
        LOOKUP_ID = 2
        DESCRIPTION = 3
        DEFAULT_APPEAL = 4
        Fund_fld_DEFAULT_APPEAL = 4
        DEFAULT_CAMPAIGN = 5
        FUND_fld_DEFAULT_CAMPAIGN = 5
    End Enum
End Namespace
