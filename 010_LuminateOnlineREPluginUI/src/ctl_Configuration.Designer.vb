Imports System.Security

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctl_Configuration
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
        Me.grpExistingRecords = New System.Windows.Forms.GroupBox()
        Me.pnlExcludeRecords = New System.Windows.Forms.Panel()
        Me.lblCampaignLimit = New System.Windows.Forms.Label()
        Me.txtCampaignLimit = New System.Windows.Forms.TextBox()
        Me.lblAppealLimit = New System.Windows.Forms.Label()
        Me.txtAppealLimit = New System.Windows.Forms.TextBox()
        Me.lblExcludedRecords = New System.Windows.Forms.Label()
        Me.textFund = New System.Windows.Forms.TextBox()
        Me.lblExcludeHeading = New System.Windows.Forms.Label()
        Me.grpExistingRecords.SuspendLayout()
        Me.pnlExcludeRecords.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpExistingRecords
        '
        Me.grpExistingRecords.Controls.Add(Me.pnlExcludeRecords)
        Me.grpExistingRecords.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.grpExistingRecords.Location = New System.Drawing.Point(10, 68)
        Me.grpExistingRecords.Name = "grpExistingRecords"
        Me.grpExistingRecords.Size = New System.Drawing.Size(382, 210)
        Me.grpExistingRecords.TabIndex = 11
        Me.grpExistingRecords.TabStop = False
        Me.grpExistingRecords.Text = "Fund, Campaign and Appeal limits"
        '
        'pnlExcludeRecords
        '
        Me.pnlExcludeRecords.Controls.Add(Me.lblCampaignLimit)
        Me.pnlExcludeRecords.Controls.Add(Me.txtCampaignLimit)
        Me.pnlExcludeRecords.Controls.Add(Me.lblAppealLimit)
        Me.pnlExcludeRecords.Controls.Add(Me.txtAppealLimit)
        Me.pnlExcludeRecords.Controls.Add(Me.lblExcludedRecords)
        Me.pnlExcludeRecords.Controls.Add(Me.textFund)
        Me.pnlExcludeRecords.Controls.Add(Me.lblExcludeHeading)
        Me.pnlExcludeRecords.Location = New System.Drawing.Point(6, 22)
        Me.pnlExcludeRecords.Name = "pnlExcludeRecords"
        Me.pnlExcludeRecords.Size = New System.Drawing.Size(370, 180)
        Me.pnlExcludeRecords.TabIndex = 3
        '
        'lblCampaignLimit
        '
        Me.lblCampaignLimit.AutoSize = True
        Me.lblCampaignLimit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCampaignLimit.Location = New System.Drawing.Point(4, 129)
        Me.lblCampaignLimit.Name = "lblCampaignLimit"
        Me.lblCampaignLimit.Size = New System.Drawing.Size(77, 13)
        Me.lblCampaignLimit.TabIndex = 9
        Me.lblCampaignLimit.Text = "Campaign limit:"
        '
        'txtCampaignLimit
        '
        Me.txtCampaignLimit.Location = New System.Drawing.Point(94, 129)
        Me.txtCampaignLimit.Name = "txtCampaignLimit"
        Me.txtCampaignLimit.Size = New System.Drawing.Size(100, 20)
        Me.txtCampaignLimit.TabIndex = 8
        '
        'lblAppealLimit
        '
        Me.lblAppealLimit.AutoSize = True
        Me.lblAppealLimit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAppealLimit.Location = New System.Drawing.Point(18, 92)
        Me.lblAppealLimit.Name = "lblAppealLimit"
        Me.lblAppealLimit.Size = New System.Drawing.Size(63, 13)
        Me.lblAppealLimit.TabIndex = 7
        Me.lblAppealLimit.Text = "Appeal limit:"
        '
        'txtAppealLimit
        '
        Me.txtAppealLimit.Location = New System.Drawing.Point(94, 92)
        Me.txtAppealLimit.Name = "txtAppealLimit"
        Me.txtAppealLimit.Size = New System.Drawing.Size(100, 20)
        Me.txtAppealLimit.TabIndex = 6
        '
        'lblExcludedRecords
        '
        Me.lblExcludedRecords.AutoSize = True
        Me.lblExcludedRecords.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExcludedRecords.Location = New System.Drawing.Point(27, 55)
        Me.lblExcludedRecords.Name = "lblExcludedRecords"
        Me.lblExcludedRecords.Size = New System.Drawing.Size(54, 13)
        Me.lblExcludedRecords.TabIndex = 5
        Me.lblExcludedRecords.Text = "Fund limit:"
        '
        'textFund
        '
        Me.textFund.Location = New System.Drawing.Point(94, 55)
        Me.textFund.Name = "textFund"
        Me.textFund.Size = New System.Drawing.Size(100, 20)
        Me.textFund.TabIndex = 1
        '
        'lblExcludeHeading
        '
        Me.lblExcludeHeading.AutoSize = True
        Me.lblExcludeHeading.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExcludeHeading.Location = New System.Drawing.Point(4, 4)
        Me.lblExcludeHeading.MaximumSize = New System.Drawing.Size(360, 0)
        Me.lblExcludeHeading.Name = "lblExcludeHeading"
        Me.lblExcludeHeading.Size = New System.Drawing.Size(358, 39)
        Me.lblExcludeHeading.TabIndex = 0
        Me.lblExcludeHeading.Text = "Set the number of records to display. Enter a number between 501 and 10,000 to ov" & _
    "erride the default setting, or use 0 to return to default values."
        '
        'ctl_Configuration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpExistingRecords)
        Me.Name = "ctl_Configuration"
        Me.Size = New System.Drawing.Size(400, 416)
        Me.Controls.SetChildIndex(Me.grpExistingRecords, 0)
        Me.grpExistingRecords.ResumeLayout(False)
        Me.pnlExcludeRecords.ResumeLayout(False)
        Me.pnlExcludeRecords.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpExistingRecords As System.Windows.Forms.GroupBox
    Friend WithEvents pnlExcludeRecords As System.Windows.Forms.Panel
    Friend WithEvents lblExcludeHeading As System.Windows.Forms.Label
    Friend WithEvents textFund As System.Windows.Forms.TextBox
    Friend WithEvents lblExcludedRecords As System.Windows.Forms.Label
    Friend WithEvents lblAppealLimit As System.Windows.Forms.Label
    Friend WithEvents txtAppealLimit As System.Windows.Forms.TextBox
    Friend WithEvents lblCampaignLimit As System.Windows.Forms.Label
    Friend WithEvents txtCampaignLimit As System.Windows.Forms.TextBox

End Class
