Namespace ProcessForm

Partial Public Class frm_Processing

    Partial Private Class FormShower

        ''' <summary>
        ''' Cleans up and closes the registered busy form, on its own thread, and forgets it. Does
        ''' nothing when no form is shown or it is already disposed.
        ''' </summary>
        Friend Sub HideBusyForm()
            Dim oForm As frm_Processing = moBusyForm
            moBusyForm = Nothing
            If oForm Is Nothing OrElse oForm.IsDisposed Then Return
            If oForm.InvokeRequired Then
                oForm.Invoke(New CloseDownDelegate(AddressOf oForm.CloseDown))
                oForm.Invoke(New CloseDelegate(AddressOf oForm.Close))
            Else
                oForm.CloseDown()
                oForm.Close()
            End If
        End Sub

    End Class

End Class
End Namespace
