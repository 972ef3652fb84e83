''' <summary>
''' Base for grid rows that expose their cells through Columns.
''' </summary>
<System.CLSCompliant(False)>
Public MustInherit Class GridRow

    Public MustOverride ReadOnly Property Columns As Object()

    Public Sub New()
    End Sub

End Class
