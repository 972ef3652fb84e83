Namespace UtilityCodeUI
Public Class UtilityUI
    ''' <summary>
    ''' Dropdown never narrower than the box itself. An empty list measures zero, so it falls back
    ''' to the design width.
    ''' </summary>
    Public Shared Sub AdjustComboDropDownWidth(ByRef oComboBox As ComboBox)

        Dim grfx As Graphics
        Dim intMaxWidth As Single = 0
        Dim vItem As Object

        Try
            With oComboBox

                grfx = .CreateGraphics

                For Each vItem In .Items
                    ' Each entry is measured by its ToString text in the box's own font.
                    intMaxWidth = Math.Max(intMaxWidth, grfx.MeasureString(vItem.ToString, .Font).Width)
                Next

                .DropDownWidth = Math.Max(intMaxWidth, .Width)

            End With
        Catch ex As Exception
            'If - at any point - there is a problem adjusting the combo drop down
            'width, just ignore it - continue using the drop down as configured
            'by the UI design. This operatation is for providing a richer UI
            'experience, only.  It is NOT critical to the function of the 
            'application.
        Finally
            ' grfx is still Nothing if CreateGraphics failed, so disposal is guarded.
            If grfx IsNot Nothing Then
                grfx.Dispose()
                grfx = Nothing
            End If
        End Try

    End Sub

End Class
End Namespace
