Option Explicit On 
Option Strict On

Namespace Dialogs
Partial Class BBPanelDialog
    Inherits BBDialog

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            DialogPanels.Clear()
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected WithEvents ParentPanel As System.Windows.Forms.Panel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ParentPanel = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'ParentPanel
        '
        Me.ParentPanel.DockPadding.All = 10
        Me.ParentPanel.Name = "ParentPanel"
        Me.ParentPanel.TabIndex = 3
        '
        'BBPanelDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(420, 381)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.ParentPanel})
        Me.MinimumSize = New System.Drawing.Size(184, 184)
        Me.Name = "BBPanelDialog"
        Me.Text = "BBPanelDialog"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
