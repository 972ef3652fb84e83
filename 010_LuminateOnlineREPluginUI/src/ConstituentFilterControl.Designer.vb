<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConstituentFilterControl
    Inherits GenericFilterControl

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
        Me.ConstitHasGiftFilterControl = New LuminateOnlineREPluginUI.ConstitHasGiftFilterControl()
        Me.DateFilterControl = New LuminateOnlineREPluginUI.DateFilterControl()
        Me.SuspendLayout()
        '
        'ConstitHasGiftFilterControl
        '
        Me.ConstitHasGiftFilterControl.Location = New System.Drawing.Point(8, 100)
        Me.ConstitHasGiftFilterControl.Name = "ConstitHasGiftFilterControl"
        Me.ConstitHasGiftFilterControl.Size = New System.Drawing.Size(185, 62)
        Me.ConstitHasGiftFilterControl.TabIndex = 9
        '
        'DateFilterControl
        '
        Me.DateFilterControl.allDates = True
        Me.DateFilterControl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DateFilterControl.Location = New System.Drawing.Point(8, 0)
        Me.DateFilterControl.Name = "DateFilterControl"
        Me.DateFilterControl.Size = New System.Drawing.Size(190, 94)
        Me.DateFilterControl.TabIndex = 8
        '
        'ConstituentFilterControl
        '
        Me.Controls.Add(Me.DateFilterControl)
        Me.Controls.Add(Me.ConstitHasGiftFilterControl)
        Me.Name = "ConstituentFilterControl"
        Me.Size = New System.Drawing.Size(200, 168)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DateFilterControl As DateFilterControl
    Friend WithEvents ConstitHasGiftFilterControl As ConstitHasGiftFilterControl
End Class
