<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctl_AutomaticProcessing
    Inherits LuminateOnlineREPluginUI.ctlPluginOptionBase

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
        Me.grpNewRecords = New System.Windows.Forms.GroupBox()
        Me.chkAutoProcessNew = New System.Windows.Forms.CheckBox()
        Me.grpExistingRecords = New System.Windows.Forms.GroupBox()
        Me.pnlExcludeRecords = New System.Windows.Forms.Panel()
        Me.lnkClearExclude = New System.Windows.Forms.LinkLabel()
        Me.lblExcludedRecords = New System.Windows.Forms.Label()
        Me.btnExcludeQuery = New System.Windows.Forms.Button()
        Me.lblExcludeHeading = New System.Windows.Forms.Label()
        Me.chkAutoProcessExisting = New System.Windows.Forms.CheckBox()
        Me.grpNewRecords.SuspendLayout()
        Me.grpExistingRecords.SuspendLayout()
        Me.pnlExcludeRecords.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpNewRecords
        '
        Me.grpNewRecords.Controls.Add(Me.chkAutoProcessNew)
        Me.grpNewRecords.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpNewRecords.Location = New System.Drawing.Point(12, 72)
        Me.grpNewRecords.Name = "grpNewRecords"
        Me.grpNewRecords.Size = New System.Drawing.Size(380, 67)
        Me.grpNewRecords.TabIndex = 9
        Me.grpNewRecords.TabStop = False
        Me.grpNewRecords.Text = "New records from Luminate Online"
        '
        'chkAutoProcessNew
        '
        Me.chkAutoProcessNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoProcessNew.Location = New System.Drawing.Point(6, 22)
        Me.chkAutoProcessNew.Name = "chkAutoProcessNew"
        Me.chkAutoProcessNew.Size = New System.Drawing.Size(368, 31)
        Me.chkAutoProcessNew.TabIndex = 0
        Me.chkAutoProcessNew.Text = "Automatically create a new record in The Raiser's Edge for new constituents from " &
    "Luminate Online."
        Me.chkAutoProcessNew.UseVisualStyleBackColor = True
        '
        'grpExistingRecords
        '
        Me.grpExistingRecords.Controls.Add(Me.pnlExcludeRecords)
        Me.grpExistingRecords.Controls.Add(Me.chkAutoProcessExisting)
        Me.grpExistingRecords.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpExistingRecords.Location = New System.Drawing.Point(12, 144)
        Me.grpExistingRecords.Name = "grpExistingRecords"
        Me.grpExistingRecords.Size = New System.Drawing.Size(380, 119)
        Me.grpExistingRecords.TabIndex = 10
        Me.grpExistingRecords.TabStop = False
        Me.grpExistingRecords.Text = "Updates to linked Luminate Online records"
        Me.grpExistingRecords.Visible = False
        '
        'pnlExcludeRecords
        '
        Me.pnlExcludeRecords.Controls.Add(Me.lnkClearExclude)
        Me.pnlExcludeRecords.Controls.Add(Me.lblExcludedRecords)
        Me.pnlExcludeRecords.Controls.Add(Me.btnExcludeQuery)
        Me.pnlExcludeRecords.Controls.Add(Me.lblExcludeHeading)
        Me.pnlExcludeRecords.Location = New System.Drawing.Point(24, 56)
        Me.pnlExcludeRecords.Name = "pnlExcludeRecords"
        Me.pnlExcludeRecords.Size = New System.Drawing.Size(350, 53)
        Me.pnlExcludeRecords.TabIndex = 3
        '
        'lnkClearExclude
        '
        Me.lnkClearExclude.AutoSize = True
        Me.lnkClearExclude.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkClearExclude.Location = New System.Drawing.Point(256, 4)
        Me.lnkClearExclude.Name = "lnkClearExclude"
        Me.lnkClearExclude.Size = New System.Drawing.Size(60, 13)
        Me.lnkClearExclude.TabIndex = 3
        Me.lnkClearExclude.TabStop = True
        Me.lnkClearExclude.Text = "Clear query"
        '
        'lblExcludedRecords
        '
        Me.lblExcludedRecords.AutoSize = True
        Me.lblExcludedRecords.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExcludedRecords.Location = New System.Drawing.Point(89, 26)
        Me.lblExcludedRecords.Name = "lblExcludedRecords"
        Me.lblExcludedRecords.Size = New System.Drawing.Size(88, 13)
        Me.lblExcludedRecords.TabIndex = 2
        Me.lblExcludedRecords.Text = "<None selected>"
        '
        'btnExcludeQuery
        '
        Me.btnExcludeQuery.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExcludeQuery.Location = New System.Drawing.Point(7, 21)
        Me.btnExcludeQuery.Name = "btnExcludeQuery"
        Me.btnExcludeQuery.Size = New System.Drawing.Size(76, 23)
        Me.btnExcludeQuery.TabIndex = 1
        Me.btnExcludeQuery.Text = "Select query"
        Me.btnExcludeQuery.UseVisualStyleBackColor = True
        '
        'lblExcludeHeading
        '
        Me.lblExcludeHeading.AutoSize = True
        Me.lblExcludeHeading.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExcludeHeading.Location = New System.Drawing.Point(4, 4)
        Me.lblExcludeHeading.Name = "lblExcludeHeading"
        Me.lblExcludeHeading.Size = New System.Drawing.Size(250, 13)
        Me.lblExcludeHeading.TabIndex = 0
        Me.lblExcludeHeading.Text = "Exclude records from automatic processing"
        '
        'chkAutoProcessExisting
        '
        Me.chkAutoProcessExisting.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoProcessExisting.Location = New System.Drawing.Point(6, 22)
        Me.chkAutoProcessExisting.Name = "chkAutoProcessExisting"
        Me.chkAutoProcessExisting.Size = New System.Drawing.Size(368, 31)
        Me.chkAutoProcessExisting.TabIndex = 1
        Me.chkAutoProcessExisting.Text = "Automatically update linked records in The Raiser's Edge with constituent informa" &
    "tion from Luminate Online."
        Me.chkAutoProcessExisting.UseVisualStyleBackColor = True
        '
        'ctl_AutomaticProcessing
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpExistingRecords)
        Me.Controls.Add(Me.grpNewRecords)
        Me.Name = "ctl_AutomaticProcessing"
        Me.Size = New System.Drawing.Size(400, 314)
        Me.Controls.SetChildIndex(Me.grpNewRecords, 0)
        Me.Controls.SetChildIndex(Me.grpExistingRecords, 0)
        Me.grpNewRecords.ResumeLayout(False)
        Me.grpExistingRecords.ResumeLayout(False)
        Me.pnlExcludeRecords.ResumeLayout(False)
        Me.pnlExcludeRecords.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpNewRecords As System.Windows.Forms.GroupBox
    Friend WithEvents grpExistingRecords As System.Windows.Forms.GroupBox
    Friend WithEvents chkAutoProcessNew As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoProcessExisting As System.Windows.Forms.CheckBox
    Friend WithEvents pnlExcludeRecords As System.Windows.Forms.Panel
    Friend WithEvents btnExcludeQuery As System.Windows.Forms.Button
    Friend WithEvents lblExcludeHeading As System.Windows.Forms.Label
    Friend WithEvents lblExcludedRecords As System.Windows.Forms.Label
    Friend WithEvents lnkClearExclude As System.Windows.Forms.LinkLabel

End Class
