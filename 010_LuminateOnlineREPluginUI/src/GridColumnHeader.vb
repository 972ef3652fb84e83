''' <summary>
''' Pairs a grid column's name with its sgColTypes column type; both are set once by the constructor
''' and exposed as public fields.
''' </summary>
<CLSCompliant(False)> _
Public Class GridColumnHeader

    Public ColumnName As String
    Public ColumnType As Eltelix.PIA.RE7.LO_SCWrap.sgColTypes

    Public Sub New(ByVal sColumnName As String, ByVal iColumnType As Eltelix.PIA.RE7.LO_SCWrap.sgColTypes)
        Me.ColumnName = sColumnName
        Me.ColumnType = iColumnType
    End Sub
End Class
