<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_Bulk_Processing
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_Bulk_Processing))
        Me._Framew_3 = New System.Windows.Forms.Panel()
        Me.LabelTitle = New System.Windows.Forms.Label()
        Me.LabelDescription = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageProcess = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TextBoxSummary = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.ButtonProcess = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LabelSuccessfulCount = New System.Windows.Forms.Label()
        Me.LabelIgnoredCount = New System.Windows.Forms.Label()
        Me.LabelIgnored = New System.Windows.Forms.Label()
        Me.LabelSuccessfullyProcessed = New System.Windows.Forms.Label()
        Me.LabelCheckedOut = New System.Windows.Forms.Label()
        Me.LabelNotCheckedOut = New System.Windows.Forms.Label()
        Me.LabelTranSelected = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabPageOptions = New System.Windows.Forms.TabPage()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.GroupBoxBatchNumber = New System.Windows.Forms.GroupBox()
        Me.RadioButtonLoadDefaults = New System.Windows.Forms.RadioButton()
        Me.TextBatchNumber = New AxEltelix.PIA.RE7.LO_SCWrap.AxSEditWrapper()
        Me.RadioButtonSpecifyBatch = New System.Windows.Forms.RadioButton()
        Me.RadioButtonUseNextBatchNumber = New System.Windows.Forms.RadioButton()
        Me.CheckBoxCreateQ = New System.Windows.Forms.CheckBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.GroupBoxRecordMatching = New System.Windows.Forms.GroupBox()
        Me.CheckBoxBypassRequired = New System.Windows.Forms.CheckBox()
        Me.CheckBoxCreateNewRecords = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabelPleaseWait = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBarBulk = New System.Windows.Forms.ToolStripProgressBar()
        Me._Framew_3.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageProcess.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPageOptions.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.GroupBoxBatchNumber.SuspendLayout()
        CType(Me.TextBatchNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxRecordMatching.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_Framew_3
        '
        Me._Framew_3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._Framew_3.BackColor = System.Drawing.SystemColors.Window
        Me._Framew_3.Controls.Add(Me.LabelTitle)
        Me._Framew_3.Controls.Add(Me.LabelDescription)
        Me._Framew_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._Framew_3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Framew_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Framew_3.Location = New System.Drawing.Point(0, 0)
        Me._Framew_3.Name = "_Framew_3"
        Me._Framew_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Framew_3.Size = New System.Drawing.Size(519, 45)
        Me._Framew_3.TabIndex = 0
        Me._Framew_3.Text = "Frame1"
        '
        'LabelTitle
        '
        Me.LabelTitle.AutoSize = True
        Me.LabelTitle.BackColor = System.Drawing.Color.Transparent
        Me.LabelTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitle.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelTitle.Location = New System.Drawing.Point(8, 6)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelTitle.Size = New System.Drawing.Size(192, 13)
        Me.LabelTitle.TabIndex = 1
        Me.LabelTitle.Text = "Process Bulk Online Transactions"
        '
        'LabelDescription
        '
        Me.LabelDescription.AutoSize = True
        Me.LabelDescription.BackColor = System.Drawing.Color.Transparent
        Me.LabelDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDescription.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelDescription.Location = New System.Drawing.Point(8, 22)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(310, 13)
        Me.LabelDescription.TabIndex = 2
        Me.LabelDescription.Text = "Configure the following options for bulk transaction processing."
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPageProcess)
        Me.TabControl1.Controls.Add(Me.TabPageOptions)
        Me.TabControl1.Location = New System.Drawing.Point(12, 51)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(497, 465)
        Me.TabControl1.TabIndex = 12
        '
        'TabPageProcess
        '
        Me.TabPageProcess.Controls.Add(Me.GroupBox2)
        Me.TabPageProcess.Location = New System.Drawing.Point(4, 22)
        Me.TabPageProcess.Name = "TabPageProcess"
        Me.TabPageProcess.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageProcess.Size = New System.Drawing.Size(489, 439)
        Me.TabPageProcess.TabIndex = 2
        Me.TabPageProcess.Text = "Processing"
        Me.TabPageProcess.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        ' Not anchored right: Mono's scaling of the form (AutoScaleBaseSize) widened it twice, with
        ' the tab page and then by the scale, which cut off its right side and Process Now.
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.TextBoxSummary)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.ButtonProcess)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.LabelSuccessfulCount)
        Me.GroupBox2.Controls.Add(Me.LabelIgnoredCount)
        Me.GroupBox2.Controls.Add(Me.LabelIgnored)
        Me.GroupBox2.Controls.Add(Me.LabelSuccessfullyProcessed)
        Me.GroupBox2.Controls.Add(Me.LabelCheckedOut)
        Me.GroupBox2.Controls.Add(Me.LabelNotCheckedOut)
        Me.GroupBox2.Controls.Add(Me.LabelTranSelected)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(449, 427)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Selected Transaction Information"
        '
        'TextBoxSummary
        '
        Me.TextBoxSummary.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxSummary.Location = New System.Drawing.Point(8, 152)
        Me.TextBoxSummary.Multiline = True
        Me.TextBoxSummary.Name = "TextBoxSummary"
        Me.TextBoxSummary.ReadOnly = True
        Me.TextBoxSummary.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxSummary.Size = New System.Drawing.Size(431, 269)
        Me.TextBoxSummary.TabIndex = 31
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Enabled = False
        Me.Label18.Location = New System.Drawing.Point(6, 136)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(105, 13)
        Me.Label18.TabIndex = 32
        Me.Label18.Text = "Processing Summary"
        '
        'ButtonProcess
        '
        Me.ButtonProcess.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonProcess.Location = New System.Drawing.Point(325, 126)
        Me.ButtonProcess.Name = "ButtonProcess"
        Me.ButtonProcess.Size = New System.Drawing.Size(114, 23)
        Me.ButtonProcess.TabIndex = 14
        Me.ButtonProcess.Text = "Process Now"
        Me.ButtonProcess.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(5, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(434, 43)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "An attempt was made to check out the transactions you selected. The transactions that were checked out successfully will be processed based upon the options you have configured."
        '
        'LabelSuccessfulCount
        '
        Me.LabelSuccessfulCount.AutoSize = True
        Me.LabelSuccessfulCount.Enabled = False
        Me.LabelSuccessfulCount.Location = New System.Drawing.Point(367, 85)
        Me.LabelSuccessfulCount.Name = "LabelSuccessfulCount"
        Me.LabelSuccessfulCount.Size = New System.Drawing.Size(13, 13)
        Me.LabelSuccessfulCount.TabIndex = 15
        Me.LabelSuccessfulCount.Text = "0"
        '
        'LabelIgnoredCount
        '
        Me.LabelIgnoredCount.AutoSize = True
        Me.LabelIgnoredCount.Enabled = False
        Me.LabelIgnoredCount.Location = New System.Drawing.Point(367, 102)
        Me.LabelIgnoredCount.Name = "LabelIgnoredCount"
        Me.LabelIgnoredCount.Size = New System.Drawing.Size(13, 13)
        Me.LabelIgnoredCount.TabIndex = 14
        Me.LabelIgnoredCount.Text = "0"
        '
        'LabelIgnored
        '
        Me.LabelIgnored.AutoSize = True
        Me.LabelIgnored.Enabled = False
        Me.LabelIgnored.Location = New System.Drawing.Point(240, 102)
        Me.LabelIgnored.Name = "LabelIgnored"
        Me.LabelIgnored.Size = New System.Drawing.Size(137, 13)
        Me.LabelIgnored.TabIndex = 13
        Me.LabelIgnored.Text = "Unsuccessful Transactions:"
        Me.LabelIgnored.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'LabelSuccessfullyProcessed
        '
        Me.LabelSuccessfullyProcessed.AutoSize = True
        Me.LabelSuccessfullyProcessed.Enabled = False
        Me.LabelSuccessfullyProcessed.Location = New System.Drawing.Point(240, 85)
        Me.LabelSuccessfullyProcessed.Name = "LabelSuccessfullyProcessed"
        Me.LabelSuccessfullyProcessed.Size = New System.Drawing.Size(121, 13)
        Me.LabelSuccessfullyProcessed.TabIndex = 12
        Me.LabelSuccessfullyProcessed.Text = "Successfully Processed:"
        Me.LabelSuccessfullyProcessed.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'LabelCheckedOut
        '
        Me.LabelCheckedOut.AutoSize = True
        Me.LabelCheckedOut.Location = New System.Drawing.Point(184, 85)
        Me.LabelCheckedOut.Name = "LabelCheckedOut"
        Me.LabelCheckedOut.Size = New System.Drawing.Size(13, 13)
        Me.LabelCheckedOut.TabIndex = 7
        Me.LabelCheckedOut.Text = "0"
        '
        'LabelNotCheckedOut
        '
        Me.LabelNotCheckedOut.AutoSize = True
        Me.LabelNotCheckedOut.Location = New System.Drawing.Point(184, 102)
        Me.LabelNotCheckedOut.Name = "LabelNotCheckedOut"
        Me.LabelNotCheckedOut.Size = New System.Drawing.Size(13, 13)
        Me.LabelNotCheckedOut.TabIndex = 6
        Me.LabelNotCheckedOut.Text = "0"
        '
        'LabelTranSelected
        '
        Me.LabelTranSelected.AutoSize = True
        Me.LabelTranSelected.Location = New System.Drawing.Point(184, 69)
        Me.LabelTranSelected.Name = "LabelTranSelected"
        Me.LabelTranSelected.Size = New System.Drawing.Size(13, 13)
        Me.LabelTranSelected.TabIndex = 5
        Me.LabelTranSelected.Text = "0"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(32, 102)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(146, 13)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Unsuccessfully Checked Out:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(44, 85)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(134, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Successfully Checked Out:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(62, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(116, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Transactions Selected:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TabPageOptions
        '
        Me.TabPageOptions.Controls.Add(Me.FlowLayoutPanel1)
        Me.TabPageOptions.Location = New System.Drawing.Point(4, 22)
        Me.TabPageOptions.Name = "TabPageOptions"
        Me.TabPageOptions.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageOptions.Size = New System.Drawing.Size(489, 439)
        Me.TabPageOptions.TabIndex = 0
        Me.TabPageOptions.Text = "Options"
        Me.TabPageOptions.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoScroll = True
        Me.FlowLayoutPanel1.Controls.Add(Me.GroupBoxBatchNumber)
        Me.FlowLayoutPanel1.Controls.Add(Me.GroupBoxRecordMatching)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Padding = New System.Windows.Forms.Padding(5)
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(483, 433)
        Me.FlowLayoutPanel1.TabIndex = 1
        '
        'GroupBoxBatchNumber
        '
        Me.GroupBoxBatchNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxBatchNumber.Controls.Add(Me.RadioButtonLoadDefaults)
        Me.GroupBoxBatchNumber.Controls.Add(Me.TextBatchNumber)
        Me.GroupBoxBatchNumber.Controls.Add(Me.RadioButtonSpecifyBatch)
        Me.GroupBoxBatchNumber.Controls.Add(Me.RadioButtonUseNextBatchNumber)
        Me.GroupBoxBatchNumber.Controls.Add(Me.CheckBoxCreateQ)
        Me.GroupBoxBatchNumber.Controls.Add(Me.Label19)
        Me.GroupBoxBatchNumber.Location = New System.Drawing.Point(8, 8)
        Me.GroupBoxBatchNumber.Name = "GroupBoxBatchNumber"
        Me.GroupBoxBatchNumber.Size = New System.Drawing.Size(461, 169)
        Me.GroupBoxBatchNumber.TabIndex = 27
        Me.GroupBoxBatchNumber.TabStop = False
        Me.GroupBoxBatchNumber.Text = "Batch Number"
        '
        'RadioButtonLoadDefaults
        '
        Me.RadioButtonLoadDefaults.AutoSize = True
        Me.RadioButtonLoadDefaults.Location = New System.Drawing.Point(11, 85)
        Me.RadioButtonLoadDefaults.Name = "RadioButtonLoadDefaults"
        Me.RadioButtonLoadDefaults.Size = New System.Drawing.Size(403, 17)
        Me.RadioButtonLoadDefaults.TabIndex = 33
        Me.RadioButtonLoadDefaults.Text = "Create a new batch and use existing batch below for default fields and values."
        Me.RadioButtonLoadDefaults.UseVisualStyleBackColor = True
        '
        'TextBatchNumber
        '
        Me.TextBatchNumber.Enabled = True
        Me.TextBatchNumber.Location = New System.Drawing.Point(23, 115)
        Me.TextBatchNumber.Name = "TextBatchNumber"
        Me.TextBatchNumber.OcxState = CType(resources.GetObject("TextBatchNumber.OcxState"), System.Windows.Forms.AxHost.State)
        Me.TextBatchNumber.Size = New System.Drawing.Size(241, 23)
        Me.TextBatchNumber.TabIndex = 22
        '
        'RadioButtonSpecifyBatch
        '
        Me.RadioButtonSpecifyBatch.AutoSize = True
        Me.RadioButtonSpecifyBatch.Location = New System.Drawing.Point(11, 62)
        Me.RadioButtonSpecifyBatch.Name = "RadioButtonSpecifyBatch"
        Me.RadioButtonSpecifyBatch.Size = New System.Drawing.Size(376, 17)
        Me.RadioButtonSpecifyBatch.TabIndex = 31
        Me.RadioButtonSpecifyBatch.Text = "Add records to an existing batch or create a new batch with this number."
        Me.RadioButtonSpecifyBatch.UseVisualStyleBackColor = True
        '
        'RadioButtonUseNextBatchNumber
        '
        Me.RadioButtonUseNextBatchNumber.AutoSize = True
        Me.RadioButtonUseNextBatchNumber.Checked = True
        Me.RadioButtonUseNextBatchNumber.Location = New System.Drawing.Point(11, 39)
        Me.RadioButtonUseNextBatchNumber.Name = "RadioButtonUseNextBatchNumber"
        Me.RadioButtonUseNextBatchNumber.Size = New System.Drawing.Size(205, 17)
        Me.RadioButtonUseNextBatchNumber.TabIndex = 30
        Me.RadioButtonUseNextBatchNumber.TabStop = True
        Me.RadioButtonUseNextBatchNumber.Text = "Use the next available batch number."
        Me.RadioButtonUseNextBatchNumber.UseVisualStyleBackColor = True
        '
        'CheckBoxCreateQ
        '
        Me.CheckBoxCreateQ.AutoSize = True
        Me.CheckBoxCreateQ.Checked = True
        Me.CheckBoxCreateQ.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxCreateQ.Location = New System.Drawing.Point(11, 147)
        Me.CheckBoxCreateQ.Name = "CheckBoxCreateQ"
        Me.CheckBoxCreateQ.Size = New System.Drawing.Size(92, 17)
        Me.CheckBoxCreateQ.TabIndex = 29
        Me.CheckBoxCreateQ.Text = "Create Query"
        Me.CheckBoxCreateQ.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label19.Location = New System.Drawing.Point(8, 16)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(447, 20)
        Me.Label19.TabIndex = 21
        Me.Label19.Text = "Specify how to create the batch."
        '
        'GroupBoxRecordMatching
        '
        Me.GroupBoxRecordMatching.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxRecordMatching.Controls.Add(Me.CheckBoxBypassRequired)
        Me.GroupBoxRecordMatching.Controls.Add(Me.CheckBoxCreateNewRecords)
        Me.GroupBoxRecordMatching.Controls.Add(Me.Label8)
        Me.GroupBoxRecordMatching.Controls.Add(Me.Label5)
        Me.GroupBoxRecordMatching.Location = New System.Drawing.Point(8, 183)
        Me.GroupBoxRecordMatching.Name = "GroupBoxRecordMatching"
        Me.GroupBoxRecordMatching.Size = New System.Drawing.Size(461, 116)
        Me.GroupBoxRecordMatching.TabIndex = 0
        Me.GroupBoxRecordMatching.TabStop = False
        Me.GroupBoxRecordMatching.Text = "Record Linking"
        '
        'CheckBoxBypassRequired
        '
        Me.CheckBoxBypassRequired.AutoSize = True
        Me.CheckBoxBypassRequired.Location = New System.Drawing.Point(275, 88)
        Me.CheckBoxBypassRequired.Name = "CheckBoxBypassRequired"
        Me.CheckBoxBypassRequired.Size = New System.Drawing.Size(131, 17)
        Me.CheckBoxBypassRequired.TabIndex = 36
        Me.CheckBoxBypassRequired.Text = "Bypass required fields"
        Me.CheckBoxBypassRequired.UseVisualStyleBackColor = True
        '
        'CheckBoxCreateNewRecords
        '
        Me.CheckBoxCreateNewRecords.AutoSize = True
        Me.CheckBoxCreateNewRecords.Checked = True
        Me.CheckBoxCreateNewRecords.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxCreateNewRecords.Location = New System.Drawing.Point(11, 88)
        Me.CheckBoxCreateNewRecords.Name = "CheckBoxCreateNewRecords"
        Me.CheckBoxCreateNewRecords.Size = New System.Drawing.Size(249, 17)
        Me.CheckBoxCreateNewRecords.TabIndex = 36
        Me.CheckBoxCreateNewRecords.Text = "Create new Raiser's Edge record automatically"
        Me.CheckBoxCreateNewRecords.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(8, 20)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(105, 13)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "Unlinked Records"
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(8, 37)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(444, 44)
        Me.Label5.TabIndex = 29
        Me.Label5.Text = resources.GetString("Label5.Text")
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.Location = New System.Drawing.Point(430, 522)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 13
        Me.ButtonCancel.Text = "Close"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar2.Location = New System.Drawing.Point(6, 233)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(505, 23)
        Me.ProgressBar2.TabIndex = 15
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(160, 37)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(13, 13)
        Me.Label9.TabIndex = 7
        Me.Label9.Text = "0"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(160, 54)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(13, 13)
        Me.Label10.TabIndex = 6
        Me.Label10.Text = "0"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(160, 21)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(13, 13)
        Me.Label11.TabIndex = 5
        Me.Label11.Text = "0"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(8, 54)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(147, 13)
        Me.Label12.TabIndex = 4
        Me.Label12.Text = "Unsuccessfully Checked Out:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(20, 37)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(135, 13)
        Me.Label13.TabIndex = 3
        Me.Label13.Text = "Successfully Checked Out:"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabelPleaseWait, Me.ToolStripProgressBarBulk})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 550)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(519, 22)
        Me.StatusStrip1.TabIndex = 17
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabelPleaseWait
        '
        Me.ToolStripStatusLabelPleaseWait.Name = "ToolStripStatusLabelPleaseWait"
        Me.ToolStripStatusLabelPleaseWait.Size = New System.Drawing.Size(165, 17)
        Me.ToolStripStatusLabelPleaseWait.Text = "Bulk Processing. Please Wait..."
        '
        'ToolStripProgressBarBulk
        '
        Me.ToolStripProgressBarBulk.Name = "ToolStripProgressBarBulk"
        Me.ToolStripProgressBarBulk.Size = New System.Drawing.Size(100, 16)
        '
        'frm_Bulk_Processing
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(519, 572)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me._Framew_3)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(525, 550)
        Me.Name = "frm_Bulk_Processing"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Bulk Processing"
        Me._Framew_3.ResumeLayout(False)
        Me._Framew_3.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageProcess.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabPageOptions.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.GroupBoxBatchNumber.ResumeLayout(False)
        Me.GroupBoxBatchNumber.PerformLayout()
        CType(Me.TextBatchNumber, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxRecordMatching.ResumeLayout(False)
        Me.GroupBoxRecordMatching.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private _Framew_3 As System.Windows.Forms.Panel
    Private LabelTitle As System.Windows.Forms.Label
    Private LabelDescription As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageOptions As System.Windows.Forms.TabPage
    Friend WithEvents GroupBoxRecordMatching As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonProcess As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TabPageProcess As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelSuccessfulCount As System.Windows.Forms.Label
    Friend WithEvents LabelIgnoredCount As System.Windows.Forms.Label
    Friend WithEvents LabelIgnored As System.Windows.Forms.Label
    Friend WithEvents LabelSuccessfullyProcessed As System.Windows.Forms.Label
    Friend WithEvents LabelCheckedOut As System.Windows.Forms.Label
    Friend WithEvents LabelNotCheckedOut As System.Windows.Forms.Label
    Friend WithEvents LabelTranSelected As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabelPleaseWait As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents TextBoxSummary As System.Windows.Forms.TextBox
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents GroupBoxBatchNumber As System.Windows.Forms.GroupBox
    Friend WithEvents TextBatchNumber As AxEltelix.PIA.RE7.LO_SCWrap.AxSEditWrapper
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxCreateQ As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButtonSpecifyBatch As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonUseNextBatchNumber As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBoxCreateNewRecords As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxBypassRequired As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButtonLoadDefaults As System.Windows.Forms.RadioButton
    Friend WithEvents ToolStripProgressBarBulk As System.Windows.Forms.ToolStripProgressBar
End Class
