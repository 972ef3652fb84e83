<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ComboBoxFilter
    Inherits UserControl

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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        ComboBoxOptions = New System.Windows.Forms.ComboBox
        ComboBoxLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ComboBoxOptions
        '
        Me.ComboBoxOptions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxOptions.DropDownWidth = 50
        Me.ComboBoxOptions.FormattingEnabled = True
        Me.ComboBoxOptions.Location = New System.Drawing.Point(3, 17)
        Me.ComboBoxOptions.MaxDropDownItems = 20
        Me.ComboBoxOptions.Name = "ComboBoxOptions"
        Me.ComboBoxOptions.Size = New System.Drawing.Size(182, 21)
        Me.ComboBoxOptions.TabIndex = 0
        '
        'ComboBoxLabel
        '
        Me.ComboBoxLabel.AutoSize = True
        Me.ComboBoxLabel.Location = New System.Drawing.Point(3, 0)
        Me.ComboBoxLabel.Name = "ComboBoxLabel"
        Me.ComboBoxLabel.Size = New System.Drawing.Size(84, 13)
        Me.ComboBoxLabel.TabIndex = 1
        Me.ComboBoxLabel.Text = "ComboBoxLabel"
        '
        'ComboBoxFilter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ComboBoxLabel)
        Me.Controls.Add(Me.ComboBoxOptions)
        Me.Name = "ComboBoxFilter"
        Me.Size = New System.Drawing.Size(190, 41)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ComboBoxOptions As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxLabel As System.Windows.Forms.Label
End Class
