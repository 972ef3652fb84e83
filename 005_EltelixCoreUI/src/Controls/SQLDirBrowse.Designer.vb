Namespace Controls
Partial Class SQLDirBrowse
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents tvBrowse As System.Windows.Forms.TreeView
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.tvBrowse = New System.Windows.Forms.TreeView
        Me.SuspendLayout()
        '
        'tvBrowse
        '
        Me.tvBrowse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvBrowse.ImageIndex = -1
        Me.tvBrowse.Name = "tvBrowse"
        Me.tvBrowse.SelectedImageIndex = -1
        Me.tvBrowse.Size = New System.Drawing.Size(77, 74)
        Me.tvBrowse.TabIndex = 0
        '
        'SQLDirBrowse
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.tvBrowse})
        Me.Name = "SQLDirBrowse"
        Me.Size = New System.Drawing.Size(77, 74)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
