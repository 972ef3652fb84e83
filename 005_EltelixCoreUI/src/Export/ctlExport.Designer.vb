Namespace Export
Partial Class ctlExport
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblFileName As Eltelix.CoreUI.Controls.BBLabelBase
    Friend WithEvents lblExportFormat As Eltelix.CoreUI.Controls.BBLabelBase
    Private WithEvents cmb_ExportFormat As System.Windows.Forms.ComboBox
    Friend WithEvents txt_FileName As System.Windows.Forms.TextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents OpenFile1 As Eltelix.CoreUI.OpenFile
    Friend WithEvents tbiShowDialog As Eltelix.CoreUI.Controls.BBToolbarItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        Me.txt_FileName = New System.Windows.Forms.TextBox
        Me.lblFileName = New Eltelix.CoreUI.Controls.BBLabelBase
        Me.tbiShowDialog = New Eltelix.CoreUI.Controls.BBToolbarItem
        Me.OpenFile1 = New Eltelix.CoreUI.OpenFile
        Me.cmb_ExportFormat = New System.Windows.Forms.ComboBox
        Me.lblExportFormat = New Eltelix.CoreUI.Controls.BBLabelBase
        Me.SuspendLayout()
        '
        'txt_FileName
        '
        Me.txt_FileName.Location = New System.Drawing.Point(70, 75)
        Me.txt_FileName.Name = "txt_FileName"
        Me.txt_FileName.Size = New System.Drawing.Size(238, 20)
        Me.txt_FileName.TabIndex = 4
        Me.txt_FileName.Text = ""
        '
        'lblFileName
        '
        Me.lblFileName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblFileName.Name = "lblFileName"
        Me.lblFileName.Size = New System.Drawing.Size(70, 18)
        Me.lblFileName.TabIndex = 9
        Me.lblFileName.Text = "File Name:"
        Me.lblFileName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        Me.tbiShowDialog.ToolTipText = "Click here for more export format options"
        '
        'OpenFile1
        '
        Me.OpenFile1.FileLabel = "Path:"
        Me.OpenFile1.FileLabelWidth = 70
        Me.OpenFile1.FileName = ""
        Me.OpenFile1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.OpenFile1.Location = New System.Drawing.Point(16, 40)
        Me.OpenFile1.Name = "OpenFile1"
        Me.OpenFile1.Style = Eltelix.CoreUI.OpenFileStyle.ShowPath
        Me.OpenFile1.TabIndex = 3
        Me.OpenFile1.FixFileName = True
        Me.OpenFile1.ValueFieldIsLocked = False
        '
        'cmb_ExportFormat
        '
        Me.cmb_ExportFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_ExportFormat.Name = "cmb_ExportFormat"
        Me.cmb_ExportFormat.Size = New System.Drawing.Size(118, 21)
        Me.cmb_ExportFormat.TabIndex = 1
        '
        'lblExportFormat
        '
        Me.lblExportFormat.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblExportFormat.Name = "lblExportFormat"
        Me.lblExportFormat.Size = New System.Drawing.Size(70, 18)
        Me.lblExportFormat.TabIndex = 7
        Me.lblExportFormat.Text = "Export Format:"
        Me.lblExportFormat.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctlExport
        '
        Me.Controls.Add(Me.txt_FileName)
        Me.Controls.Add(Me.lblFileName)
        Me.Controls.Add(Me.tbiShowDialog)
        Me.Controls.Add(Me.OpenFile1)
        Me.Controls.Add(Me.cmb_ExportFormat)
        Me.Controls.Add(Me.lblExportFormat)
        Me.Name = "ctlExport"
        Me.Size = New System.Drawing.Size(332, 104)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
