Partial Class GenericEditWithButton
    Inherits System.Windows.Forms.UserControl

    'The control overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblOpen As Eltelix.CoreUI.Controls.BBLabelBase
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents tbiShowDialog As Eltelix.CoreUI.Controls.BBToolbarItem

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblOpen = New Eltelix.CoreUI.Controls.BBLabelBase
        Me.tbiShowDialog = New Eltelix.CoreUI.Controls.BBToolbarItem
        Me.txtFile = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'lblOpen
        '
        Me.lblOpen.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblOpen.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblOpen.Name = "lblOpen"
        Me.lblOpen.Size = New System.Drawing.Size(64, 16)
        Me.lblOpen.TabIndex = 0
        Me.lblOpen.Text = "Select file:"
        '
        'tbiShowDialog
        '
        Me.tbiShowDialog.Style = Eltelix.CoreUI.Controls.BBToolbarItem.BBToolbarItemStyles.StanardButton
        Me.tbiShowDialog.DisplayStyle = Eltelix.CoreUI.Controls.BBToolbarItem.BBToolbarItemDisplayStyles.ShowText
        Me.tbiShowDialog.FixedSize = New System.Drawing.Size(24, 20)
        Me.tbiShowDialog.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbiShowDialog.Name = "tbiShowDialog"
        Me.tbiShowDialog.TabIndex = 2
        Me.tbiShowDialog.Text = "..."
        '
        'txtFile
        '
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(193, 20)
        Me.txtFile.TabIndex = 1
        Me.txtFile.Text = ""
        '
        'OpenFile
        '
        Me.Controls.Add(Me.tbiShowDialog)
        Me.Controls.Add(Me.txtFile)
        Me.Controls.Add(Me.lblOpen)
        Me.Name = "OpenFile"
        Me.Size = New System.Drawing.Size(288, 20)
        Me.ResumeLayout(False)

    End Sub

End Class
