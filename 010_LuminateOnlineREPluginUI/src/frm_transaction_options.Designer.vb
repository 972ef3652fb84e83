<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_transaction_options
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
		MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_transaction_options))
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.GroupBoxBatchNumber = New System.Windows.Forms.GroupBox()
        Me.RadioButtonLoadDefaults = New System.Windows.Forms.RadioButton()
        Me.TextBatchNumber = New AxEltelix.PIA.RE7.LO_SCWrap.AxSEditWrapper()
        Me.RadioButtonSpecifyBatch = New System.Windows.Forms.RadioButton()
        Me.RadioButtonUseNextBatchNumber = New System.Windows.Forms.RadioButton()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.GroupBoxBatchNumber.SuspendLayout()
        CType(Me.TextBatchNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.Location = New System.Drawing.Point(458, 291)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOk.TabIndex = 0
        Me.ButtonOk.Text = "OK"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.Location = New System.Drawing.Point(539, 291)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ListBox1
        '
        Me.ListBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Items.AddRange(New Object() {"Batch Number"})
        Me.ListBox1.Location = New System.Drawing.Point(12, 12)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(162, 264)
        Me.ListBox1.TabIndex = 2
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel1.AutoScroll = True
        Me.FlowLayoutPanel1.Controls.Add(Me.GroupBoxBatchNumber)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(180, 12)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(441, 264)
        Me.FlowLayoutPanel1.TabIndex = 3
        '
        'GroupBoxBatchNumber
        '
        Me.GroupBoxBatchNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxBatchNumber.Controls.Add(Me.RadioButtonLoadDefaults)
        Me.GroupBoxBatchNumber.Controls.Add(Me.TextBatchNumber)
        Me.GroupBoxBatchNumber.Controls.Add(Me.RadioButtonSpecifyBatch)
        Me.GroupBoxBatchNumber.Controls.Add(Me.RadioButtonUseNextBatchNumber)
        Me.GroupBoxBatchNumber.Controls.Add(Me.Label19)
        Me.GroupBoxBatchNumber.Location = New System.Drawing.Point(3, 3)
        Me.GroupBoxBatchNumber.Name = "GroupBoxBatchNumber"
        Me.GroupBoxBatchNumber.Size = New System.Drawing.Size(431, 152)
        Me.GroupBoxBatchNumber.TabIndex = 28
        Me.GroupBoxBatchNumber.TabStop = False
        Me.GroupBoxBatchNumber.Text = "Batch Number"
        '
        'RadioButtonLoadDefaults
        '
        Me.RadioButtonLoadDefaults.AutoSize = True
        Me.RadioButtonLoadDefaults.Location = New System.Drawing.Point(11, 87)
        Me.RadioButtonLoadDefaults.Name = "RadioButtonLoadDefaults"
        Me.RadioButtonLoadDefaults.Size = New System.Drawing.Size(393, 17)
        Me.RadioButtonLoadDefaults.TabIndex = 32
        Me.RadioButtonLoadDefaults.Text = "Create a new batch and use existing batch below for default fields and values."
        Me.RadioButtonLoadDefaults.UseVisualStyleBackColor = True
        '
        'TextBatchNumber
        '
        Me.TextBatchNumber.Enabled = True
        Me.TextBatchNumber.Location = New System.Drawing.Point(26, 115)
        Me.TextBatchNumber.Name = "TextBatchNumber"
        Me.TextBatchNumber.OcxState = CType(resources.GetObject("TextBatchNumber.OcxState"), System.Windows.Forms.AxHost.State)
        Me.TextBatchNumber.Size = New System.Drawing.Size(217, 23)
        Me.TextBatchNumber.TabIndex = 22
        '
        'RadioButtonSpecifyBatch
        '
        Me.RadioButtonSpecifyBatch.AutoSize = True
        Me.RadioButtonSpecifyBatch.Location = New System.Drawing.Point(11, 64)
        Me.RadioButtonSpecifyBatch.Name = "RadioButtonSpecifyBatch"
        Me.RadioButtonSpecifyBatch.Size = New System.Drawing.Size(366, 17)
        Me.RadioButtonSpecifyBatch.TabIndex = 31
        Me.RadioButtonSpecifyBatch.Text = "Add records to an existing batch or create a new batch with this number."
        Me.RadioButtonSpecifyBatch.UseVisualStyleBackColor = True
        '
        'RadioButtonUseNextBatchNumber
        '
        Me.RadioButtonUseNextBatchNumber.AutoSize = True
        Me.RadioButtonUseNextBatchNumber.Checked = True
        Me.RadioButtonUseNextBatchNumber.Location = New System.Drawing.Point(11, 41)
        Me.RadioButtonUseNextBatchNumber.Name = "RadioButtonUseNextBatchNumber"
        Me.RadioButtonUseNextBatchNumber.Size = New System.Drawing.Size(201, 17)
        Me.RadioButtonUseNextBatchNumber.TabIndex = 30
        Me.RadioButtonUseNextBatchNumber.TabStop = True
        Me.RadioButtonUseNextBatchNumber.Text = "Use the next available batch number."
        Me.RadioButtonUseNextBatchNumber.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label19.Location = New System.Drawing.Point(8, 16)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(417, 22)
        Me.Label19.TabIndex = 21
        Me.Label19.Text = "Specify how to create the batch."
        '
        'frm_transaction_options
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(626, 326)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frm_transaction_options"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Batch Options"
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.GroupBoxBatchNumber.ResumeLayout(False)
        Me.GroupBoxBatchNumber.PerformLayout()
        CType(Me.TextBatchNumber, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents GroupBoxBatchNumber As System.Windows.Forms.GroupBox
    Friend WithEvents TextBatchNumber As AxEltelix.PIA.RE7.LO_SCWrap.AxSEditWrapper
    Friend WithEvents RadioButtonSpecifyBatch As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonUseNextBatchNumber As System.Windows.Forms.RadioButton
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents RadioButtonLoadDefaults As System.Windows.Forms.RadioButton
End Class
