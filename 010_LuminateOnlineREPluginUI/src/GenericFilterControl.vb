' Defines a base panel for filter controls whose overridable members do nothing by default, so any
' instance counts no active filters and passes every transaction.
Imports Eltelix.WebServices.Adapter.RE.LO.Data

Public Class GenericFilterControl
    Inherits FlowLayoutPanel

    Public Overridable Sub Apply_Click()
    End Sub
    Public Overridable Sub Reset()
    End Sub
    Public Overridable Sub Reload()
    End Sub
    Public Overridable Function GetNumActiveFilters() As Integer
        Return 0
    End Function
    Public Overridable Function Passes(trans As Object) As Boolean
        Return True
    End Function
End Class
