Namespace Controls

    Partial Class BBControlBase
        Inherits System.Windows.Forms.UserControl

        ''' <summary> Dispose(ByVal disposing As Boolean) overrides Dispose to clean up the component list. </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (Me.components Is Nothing) Then
                    Me.components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary> Required by the Windows Form Designer </summary>
        Private components As System.ComponentModel.IContainer

        ''' <summary> Required method for Designer support - do not modify the contents of this method with the code editor. </summary>
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.Name = "BBControlBase"
        End Sub

    End Class

End Namespace
