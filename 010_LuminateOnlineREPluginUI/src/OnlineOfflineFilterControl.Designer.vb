<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OnlineOfflineFilterControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.OnlineOfflineTreeView = New System.Windows.Forms.TreeView()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(3, 2)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(72, 13)
        Me.Label6.TabIndex = 39
        Me.Label6.Text = "Online/Offline"
        '
        'OnlineOfflineTreeView
        '
        Me.OnlineOfflineTreeView.CheckBoxes = True
        Me.OnlineOfflineTreeView.Location = New System.Drawing.Point(3, 19)
        Me.OnlineOfflineTreeView.Name = "OnlineOfflineTreeView"
        Me.OnlineOfflineTreeView.Size = New System.Drawing.Size(182, 41)
        Me.OnlineOfflineTreeView.TabIndex = 38
        '
        'OnlineOfflineFilterControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.OnlineOfflineTreeView)
        Me.Name = "OnlineOfflineFilterControl"
        Me.Size = New System.Drawing.Size(190, 63)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents OnlineOfflineTreeView As System.Windows.Forms.TreeView

End Class
