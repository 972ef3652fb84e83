<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.CLSCompliant(False)> _
Partial Class ctl_Tools
    Inherits ctlPluginOptionBase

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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblOutput = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gbExportTemplate = New System.Windows.Forms.GroupBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.gbLinkAndDirty = New System.Windows.Forms.GroupBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.chkAllRecords = New System.Windows.Forms.CheckBox()
        Me.chkUconfirmedRecords = New System.Windows.Forms.CheckBox()
        Me.lblUnlinkRecords = New System.Windows.Forms.Label()
        Me.btnDirtyRecords = New System.Windows.Forms.Button()
        Me.chkEnableDebugMode = New System.Windows.Forms.CheckBox()
        Me.grpDebugMode = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.btnPartialLinkDirty = New System.Windows.Forms.Button()
        Me.chkRemoveDebugLogs = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.gbExportTemplate.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.gbLinkAndDirty.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.grpDebugMode.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Panel1)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 70)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(504, 114)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Service bus remediation from RE to LO"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblOutput)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(3, 29)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(493, 77)
        Me.Panel1.TabIndex = 5
        '
        'lblOutput
        '
        Me.lblOutput.AutoSize = True
        Me.lblOutput.Location = New System.Drawing.Point(181, 74)
        Me.lblOutput.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblOutput.Name = "lblOutput"
        Me.lblOutput.Size = New System.Drawing.Size(0, 17)
        Me.lblOutput.TabIndex = 7
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(19, 38)
        Me.Button1.Margin = New System.Windows.Forms.Padding(4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(96, 28)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "Load file"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(15, 9)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(389, 17)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Click to open remediation file provided by Eltelix support"
        '
        'gbExportTemplate
        '
        Me.gbExportTemplate.Controls.Add(Me.Panel2)
        Me.gbExportTemplate.Location = New System.Drawing.Point(13, 194)
        Me.gbExportTemplate.Margin = New System.Windows.Forms.Padding(4)
        Me.gbExportTemplate.Name = "gbExportTemplate"
        Me.gbExportTemplate.Padding = New System.Windows.Forms.Padding(4)
        Me.gbExportTemplate.Size = New System.Drawing.Size(507, 89)
        Me.gbExportTemplate.TabIndex = 13
        Me.gbExportTemplate.TabStop = False
        Me.gbExportTemplate.Text = "Create RELO export template"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Button2)
        Me.Panel2.Location = New System.Drawing.Point(3, 23)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(501, 55)
        Me.Panel2.TabIndex = 5
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(21, 17)
        Me.Button2.Margin = New System.Windows.Forms.Padding(4)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(321, 28)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Click to open the Create Export Template tool"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'gbLinkAndDirty
        '
        Me.gbLinkAndDirty.Controls.Add(Me.Panel3)
        Me.gbLinkAndDirty.Location = New System.Drawing.Point(13, 403)
        Me.gbLinkAndDirty.Margin = New System.Windows.Forms.Padding(4)
        Me.gbLinkAndDirty.Name = "gbLinkAndDirty"
        Me.gbLinkAndDirty.Padding = New System.Windows.Forms.Padding(4)
        Me.gbLinkAndDirty.Size = New System.Drawing.Size(507, 145)
        Me.gbLinkAndDirty.TabIndex = 14
        Me.gbLinkAndDirty.TabStop = False
        Me.gbLinkAndDirty.Text = "Link records from RE that have not been sent to LO"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.chkAllRecords)
        Me.Panel3.Controls.Add(Me.chkUconfirmedRecords)
        Me.Panel3.Controls.Add(Me.lblUnlinkRecords)
        Me.Panel3.Controls.Add(Me.btnDirtyRecords)
        Me.Panel3.Location = New System.Drawing.Point(3, 27)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(501, 107)
        Me.Panel3.TabIndex = 5
        '
        'chkAllRecords
        '
        Me.chkAllRecords.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAllRecords.Location = New System.Drawing.Point(266, 75)
        Me.chkAllRecords.Margin = New System.Windows.Forms.Padding(4)
        Me.chkAllRecords.Name = "chkAllRecords"
        Me.chkAllRecords.Size = New System.Drawing.Size(200, 25)
        Me.chkAllRecords.TabIndex = 9
        Me.chkAllRecords.Text = "Dirty all records"
        Me.chkAllRecords.UseVisualStyleBackColor = True
        '
        'chkUconfirmedRecords
        '
        Me.chkUconfirmedRecords.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUconfirmedRecords.Location = New System.Drawing.Point(22, 75)
        Me.chkUconfirmedRecords.Margin = New System.Windows.Forms.Padding(4)
        Me.chkUconfirmedRecords.Name = "chkUconfirmedRecords"
        Me.chkUconfirmedRecords.Size = New System.Drawing.Size(227, 25)
        Me.chkUconfirmedRecords.TabIndex = 8
        Me.chkUconfirmedRecords.Text = "Dirty all unconfirmed records"
        Me.chkUconfirmedRecords.UseVisualStyleBackColor = True
        '
        'lblUnlinkRecords
        '
        Me.lblUnlinkRecords.AutoSize = True
        Me.lblUnlinkRecords.Location = New System.Drawing.Point(17, 9)
        Me.lblUnlinkRecords.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblUnlinkRecords.Name = "lblUnlinkRecords"
        Me.lblUnlinkRecords.Size = New System.Drawing.Size(279, 17)
        Me.lblUnlinkRecords.TabIndex = 7
        Me.lblUnlinkRecords.Text = "Total Constituent records not linked to LO: "
        '
        'btnDirtyRecords
        '
        Me.btnDirtyRecords.Location = New System.Drawing.Point(21, 36)
        Me.btnDirtyRecords.Margin = New System.Windows.Forms.Padding(4)
        Me.btnDirtyRecords.Name = "btnDirtyRecords"
        Me.btnDirtyRecords.Size = New System.Drawing.Size(321, 28)
        Me.btnDirtyRecords.TabIndex = 6
        Me.btnDirtyRecords.Text = "Click to link and dirty the records"
        Me.btnDirtyRecords.UseVisualStyleBackColor = True
        '
        'chkEnableDebugMode
        '
        Me.chkEnableDebugMode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEnableDebugMode.Location = New System.Drawing.Point(13, 25)
        Me.chkEnableDebugMode.Margin = New System.Windows.Forms.Padding(4)
        Me.chkEnableDebugMode.Name = "chkEnableDebugMode"
        Me.chkEnableDebugMode.Size = New System.Drawing.Size(200, 25)
        Me.chkEnableDebugMode.TabIndex = 1
        Me.chkEnableDebugMode.Text = "Enable debug mode"
        Me.chkEnableDebugMode.UseVisualStyleBackColor = True
        '
        'grpDebugMode
        '
        Me.grpDebugMode.Controls.Add(Me.chkRemoveDebugLogs)
        Me.grpDebugMode.Controls.Add(Me.chkEnableDebugMode)
        Me.grpDebugMode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.grpDebugMode.Location = New System.Drawing.Point(12, 564)
        Me.grpDebugMode.Margin = New System.Windows.Forms.Padding(4)
        Me.grpDebugMode.Name = "grpDebugMode"
        Me.grpDebugMode.Padding = New System.Windows.Forms.Padding(4)
        Me.grpDebugMode.Size = New System.Drawing.Size(509, 61)
        Me.grpDebugMode.TabIndex = 15
        Me.grpDebugMode.TabStop = False
        Me.grpDebugMode.Text = "Debug Mode"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Panel4)
        Me.GroupBox2.Location = New System.Drawing.Point(13, 297)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Size = New System.Drawing.Size(507, 95)
        Me.GroupBox2.TabIndex = 16
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Fix records in RE that need additional LO information"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.btnPartialLinkDirty)
        Me.Panel4.Location = New System.Drawing.Point(3, 27)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(501, 60)
        Me.Panel4.TabIndex = 5
        '
        'btnPartialLinkDirty
        '
        Me.btnPartialLinkDirty.Location = New System.Drawing.Point(21, 17)
        Me.btnPartialLinkDirty.Margin = New System.Windows.Forms.Padding(4)
        Me.btnPartialLinkDirty.Name = "btnPartialLinkDirty"
        Me.btnPartialLinkDirty.Size = New System.Drawing.Size(321, 28)
        Me.btnPartialLinkDirty.TabIndex = 6
        Me.btnPartialLinkDirty.Text = "Click to dirty the records in LO"
        Me.btnPartialLinkDirty.UseVisualStyleBackColor = True
        '
        'chkRemoveDebugLogs
        '
        Me.chkRemoveDebugLogs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRemoveDebugLogs.Location = New System.Drawing.Point(232, 25)
        Me.chkRemoveDebugLogs.Margin = New System.Windows.Forms.Padding(4)
        Me.chkRemoveDebugLogs.Name = "chkRemoveDebugLogs"
        Me.chkRemoveDebugLogs.Size = New System.Drawing.Size(200, 25)
        Me.chkRemoveDebugLogs.TabIndex = 2
        Me.chkRemoveDebugLogs.Text = "Remove Debug Logs"
        Me.chkRemoveDebugLogs.UseVisualStyleBackColor = True
        '
        'ctl_Tools
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.grpDebugMode)
        Me.Controls.Add(Me.gbExportTemplate)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.gbLinkAndDirty)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "ctl_Tools"
        Me.Size = New System.Drawing.Size(533, 676)
        Me.Controls.SetChildIndex(Me.gbLinkAndDirty, 0)
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.Controls.SetChildIndex(Me.gbExportTemplate, 0)
        Me.Controls.SetChildIndex(Me.grpDebugMode, 0)
        Me.Controls.SetChildIndex(Me.GroupBox2, 0)
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.gbExportTemplate.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.gbLinkAndDirty.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.grpDebugMode.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblOutput As System.Windows.Forms.Label
    Friend WithEvents gbExportTemplate As System.Windows.Forms.GroupBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents gbLinkAndDirty As System.Windows.Forms.GroupBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnDirtyRecords As System.Windows.Forms.Button
    Friend WithEvents lblUnlinkRecords As System.Windows.Forms.Label
    Friend WithEvents chkEnableDebugMode As CheckBox
    Friend WithEvents grpDebugMode As GroupBox
    Friend WithEvents chkAllRecords As CheckBox
    Friend WithEvents chkUconfirmedRecords As CheckBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Panel4 As Panel
    Friend WithEvents btnPartialLinkDirty As Button
    Friend WithEvents chkRemoveDebugLogs As CheckBox
End Class
