Partial Class ctrl_TransactionProcessor_Gift
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrl_TransactionProcessor_Gift))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.ToolStrip_Main = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton_Complete = New System.Windows.Forms.ToolStripSplitButton
        Me.ToolStripMenuItem_DoNotMarkCompleted = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripButtonDeleteTransaction = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonClose = New System.Windows.Forms.ToolStripButton
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
        Me.PanelConstit = New System.Windows.Forms.Panel
        Me.ToolStrip_Constit = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton_FindConstit = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton_CreateNewConstit = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton_OpenConstit = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton_ResetConstit = New System.Windows.Forms.ToolStripButton
        Me.GroupBoxConstituentCode = New System.Windows.Forms.GroupBox
        Me.ComboBoxConstitCode = New System.Windows.Forms.ComboBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.TextBoxMatch_Constit = New System.Windows.Forms.TextBox
        Me.TextBox_Constit = New System.Windows.Forms.TextBox
        Me.LabelConstitHeader = New System.Windows.Forms.Label
        Me.LabelLinkConstitMatch = New System.Windows.Forms.Label
        Me.Label51 = New System.Windows.Forms.Label
        Me.LabelAutoMatch_Constit = New System.Windows.Forms.Label
        Me.PanelTribute = New System.Windows.Forms.Panel
        Me.TextBox_Tribute = New System.Windows.Forms.TextBox
        Me.TextBoxMatch_Tribute = New System.Windows.Forms.TextBox
        Me.ToolStrip_Tribute = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton_FindTribute = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton_CreateNewTribute = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton_ResetTribute = New System.Windows.Forms.ToolStripButton
        Me.LabelTributeHeader = New System.Windows.Forms.Label
        Me.LabelLinkedTribute = New System.Windows.Forms.Label
        Me.LabelTributeOnlineData = New System.Windows.Forms.Label
        Me.LabelAutoMatch_Tribute = New System.Windows.Forms.Label
        Me.PanelBank = New System.Windows.Forms.Panel
        Me.TextBox_Bank = New System.Windows.Forms.TextBox
        Me.TextBoxMatch_Bank = New System.Windows.Forms.TextBox
        Me.ToolStrip_Bank = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton_OpenBank = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton_CreateNewBank = New System.Windows.Forms.ToolStripButton
        Me.LabelBankHeader = New System.Windows.Forms.Label
        Me.LabelLinkedBank = New System.Windows.Forms.Label
        Me.LabelBankOnlineData = New System.Windows.Forms.Label
        Me.LabelAutoMatch_Bank = New System.Windows.Forms.Label
        Me.PanelEvent = New System.Windows.Forms.Panel
        Me.TextBoxMatch_Event = New System.Windows.Forms.TextBox
        Me.TextBox_Event = New System.Windows.Forms.TextBox
        Me.ToolStrip_Event = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton_FindEvent = New System.Windows.Forms.ToolStripButton
        Me.LabelEventHeader = New System.Windows.Forms.Label
        Me.LabelLinkedEvent = New System.Windows.Forms.Label
        Me.LabelEventOnlineData = New System.Windows.Forms.Label
        Me.LabelAutoMatch_Event = New System.Windows.Forms.Label
        Me.PanelDesignation = New System.Windows.Forms.Panel
        Me.TextBoxMatch_Designation = New System.Windows.Forms.TextBox
        Me.TextBox_Designation = New System.Windows.Forms.TextBox
        Me.ToolStrip_Fund = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton_FindFunds = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton_ResetFunds = New System.Windows.Forms.ToolStripButton
        Me.LabelFundHeader = New System.Windows.Forms.Label
        Me.LabelLinkedFunds = New System.Windows.Forms.Label
        Me.LabelFundsOnlineData = New System.Windows.Forms.Label
        Me.LabelAutoMatch_Designation = New System.Windows.Forms.Label
        Me.PanelMatchingGift = New System.Windows.Forms.Panel
        Me.TextBox_MatchingGift = New System.Windows.Forms.TextBox
        Me.TextBoxMatch_MatchingGift = New System.Windows.Forms.TextBox
        Me.ToolStrip_MatchingGift = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton_FindGift = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton_ResetGift = New System.Windows.Forms.ToolStripButton
        Me.LabelMatchGiftHeader = New System.Windows.Forms.Label
        Me.LabelMatchedGiftLinking = New System.Windows.Forms.Label
        Me.LabelMatchedGiftOnlineData = New System.Windows.Forms.Label
        Me.LabelAutoMatch_MatchingGift = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPageLinking = New System.Windows.Forms.TabPage
        Me.TabPageRegistrations = New System.Windows.Forms.TabPage
        Me.GroupBoxEventName = New System.Windows.Forms.GroupBox
        Me.registrationListview = New System.Windows.Forms.ListView
        Me.ColumnHeaderCount = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderType = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderAmount = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.DataGridViewRegistrationFields = New System.Windows.Forms.DataGridView
        Me.Field = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Value = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStrip_Main.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.PanelConstit.SuspendLayout()
        Me.ToolStrip_Constit.SuspendLayout()
        Me.GroupBoxConstituentCode.SuspendLayout()
        Me.PanelTribute.SuspendLayout()
        Me.ToolStrip_Tribute.SuspendLayout()
        Me.PanelBank.SuspendLayout()
        Me.ToolStrip_Bank.SuspendLayout()
        Me.PanelEvent.SuspendLayout()
        Me.ToolStrip_Event.SuspendLayout()
        Me.PanelDesignation.SuspendLayout()
        Me.ToolStrip_Fund.SuspendLayout()
        Me.PanelMatchingGift.SuspendLayout()
        Me.ToolStrip_MatchingGift.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageLinking.SuspendLayout()
        Me.TabPageRegistrations.SuspendLayout()
        Me.GroupBoxEventName.SuspendLayout()
        CType(Me.DataGridViewRegistrationFields, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip_Main
        '
        Me.ToolStrip_Main.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton_Complete, Me.ToolStripButtonDeleteTransaction})
        Me.ToolStrip_Main.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip_Main.Name = "ToolStrip_Main"
        Me.ToolStrip_Main.Size = New System.Drawing.Size(477, 25)
        Me.ToolStrip_Main.TabIndex = 11
        Me.ToolStrip_Main.Text = "ToolStrip1"
        '
        'ToolStripButton_Complete
        '
        Me.ToolStripButton_Complete.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_DoNotMarkCompleted})
        Me.ToolStripButton_Complete.Image = CType(resources.GetObject("ToolStripButton_Complete.Image"), System.Drawing.Image)
        Me.ToolStripButton_Complete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Complete.Name = "ToolStripButton_Complete"
        Me.ToolStripButton_Complete.Size = New System.Drawing.Size(79, 22)
        Me.ToolStripButton_Complete.Text = "&Process"
        '
        'ToolStripMenuItem_DoNotMarkCompleted
        '
        Me.ToolStripMenuItem_DoNotMarkCompleted.Image = CType(resources.GetObject("ToolStripMenuItem_DoNotMarkCompleted.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_DoNotMarkCompleted.Name = "ToolStripMenuItem_DoNotMarkCompleted"
        Me.ToolStripMenuItem_DoNotMarkCompleted.Size = New System.Drawing.Size(147, 22)
        Me.ToolStripMenuItem_DoNotMarkCompleted.Text = "&Save Changes"
        '
        'ToolStripButtonDeleteTransaction
        '
        Me.ToolStripButtonDeleteTransaction.Image = CType(resources.GetObject("ToolStripButtonDeleteTransaction.Image"), System.Drawing.Image)
        Me.ToolStripButtonDeleteTransaction.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonDeleteTransaction.Name = "ToolStripButtonDeleteTransaction"
        Me.ToolStripButtonDeleteTransaction.Size = New System.Drawing.Size(59, 22)
        Me.ToolStripButtonDeleteTransaction.Text = "&Reject"
        '
        'ToolStripButtonClose
        '
        Me.ToolStripButtonClose.Image = CType(resources.GetObject("ToolStripButtonClose.Image"), System.Drawing.Image)
        Me.ToolStripButtonClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonClose.Name = "ToolStripButtonClose"
        Me.ToolStripButtonClose.Size = New System.Drawing.Size(56, 22)
        Me.ToolStripButtonClose.Text = "&Close"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoScroll = True
        Me.FlowLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelConstit)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelTribute)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelBank)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelEvent)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelDesignation)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelMatchingGift)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Padding = New System.Windows.Forms.Padding(5)
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(469, 516)
        Me.FlowLayoutPanel1.TabIndex = 20
        '
        'PanelConstit
        '
        Me.PanelConstit.BackColor = System.Drawing.Color.Transparent
        Me.PanelConstit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelConstit.Controls.Add(Me.ToolStrip_Constit)
        Me.PanelConstit.Controls.Add(Me.GroupBoxConstituentCode)
        Me.PanelConstit.Controls.Add(Me.TextBoxMatch_Constit)
        Me.PanelConstit.Controls.Add(Me.TextBox_Constit)
        Me.PanelConstit.Controls.Add(Me.LabelConstitHeader)
        Me.PanelConstit.Controls.Add(Me.LabelLinkConstitMatch)
        Me.PanelConstit.Controls.Add(Me.Label51)
        Me.PanelConstit.Controls.Add(Me.LabelAutoMatch_Constit)
        Me.PanelConstit.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelConstit.Location = New System.Drawing.Point(8, 8)
        Me.PanelConstit.Name = "PanelConstit"
        Me.PanelConstit.Size = New System.Drawing.Size(436, 209)
        Me.PanelConstit.TabIndex = 6
        '
        'ToolStrip_Constit
        '
        Me.ToolStrip_Constit.BackColor = System.Drawing.Color.Transparent
        Me.ToolStrip_Constit.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.ToolStrip_Constit.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton_FindConstit, Me.ToolStripButton_CreateNewConstit, Me.ToolStripButton_OpenConstit, Me.ToolStripButton_ResetConstit})
        Me.ToolStrip_Constit.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ToolStrip_Constit.Location = New System.Drawing.Point(0, 18)
        Me.ToolStrip_Constit.Name = "ToolStrip_Constit"
        Me.ToolStrip_Constit.Size = New System.Drawing.Size(434, 23)
        Me.ToolStrip_Constit.TabIndex = 16
        Me.ToolStrip_Constit.Text = "ToolStrip4"
        '
        'ToolStripButton_FindConstit
        '
        Me.ToolStripButton_FindConstit.Image = CType(resources.GetObject("ToolStripButton_FindConstit.Image"), System.Drawing.Image)
        Me.ToolStripButton_FindConstit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_FindConstit.Name = "ToolStripButton_FindConstit"
        Me.ToolStripButton_FindConstit.Size = New System.Drawing.Size(106, 20)
        Me.ToolStripButton_FindConstit.Text = "Find Constituent"
        '
        'ToolStripButton_CreateNewConstit
        '
        Me.ToolStripButton_CreateNewConstit.Image = CType(resources.GetObject("ToolStripButton_CreateNewConstit.Image"), System.Drawing.Image)
        Me.ToolStripButton_CreateNewConstit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_CreateNewConstit.Name = "ToolStripButton_CreateNewConstit"
        Me.ToolStripButton_CreateNewConstit.Size = New System.Drawing.Size(84, 20)
        Me.ToolStripButton_CreateNewConstit.Text = "Create New"
        '
        'ToolStripButton_OpenConstit
        '
        Me.ToolStripButton_OpenConstit.Image = CType(resources.GetObject("ToolStripButton_OpenConstit.Image"), System.Drawing.Image)
        Me.ToolStripButton_OpenConstit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_OpenConstit.Name = "ToolStripButton_OpenConstit"
        Me.ToolStripButton_OpenConstit.Size = New System.Drawing.Size(112, 20)
        Me.ToolStripButton_OpenConstit.Text = "Open Constituent"
        '
        'ToolStripButton_ResetConstit
        '
        Me.ToolStripButton_ResetConstit.Image = CType(resources.GetObject("ToolStripButton_ResetConstit.Image"), System.Drawing.Image)
        Me.ToolStripButton_ResetConstit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_ResetConstit.Name = "ToolStripButton_ResetConstit"
        Me.ToolStripButton_ResetConstit.Size = New System.Drawing.Size(55, 20)
        Me.ToolStripButton_ResetConstit.Text = "Unlink"
        '
        'GroupBoxConstituentCode
        '
        Me.GroupBoxConstituentCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxConstituentCode.Controls.Add(Me.ComboBoxConstitCode)
        Me.GroupBoxConstituentCode.Controls.Add(Me.Label22)
        Me.GroupBoxConstituentCode.Location = New System.Drawing.Point(7, 133)
        Me.GroupBoxConstituentCode.Name = "GroupBoxConstituentCode"
        Me.GroupBoxConstituentCode.Size = New System.Drawing.Size(420, 69)
        Me.GroupBoxConstituentCode.TabIndex = 25
        Me.GroupBoxConstituentCode.TabStop = False
        Me.GroupBoxConstituentCode.Text = "Constituent Code"
        '
        'ComboBoxConstitCode
        '
        Me.ComboBoxConstitCode.FormattingEnabled = True
        Me.ComboBoxConstitCode.Items.AddRange(New Object() {"Donor"})
        Me.ComboBoxConstitCode.Location = New System.Drawing.Point(9, 36)
        Me.ComboBoxConstitCode.Name = "ComboBoxConstitCode"
        Me.ComboBoxConstitCode.Size = New System.Drawing.Size(204, 21)
        Me.ComboBoxConstitCode.TabIndex = 3
        Me.ComboBoxConstitCode.Text = "Donor"
        '
        'Label22
        '
        Me.Label22.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label22.Location = New System.Drawing.Point(6, 16)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(408, 17)
        Me.Label22.TabIndex = 19
        Me.Label22.Text = "This constituent code will be applied to both new and existing constituents."
        '
        'TextBoxMatch_Constit
        '
        Me.TextBoxMatch_Constit.BackColor = System.Drawing.Color.White
        Me.TextBoxMatch_Constit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxMatch_Constit.Location = New System.Drawing.Point(8, 55)
        Me.TextBoxMatch_Constit.Multiline = True
        Me.TextBoxMatch_Constit.Name = "TextBoxMatch_Constit"
        Me.TextBoxMatch_Constit.ReadOnly = True
        Me.TextBoxMatch_Constit.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxMatch_Constit.Size = New System.Drawing.Size(420, 75)
        Me.TextBoxMatch_Constit.TabIndex = 2
        '
        'TextBox_Constit
        '
        Me.TextBox_Constit.BackColor = System.Drawing.SystemColors.Info
        Me.TextBox_Constit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox_Constit.Location = New System.Drawing.Point(7, 55)
        Me.TextBox_Constit.Multiline = True
        Me.TextBox_Constit.Name = "TextBox_Constit"
        Me.TextBox_Constit.ReadOnly = True
        Me.TextBox_Constit.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_Constit.Size = New System.Drawing.Size(205, 75)
        Me.TextBox_Constit.TabIndex = 1
        Me.TextBox_Constit.Visible = False
        '
        'LabelConstitHeader
        '
        Me.LabelConstitHeader.BackColor = System.Drawing.Color.SlateGray
        Me.LabelConstitHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelConstitHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelConstitHeader.ForeColor = System.Drawing.Color.White
        Me.LabelConstitHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LabelConstitHeader.ImageIndex = 0
        Me.LabelConstitHeader.Location = New System.Drawing.Point(0, 0)
        Me.LabelConstitHeader.Name = "LabelConstitHeader"
        Me.LabelConstitHeader.Size = New System.Drawing.Size(434, 18)
        Me.LabelConstitHeader.TabIndex = 18
        Me.LabelConstitHeader.Text = "Constituent Linking"
        Me.LabelConstitHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelLinkConstitMatch
        '
        Me.LabelLinkConstitMatch.AutoSize = True
        Me.LabelLinkConstitMatch.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelLinkConstitMatch.Location = New System.Drawing.Point(5, 42)
        Me.LabelLinkConstitMatch.Name = "LabelLinkConstitMatch"
        Me.LabelLinkConstitMatch.Size = New System.Drawing.Size(95, 13)
        Me.LabelLinkConstitMatch.TabIndex = 14
        Me.LabelLinkConstitMatch.Text = "Linked Constituent"
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label51.Location = New System.Drawing.Point(5, 42)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(63, 13)
        Me.Label51.TabIndex = 13
        Me.Label51.Text = "Online Data"
        Me.Label51.Visible = False
        '
        'LabelAutoMatch_Constit
        '
        Me.LabelAutoMatch_Constit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelAutoMatch_Constit.AutoSize = True
        Me.LabelAutoMatch_Constit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAutoMatch_Constit.ForeColor = System.Drawing.Color.Blue
        Me.LabelAutoMatch_Constit.Location = New System.Drawing.Point(357, 42)
        Me.LabelAutoMatch_Constit.Name = "LabelAutoMatch_Constit"
        Me.LabelAutoMatch_Constit.Size = New System.Drawing.Size(73, 13)
        Me.LabelAutoMatch_Constit.TabIndex = 17
        Me.LabelAutoMatch_Constit.Text = AUTOMATCH_TEXT
        '
        'PanelTribute
        '
        Me.PanelTribute.BackColor = System.Drawing.Color.Transparent
        Me.PanelTribute.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelTribute.Controls.Add(Me.TextBox_Tribute)
        Me.PanelTribute.Controls.Add(Me.TextBoxMatch_Tribute)
        Me.PanelTribute.Controls.Add(Me.ToolStrip_Tribute)
        Me.PanelTribute.Controls.Add(Me.LabelTributeHeader)
        Me.PanelTribute.Controls.Add(Me.LabelLinkedTribute)
        Me.PanelTribute.Controls.Add(Me.LabelTributeOnlineData)
        Me.PanelTribute.Controls.Add(Me.LabelAutoMatch_Tribute)
        Me.PanelTribute.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTribute.Location = New System.Drawing.Point(8, 223)
        Me.PanelTribute.Name = "PanelTribute"
        Me.PanelTribute.Size = New System.Drawing.Size(436, 134)
        Me.PanelTribute.TabIndex = 17
        '
        'TextBox_Tribute
        '
        Me.TextBox_Tribute.BackColor = System.Drawing.SystemColors.Info
        Me.TextBox_Tribute.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox_Tribute.Location = New System.Drawing.Point(7, 54)
        Me.TextBox_Tribute.Multiline = True
        Me.TextBox_Tribute.Name = "TextBox_Tribute"
        Me.TextBox_Tribute.ReadOnly = True
        Me.TextBox_Tribute.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_Tribute.Size = New System.Drawing.Size(205, 75)
        Me.TextBox_Tribute.TabIndex = 6
        '
        'TextBoxMatch_Tribute
        '
        Me.TextBoxMatch_Tribute.BackColor = System.Drawing.Color.White
        Me.TextBoxMatch_Tribute.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxMatch_Tribute.Location = New System.Drawing.Point(223, 54)
        Me.TextBoxMatch_Tribute.Multiline = True
        Me.TextBoxMatch_Tribute.Name = "TextBoxMatch_Tribute"
        Me.TextBoxMatch_Tribute.ReadOnly = True
        Me.TextBoxMatch_Tribute.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxMatch_Tribute.Size = New System.Drawing.Size(205, 75)
        Me.TextBoxMatch_Tribute.TabIndex = 7
        '
        'ToolStrip_Tribute
        '
        Me.ToolStrip_Tribute.BackColor = System.Drawing.Color.Transparent
        Me.ToolStrip_Tribute.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.ToolStrip_Tribute.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton_FindTribute, Me.ToolStripButton_CreateNewTribute, Me.ToolStripButton_ResetTribute})
        Me.ToolStrip_Tribute.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ToolStrip_Tribute.Location = New System.Drawing.Point(0, 18)
        Me.ToolStrip_Tribute.Name = "ToolStrip_Tribute"
        Me.ToolStrip_Tribute.Size = New System.Drawing.Size(434, 23)
        Me.ToolStrip_Tribute.TabIndex = 16
        Me.ToolStrip_Tribute.Text = "ToolStrip7"
        '
        'ToolStripButton_FindTribute
        '
        Me.ToolStripButton_FindTribute.Image = CType(resources.GetObject("ToolStripButton_FindTribute.Image"), System.Drawing.Image)
        Me.ToolStripButton_FindTribute.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_FindTribute.Name = "ToolStripButton_FindTribute"
        Me.ToolStripButton_FindTribute.Size = New System.Drawing.Size(84, 20)
        Me.ToolStripButton_FindTribute.Text = "Find Tribute"
        '
        'ToolStripButton_CreateNewTribute
        '
        Me.ToolStripButton_CreateNewTribute.Image = CType(resources.GetObject("ToolStripButton_CreateNewTribute.Image"), System.Drawing.Image)
        Me.ToolStripButton_CreateNewTribute.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_CreateNewTribute.Name = "ToolStripButton_CreateNewTribute"
        Me.ToolStripButton_CreateNewTribute.Size = New System.Drawing.Size(121, 20)
        Me.ToolStripButton_CreateNewTribute.Text = "Create New Tribute"
        '
        'ToolStripButton_ResetTribute
        '
        Me.ToolStripButton_ResetTribute.Image = CType(resources.GetObject("ToolStripButton_ResetTribute.Image"), System.Drawing.Image)
        Me.ToolStripButton_ResetTribute.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_ResetTribute.Name = "ToolStripButton_ResetTribute"
        Me.ToolStripButton_ResetTribute.Size = New System.Drawing.Size(55, 20)
        Me.ToolStripButton_ResetTribute.Text = "Unlink"
        '
        'LabelTributeHeader
        '
        Me.LabelTributeHeader.BackColor = System.Drawing.Color.SlateGray
        Me.LabelTributeHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelTributeHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTributeHeader.ForeColor = System.Drawing.Color.White
        Me.LabelTributeHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LabelTributeHeader.ImageIndex = 0
        Me.LabelTributeHeader.Location = New System.Drawing.Point(0, 0)
        Me.LabelTributeHeader.Name = "LabelTributeHeader"
        Me.LabelTributeHeader.Size = New System.Drawing.Size(434, 18)
        Me.LabelTributeHeader.TabIndex = 20
        Me.LabelTributeHeader.Text = "Tribute Linking"
        Me.LabelTributeHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelLinkedTribute
        '
        Me.LabelLinkedTribute.AutoSize = True
        Me.LabelLinkedTribute.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelLinkedTribute.Location = New System.Drawing.Point(220, 40)
        Me.LabelLinkedTribute.Name = "LabelLinkedTribute"
        Me.LabelLinkedTribute.Size = New System.Drawing.Size(75, 13)
        Me.LabelLinkedTribute.TabIndex = 14
        Me.LabelLinkedTribute.Text = "Linked Tribute"
        '
        'LabelTributeOnlineData
        '
        Me.LabelTributeOnlineData.AutoSize = True
        Me.LabelTributeOnlineData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTributeOnlineData.Location = New System.Drawing.Point(5, 40)
        Me.LabelTributeOnlineData.Name = "LabelTributeOnlineData"
        Me.LabelTributeOnlineData.Size = New System.Drawing.Size(63, 13)
        Me.LabelTributeOnlineData.TabIndex = 13
        Me.LabelTributeOnlineData.Text = "Online Data"
        '
        'LabelAutoMatch_Tribute
        '
        Me.LabelAutoMatch_Tribute.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelAutoMatch_Tribute.AutoSize = True
        Me.LabelAutoMatch_Tribute.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAutoMatch_Tribute.ForeColor = System.Drawing.Color.Blue
        Me.LabelAutoMatch_Tribute.Location = New System.Drawing.Point(358, 40)
        Me.LabelAutoMatch_Tribute.Name = "LabelAutoMatch_Tribute"
        Me.LabelAutoMatch_Tribute.Size = New System.Drawing.Size(73, 13)
        Me.LabelAutoMatch_Tribute.TabIndex = 18
        Me.LabelAutoMatch_Tribute.Text = AUTOMATCH_TEXT
        '
        'PanelBank
        '
        Me.PanelBank.BackColor = System.Drawing.Color.Transparent
        Me.PanelBank.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelBank.Controls.Add(Me.TextBox_Bank)
        Me.PanelBank.Controls.Add(Me.TextBoxMatch_Bank)
        Me.PanelBank.Controls.Add(Me.ToolStrip_Bank)
        Me.PanelBank.Controls.Add(Me.LabelBankHeader)
        Me.PanelBank.Controls.Add(Me.LabelLinkedBank)
        Me.PanelBank.Controls.Add(Me.LabelBankOnlineData)
        Me.PanelBank.Controls.Add(Me.LabelAutoMatch_Bank)
        Me.PanelBank.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelBank.Location = New System.Drawing.Point(8, 363)
        Me.PanelBank.Name = "PanelBank"
        Me.PanelBank.Size = New System.Drawing.Size(436, 134)
        Me.PanelBank.TabIndex = 19
        '
        'TextBox_Bank
        '
        Me.TextBox_Bank.BackColor = System.Drawing.SystemColors.Info
        Me.TextBox_Bank.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox_Bank.Location = New System.Drawing.Point(8, 54)
        Me.TextBox_Bank.Multiline = True
        Me.TextBox_Bank.Name = "TextBox_Bank"
        Me.TextBox_Bank.ReadOnly = True
        Me.TextBox_Bank.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_Bank.Size = New System.Drawing.Size(205, 75)
        Me.TextBox_Bank.TabIndex = 8
        '
        'TextBoxMatch_Bank
        '
        Me.TextBoxMatch_Bank.BackColor = System.Drawing.Color.White
        Me.TextBoxMatch_Bank.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxMatch_Bank.Location = New System.Drawing.Point(223, 54)
        Me.TextBoxMatch_Bank.Multiline = True
        Me.TextBoxMatch_Bank.Name = "TextBoxMatch_Bank"
        Me.TextBoxMatch_Bank.ReadOnly = True
        Me.TextBoxMatch_Bank.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxMatch_Bank.Size = New System.Drawing.Size(205, 75)
        Me.TextBoxMatch_Bank.TabIndex = 9
        '
        'ToolStrip_Bank
        '
        Me.ToolStrip_Bank.BackColor = System.Drawing.Color.Transparent
        Me.ToolStrip_Bank.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.ToolStrip_Bank.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton_OpenBank, Me.ToolStripButton_CreateNewBank})
        Me.ToolStrip_Bank.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ToolStrip_Bank.Location = New System.Drawing.Point(0, 18)
        Me.ToolStrip_Bank.Name = "ToolStrip_Bank"
        Me.ToolStrip_Bank.Size = New System.Drawing.Size(434, 23)
        Me.ToolStrip_Bank.TabIndex = 16
        Me.ToolStrip_Bank.Text = "ToolStrip7"
        '
        'ToolStripButton_OpenBank
        '
        Me.ToolStripButton_OpenBank.Image = CType(resources.GetObject("ToolStripButton_OpenBank.Image"), System.Drawing.Image)
        Me.ToolStripButton_OpenBank.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_OpenBank.Name = "ToolStripButton_OpenBank"
        Me.ToolStripButton_OpenBank.Size = New System.Drawing.Size(79, 20)
        Me.ToolStripButton_OpenBank.Text = "Open Bank"
        '
        'ToolStripButton_CreateNewBank
        '
        Me.ToolStripButton_CreateNewBank.Image = CType(resources.GetObject("ToolStripButton_CreateNewBank.Image"), System.Drawing.Image)
        Me.ToolStripButton_CreateNewBank.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_CreateNewBank.Name = "ToolStripButton_CreateNewBank"
        Me.ToolStripButton_CreateNewBank.Size = New System.Drawing.Size(110, 20)
        Me.ToolStripButton_CreateNewBank.Text = "Create New Bank"
        '
        'LabelBankHeader
        '
        Me.LabelBankHeader.BackColor = System.Drawing.Color.SlateGray
        Me.LabelBankHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelBankHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelBankHeader.ForeColor = System.Drawing.Color.White
        Me.LabelBankHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LabelBankHeader.ImageIndex = 0
        Me.LabelBankHeader.Location = New System.Drawing.Point(0, 0)
        Me.LabelBankHeader.Name = "LabelBankHeader"
        Me.LabelBankHeader.Size = New System.Drawing.Size(434, 18)
        Me.LabelBankHeader.TabIndex = 21
        Me.LabelBankHeader.Text = "Bank Linking"
        Me.LabelBankHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelLinkedBank
        '
        Me.LabelLinkedBank.AutoSize = True
        Me.LabelLinkedBank.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelLinkedBank.Location = New System.Drawing.Point(220, 40)
        Me.LabelLinkedBank.Name = "LabelLinkedBank"
        Me.LabelLinkedBank.Size = New System.Drawing.Size(67, 13)
        Me.LabelLinkedBank.TabIndex = 14
        Me.LabelLinkedBank.Text = "Linked Bank"
        '
        'LabelBankOnlineData
        '
        Me.LabelBankOnlineData.AutoSize = True
        Me.LabelBankOnlineData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelBankOnlineData.Location = New System.Drawing.Point(5, 40)
        Me.LabelBankOnlineData.Name = "LabelBankOnlineData"
        Me.LabelBankOnlineData.Size = New System.Drawing.Size(63, 13)
        Me.LabelBankOnlineData.TabIndex = 13
        Me.LabelBankOnlineData.Text = "Online Data"
        '
        'LabelAutoMatch_Bank
        '
        Me.LabelAutoMatch_Bank.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelAutoMatch_Bank.AutoSize = True
        Me.LabelAutoMatch_Bank.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAutoMatch_Bank.ForeColor = System.Drawing.Color.Blue
        Me.LabelAutoMatch_Bank.Location = New System.Drawing.Point(357, 39)
        Me.LabelAutoMatch_Bank.Name = "LabelAutoMatch_Bank"
        Me.LabelAutoMatch_Bank.Size = New System.Drawing.Size(73, 13)
        Me.LabelAutoMatch_Bank.TabIndex = 18
        Me.LabelAutoMatch_Bank.Text = AUTOMATCH_TEXT
        '
        'PanelEvent
        '
        Me.PanelEvent.BackColor = System.Drawing.Color.Transparent
        Me.PanelEvent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelEvent.Controls.Add(Me.TextBoxMatch_Event)
        Me.PanelEvent.Controls.Add(Me.TextBox_Event)
        Me.PanelEvent.Controls.Add(Me.ToolStrip_Event)
        Me.PanelEvent.Controls.Add(Me.LabelEventHeader)
        Me.PanelEvent.Controls.Add(Me.LabelLinkedEvent)
        Me.PanelEvent.Controls.Add(Me.LabelEventOnlineData)
        Me.PanelEvent.Controls.Add(Me.LabelAutoMatch_Event)
        Me.PanelEvent.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelEvent.Location = New System.Drawing.Point(8, 503)
        Me.PanelEvent.Name = "PanelEvent"
        Me.PanelEvent.Size = New System.Drawing.Size(436, 134)
        Me.PanelEvent.TabIndex = 21
        '
        'TextBoxMatch_Event
        '
        Me.TextBoxMatch_Event.BackColor = System.Drawing.Color.White
        Me.TextBoxMatch_Event.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxMatch_Event.Location = New System.Drawing.Point(221, 54)
        Me.TextBoxMatch_Event.Multiline = True
        Me.TextBoxMatch_Event.Name = "TextBoxMatch_Event"
        Me.TextBoxMatch_Event.ReadOnly = True
        Me.TextBoxMatch_Event.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxMatch_Event.Size = New System.Drawing.Size(205, 75)
        Me.TextBoxMatch_Event.TabIndex = 11
        '
        'TextBox_Event
        '
        Me.TextBox_Event.BackColor = System.Drawing.SystemColors.Info
        Me.TextBox_Event.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox_Event.Location = New System.Drawing.Point(7, 54)
        Me.TextBox_Event.Multiline = True
        Me.TextBox_Event.Name = "TextBox_Event"
        Me.TextBox_Event.ReadOnly = True
        Me.TextBox_Event.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_Event.Size = New System.Drawing.Size(205, 75)
        Me.TextBox_Event.TabIndex = 10
        '
        'ToolStrip_Event
        '
        Me.ToolStrip_Event.BackColor = System.Drawing.Color.Transparent
        Me.ToolStrip_Event.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.ToolStrip_Event.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton_FindEvent})
        Me.ToolStrip_Event.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ToolStrip_Event.Location = New System.Drawing.Point(0, 18)
        Me.ToolStrip_Event.Name = "ToolStrip_Event"
        Me.ToolStrip_Event.Size = New System.Drawing.Size(434, 23)
        Me.ToolStrip_Event.TabIndex = 16
        Me.ToolStrip_Event.Text = "ToolStrip7"
        '
        'ToolStripButton_FindEvent
        '
        Me.ToolStripButton_FindEvent.Image = CType(resources.GetObject("ToolStripButton_FindEvent.Image"), System.Drawing.Image)
        Me.ToolStripButton_FindEvent.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_FindEvent.Name = "ToolStripButton_FindEvent"
        Me.ToolStripButton_FindEvent.Size = New System.Drawing.Size(83, 20)
        Me.ToolStripButton_FindEvent.Text = "Find Events"
        '
        'LabelEventHeader
        '
        Me.LabelEventHeader.BackColor = System.Drawing.Color.SlateGray
        Me.LabelEventHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelEventHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEventHeader.ForeColor = System.Drawing.Color.White
        Me.LabelEventHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LabelEventHeader.ImageIndex = 0
        Me.LabelEventHeader.Location = New System.Drawing.Point(0, 0)
        Me.LabelEventHeader.Name = "LabelEventHeader"
        Me.LabelEventHeader.Size = New System.Drawing.Size(434, 18)
        Me.LabelEventHeader.TabIndex = 21
        Me.LabelEventHeader.Text = "Event Linking"
        Me.LabelEventHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelLinkedEvent
        '
        Me.LabelLinkedEvent.AutoSize = True
        Me.LabelLinkedEvent.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelLinkedEvent.Location = New System.Drawing.Point(218, 40)
        Me.LabelLinkedEvent.Name = "LabelLinkedEvent"
        Me.LabelLinkedEvent.Size = New System.Drawing.Size(70, 13)
        Me.LabelLinkedEvent.TabIndex = 14
        Me.LabelLinkedEvent.Text = "Linked Event"
        '
        'LabelEventOnlineData
        '
        Me.LabelEventOnlineData.AutoSize = True
        Me.LabelEventOnlineData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEventOnlineData.Location = New System.Drawing.Point(4, 40)
        Me.LabelEventOnlineData.Name = "LabelEventOnlineData"
        Me.LabelEventOnlineData.Size = New System.Drawing.Size(63, 13)
        Me.LabelEventOnlineData.TabIndex = 13
        Me.LabelEventOnlineData.Text = "Online Data"
        '
        'LabelAutoMatch_Event
        '
        Me.LabelAutoMatch_Event.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelAutoMatch_Event.AutoSize = True
        Me.LabelAutoMatch_Event.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAutoMatch_Event.ForeColor = System.Drawing.Color.Blue
        Me.LabelAutoMatch_Event.Location = New System.Drawing.Point(356, 39)
        Me.LabelAutoMatch_Event.Name = "LabelAutoMatch_Event"
        Me.LabelAutoMatch_Event.Size = New System.Drawing.Size(73, 13)
        Me.LabelAutoMatch_Event.TabIndex = 18
        Me.LabelAutoMatch_Event.Text = AUTOMATCH_TEXT
        '
        'PanelDesignation
        '
        Me.PanelDesignation.BackColor = System.Drawing.Color.Transparent
        Me.PanelDesignation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelDesignation.Controls.Add(Me.TextBoxMatch_Designation)
        Me.PanelDesignation.Controls.Add(Me.TextBox_Designation)
        Me.PanelDesignation.Controls.Add(Me.ToolStrip_Fund)
        Me.PanelDesignation.Controls.Add(Me.LabelFundHeader)
        Me.PanelDesignation.Controls.Add(Me.LabelLinkedFunds)
        Me.PanelDesignation.Controls.Add(Me.LabelFundsOnlineData)
        Me.PanelDesignation.Controls.Add(Me.LabelAutoMatch_Designation)
        Me.PanelDesignation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelDesignation.Location = New System.Drawing.Point(8, 643)
        Me.PanelDesignation.Name = "PanelDesignation"
        Me.PanelDesignation.Size = New System.Drawing.Size(436, 134)
        Me.PanelDesignation.TabIndex = 20
        '
        'TextBoxMatch_Designation
        '
        Me.TextBoxMatch_Designation.BackColor = System.Drawing.Color.White
        Me.TextBoxMatch_Designation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxMatch_Designation.Location = New System.Drawing.Point(221, 54)
        Me.TextBoxMatch_Designation.Multiline = True
        Me.TextBoxMatch_Designation.Name = "TextBoxMatch_Designation"
        Me.TextBoxMatch_Designation.ReadOnly = True
        Me.TextBoxMatch_Designation.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxMatch_Designation.Size = New System.Drawing.Size(205, 75)
        Me.TextBoxMatch_Designation.TabIndex = 11
        '
        'TextBox_Designation
        '
        Me.TextBox_Designation.BackColor = System.Drawing.SystemColors.Info
        Me.TextBox_Designation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox_Designation.Location = New System.Drawing.Point(7, 54)
        Me.TextBox_Designation.Multiline = True
        Me.TextBox_Designation.Name = "TextBox_Designation"
        Me.TextBox_Designation.ReadOnly = True
        Me.TextBox_Designation.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_Designation.Size = New System.Drawing.Size(205, 75)
        Me.TextBox_Designation.TabIndex = 10
        '
        'ToolStrip_Fund
        '
        Me.ToolStrip_Fund.BackColor = System.Drawing.Color.Transparent
        Me.ToolStrip_Fund.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.ToolStrip_Fund.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton_FindFunds, Me.ToolStripButton_ResetFunds})
        Me.ToolStrip_Fund.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ToolStrip_Fund.Location = New System.Drawing.Point(0, 18)
        Me.ToolStrip_Fund.Name = "ToolStrip_Fund"
        Me.ToolStrip_Fund.Size = New System.Drawing.Size(434, 23)
        Me.ToolStrip_Fund.TabIndex = 16
        Me.ToolStrip_Fund.Text = "ToolStrip7"
        '
        'ToolStripButton_FindFunds
        '
        Me.ToolStripButton_FindFunds.Image = CType(resources.GetObject("ToolStripButton_FindFunds.Image"), System.Drawing.Image)
        Me.ToolStripButton_FindFunds.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_FindFunds.Name = "ToolStripButton_FindFunds"
        Me.ToolStripButton_FindFunds.Size = New System.Drawing.Size(79, 20)
        Me.ToolStripButton_FindFunds.Text = "Find Funds"
        '
        'ToolStripButton_ResetFunds
        '
        Me.ToolStripButton_ResetFunds.Image = CType(resources.GetObject("ToolStripButton_ResetFunds.Image"), System.Drawing.Image)
        Me.ToolStripButton_ResetFunds.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_ResetFunds.Name = "ToolStripButton_ResetFunds"
        Me.ToolStripButton_ResetFunds.Size = New System.Drawing.Size(55, 20)
        Me.ToolStripButton_ResetFunds.Text = "Unlink"
        Me.ToolStripButton_ResetFunds.Visible = False
        '
        'LabelFundHeader
        '
        Me.LabelFundHeader.BackColor = System.Drawing.Color.SlateGray
        Me.LabelFundHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelFundHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFundHeader.ForeColor = System.Drawing.Color.White
        Me.LabelFundHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LabelFundHeader.ImageIndex = 0
        Me.LabelFundHeader.Location = New System.Drawing.Point(0, 0)
        Me.LabelFundHeader.Name = "LabelFundHeader"
        Me.LabelFundHeader.Size = New System.Drawing.Size(434, 18)
        Me.LabelFundHeader.TabIndex = 21
        Me.LabelFundHeader.Text = "Fund Linking"
        Me.LabelFundHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelLinkedFunds
        '
        Me.LabelLinkedFunds.AutoSize = True
        Me.LabelLinkedFunds.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelLinkedFunds.Location = New System.Drawing.Point(218, 40)
        Me.LabelLinkedFunds.Name = "LabelLinkedFunds"
        Me.LabelLinkedFunds.Size = New System.Drawing.Size(71, 13)
        Me.LabelLinkedFunds.TabIndex = 14
        Me.LabelLinkedFunds.Text = "Linked Funds"
        '
        'LabelFundsOnlineData
        '
        Me.LabelFundsOnlineData.AutoSize = True
        Me.LabelFundsOnlineData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFundsOnlineData.Location = New System.Drawing.Point(4, 40)
        Me.LabelFundsOnlineData.Name = "LabelFundsOnlineData"
        Me.LabelFundsOnlineData.Size = New System.Drawing.Size(63, 13)
        Me.LabelFundsOnlineData.TabIndex = 13
        Me.LabelFundsOnlineData.Text = "Online Data"
        '
        'LabelAutoMatch_Designation
        '
        Me.LabelAutoMatch_Designation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelAutoMatch_Designation.AutoSize = True
        Me.LabelAutoMatch_Designation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAutoMatch_Designation.ForeColor = System.Drawing.Color.Blue
        Me.LabelAutoMatch_Designation.Location = New System.Drawing.Point(356, 39)
        Me.LabelAutoMatch_Designation.Name = "LabelAutoMatch_Designation"
        Me.LabelAutoMatch_Designation.Size = New System.Drawing.Size(73, 13)
        Me.LabelAutoMatch_Designation.TabIndex = 18
        Me.LabelAutoMatch_Designation.Text = AUTOMATCH_TEXT
        '
        'PanelMatchingGift
        '
        Me.PanelMatchingGift.BackColor = System.Drawing.Color.Transparent
        Me.PanelMatchingGift.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelMatchingGift.Controls.Add(Me.TextBox_MatchingGift)
        Me.PanelMatchingGift.Controls.Add(Me.TextBoxMatch_MatchingGift)
        Me.PanelMatchingGift.Controls.Add(Me.ToolStrip_MatchingGift)
        Me.PanelMatchingGift.Controls.Add(Me.LabelMatchGiftHeader)
        Me.PanelMatchingGift.Controls.Add(Me.LabelMatchedGiftLinking)
        Me.PanelMatchingGift.Controls.Add(Me.LabelMatchedGiftOnlineData)
        Me.PanelMatchingGift.Controls.Add(Me.LabelAutoMatch_MatchingGift)
        Me.PanelMatchingGift.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelMatchingGift.Location = New System.Drawing.Point(8, 783)
        Me.PanelMatchingGift.Name = "PanelMatchingGift"
        Me.PanelMatchingGift.Size = New System.Drawing.Size(436, 134)
        Me.PanelMatchingGift.TabIndex = 18
        Me.PanelMatchingGift.Visible = False
        '
        'TextBox_MatchingGift
        '
        Me.TextBox_MatchingGift.BackColor = System.Drawing.SystemColors.Info
        Me.TextBox_MatchingGift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox_MatchingGift.Location = New System.Drawing.Point(7, 54)
        Me.TextBox_MatchingGift.Multiline = True
        Me.TextBox_MatchingGift.Name = "TextBox_MatchingGift"
        Me.TextBox_MatchingGift.ReadOnly = True
        Me.TextBox_MatchingGift.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_MatchingGift.Size = New System.Drawing.Size(205, 75)
        Me.TextBox_MatchingGift.TabIndex = 12
        '
        'TextBoxMatch_MatchingGift
        '
        Me.TextBoxMatch_MatchingGift.BackColor = System.Drawing.Color.White
        Me.TextBoxMatch_MatchingGift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxMatch_MatchingGift.Location = New System.Drawing.Point(221, 54)
        Me.TextBoxMatch_MatchingGift.Multiline = True
        Me.TextBoxMatch_MatchingGift.Name = "TextBoxMatch_MatchingGift"
        Me.TextBoxMatch_MatchingGift.ReadOnly = True
        Me.TextBoxMatch_MatchingGift.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxMatch_MatchingGift.Size = New System.Drawing.Size(205, 75)
        Me.TextBoxMatch_MatchingGift.TabIndex = 13
        '
        'ToolStrip_MatchingGift
        '
        Me.ToolStrip_MatchingGift.BackColor = System.Drawing.Color.Transparent
        Me.ToolStrip_MatchingGift.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.ToolStrip_MatchingGift.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton_FindGift, Me.ToolStripButton_ResetGift})
        Me.ToolStrip_MatchingGift.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ToolStrip_MatchingGift.Location = New System.Drawing.Point(0, 18)
        Me.ToolStrip_MatchingGift.Name = "ToolStrip_MatchingGift"
        Me.ToolStrip_MatchingGift.Size = New System.Drawing.Size(434, 23)
        Me.ToolStrip_MatchingGift.TabIndex = 16
        Me.ToolStrip_MatchingGift.Text = "ToolStrip_MatchingGift"
        '
        'ToolStripButton_FindGift
        '
        Me.ToolStripButton_FindGift.Image = CType(resources.GetObject("ToolStripButton_FindGift.Image"), System.Drawing.Image)
        Me.ToolStripButton_FindGift.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_FindGift.Name = "ToolStripButton_FindGift"
        Me.ToolStripButton_FindGift.Size = New System.Drawing.Size(136, 20)
        Me.ToolStripButton_FindGift.Text = "Manage Matching Gifts"
        '
        'ToolStripButton_ResetGift
        '
        Me.ToolStripButton_ResetGift.Image = CType(resources.GetObject("ToolStripButton_ResetGift.Image"), System.Drawing.Image)
        Me.ToolStripButton_ResetGift.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_ResetGift.Name = "ToolStripButton_ResetGift"
        Me.ToolStripButton_ResetGift.Size = New System.Drawing.Size(55, 20)
        Me.ToolStripButton_ResetGift.Text = "Unlink"
        '
        'LabelMatchGiftHeader
        '
        Me.LabelMatchGiftHeader.BackColor = System.Drawing.Color.SlateGray
        Me.LabelMatchGiftHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelMatchGiftHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMatchGiftHeader.ForeColor = System.Drawing.Color.White
        Me.LabelMatchGiftHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LabelMatchGiftHeader.ImageIndex = 0
        Me.LabelMatchGiftHeader.Location = New System.Drawing.Point(0, 0)
        Me.LabelMatchGiftHeader.Name = "LabelMatchGiftHeader"
        Me.LabelMatchGiftHeader.Size = New System.Drawing.Size(434, 18)
        Me.LabelMatchGiftHeader.TabIndex = 21
        Me.LabelMatchGiftHeader.Text = "Matching Gift Linking"
        Me.LabelMatchGiftHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelMatchedGiftLinking
        '
        Me.LabelMatchedGiftLinking.AutoSize = True
        Me.LabelMatchedGiftLinking.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMatchedGiftLinking.Location = New System.Drawing.Point(218, 40)
        Me.LabelMatchedGiftLinking.Name = "LabelMatchedGiftLinking"
        Me.LabelMatchedGiftLinking.Size = New System.Drawing.Size(110, 13)
        Me.LabelMatchedGiftLinking.TabIndex = 14
        Me.LabelMatchedGiftLinking.Text = "Linked Matching Gifts"
        '
        'LabelMatchedGiftOnlineData
        '
        Me.LabelMatchedGiftOnlineData.AutoSize = True
        Me.LabelMatchedGiftOnlineData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMatchedGiftOnlineData.Location = New System.Drawing.Point(4, 40)
        Me.LabelMatchedGiftOnlineData.Name = "LabelMatchedGiftOnlineData"
        Me.LabelMatchedGiftOnlineData.Size = New System.Drawing.Size(63, 13)
        Me.LabelMatchedGiftOnlineData.TabIndex = 13
        Me.LabelMatchedGiftOnlineData.Text = "Online Data"
        '
        'LabelAutoMatch_MatchingGift
        '
        Me.LabelAutoMatch_MatchingGift.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelAutoMatch_MatchingGift.AutoSize = True
        Me.LabelAutoMatch_MatchingGift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAutoMatch_MatchingGift.ForeColor = System.Drawing.Color.Blue
        Me.LabelAutoMatch_MatchingGift.Location = New System.Drawing.Point(356, 39)
        Me.LabelAutoMatch_MatchingGift.Name = "LabelAutoMatch_MatchingGift"
        Me.LabelAutoMatch_MatchingGift.Size = New System.Drawing.Size(73, 13)
        Me.LabelAutoMatch_MatchingGift.TabIndex = 18
        Me.LabelAutoMatch_MatchingGift.Text = AUTOMATCH_TEXT
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.AutoToolTip = True
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(462, 17)
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.Text = "Luminate Online Transaction"
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolStripStatusLabel1.ToolTipText = "Luminate Online Transaction"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 568)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.ShowItemToolTips = True
        Me.StatusStrip1.Size = New System.Drawing.Size(477, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 14
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageLinking)
        Me.TabControl1.Controls.Add(Me.TabPageRegistrations)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.ImageList = Me.ImageList1
        Me.TabControl1.Location = New System.Drawing.Point(0, 25)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(477, 543)
        Me.TabControl1.TabIndex = 0
        '
        'TabPageLinking
        '
        Me.TabPageLinking.Controls.Add(Me.FlowLayoutPanel1)
        Me.TabPageLinking.ImageIndex = 0
        Me.TabPageLinking.Location = New System.Drawing.Point(4, 23)
        Me.TabPageLinking.Name = "TabPageLinking"
        Me.TabPageLinking.Size = New System.Drawing.Size(469, 516)
        Me.TabPageLinking.TabIndex = 0
        Me.TabPageLinking.Text = "Record Linking"
        Me.TabPageLinking.UseVisualStyleBackColor = True
        '
        'TabPageRegistrations
        '
        Me.TabPageRegistrations.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageRegistrations.Controls.Add(Me.GroupBoxEventName)
        Me.TabPageRegistrations.ImageIndex = 1
        Me.TabPageRegistrations.Location = New System.Drawing.Point(4, 23)
        Me.TabPageRegistrations.Name = "TabPageRegistrations"
        Me.TabPageRegistrations.Size = New System.Drawing.Size(469, 516)
        Me.TabPageRegistrations.TabIndex = 2
        Me.TabPageRegistrations.Text = "Registrations"
        '
        'GroupBoxEventName
        '
        Me.GroupBoxEventName.AutoSize = True
        Me.GroupBoxEventName.Controls.Add(Me.registrationListview)
        Me.GroupBoxEventName.Controls.Add(Me.DataGridViewRegistrationFields)
        Me.GroupBoxEventName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxEventName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxEventName.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxEventName.Name = "GroupBoxEventName"
        Me.GroupBoxEventName.Size = New System.Drawing.Size(469, 516)
        Me.GroupBoxEventName.TabIndex = 11
        Me.GroupBoxEventName.TabStop = False
        Me.GroupBoxEventName.Text = "The Big Event"
        '
        'registrationListview
        '
        Me.registrationListview.BackColor = System.Drawing.SystemColors.Control
        Me.registrationListview.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.registrationListview.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderCount, Me.ColumnHeaderType, Me.ColumnHeaderAmount})
        Me.registrationListview.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.registrationListview.Location = New System.Drawing.Point(6, 23)
        Me.registrationListview.Name = "registrationListview"
        Me.registrationListview.Size = New System.Drawing.Size(439, 497)
        Me.registrationListview.TabIndex = 10
        Me.registrationListview.UseCompatibleStateImageBehavior = False
        Me.registrationListview.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderCount
        '
        Me.ColumnHeaderCount.Text = "Count"
        Me.ColumnHeaderCount.Width = 78
        '
        'ColumnHeaderType
        '
        Me.ColumnHeaderType.Text = "Type"
        Me.ColumnHeaderType.Width = 130
        '
        'ColumnHeaderAmount
        '
        Me.ColumnHeaderAmount.Text = "Amount"
        Me.ColumnHeaderAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeaderAmount.Width = 120
        '
        'DataGridViewRegistrationFields
        '
        Me.DataGridViewRegistrationFields.AllowUserToAddRows = False
        Me.DataGridViewRegistrationFields.AllowUserToDeleteRows = False
        Me.DataGridViewRegistrationFields.AllowUserToResizeColumns = False
        Me.DataGridViewRegistrationFields.AllowUserToResizeRows = False
        Me.DataGridViewRegistrationFields.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridViewRegistrationFields.BackgroundColor = System.Drawing.SystemColors.Info
        Me.DataGridViewRegistrationFields.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridViewRegistrationFields.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewRegistrationFields.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Field, Me.Value})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Info
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Info
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewRegistrationFields.DefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridViewRegistrationFields.Dock = System.Windows.Forms.DockStyle.Top
        Me.DataGridViewRegistrationFields.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGridViewRegistrationFields.Enabled = False
        Me.DataGridViewRegistrationFields.EnableHeadersVisualStyles = False
        Me.DataGridViewRegistrationFields.GridColor = System.Drawing.SystemColors.Control
        Me.DataGridViewRegistrationFields.Location = New System.Drawing.Point(3, 16)
        Me.DataGridViewRegistrationFields.MultiSelect = False
        Me.DataGridViewRegistrationFields.Name = "DataGridViewRegistrationFields"
        Me.DataGridViewRegistrationFields.ReadOnly = True
        Me.DataGridViewRegistrationFields.RowHeadersVisible = False
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Info
        Me.DataGridViewRegistrationFields.RowsDefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridViewRegistrationFields.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DataGridViewRegistrationFields.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DataGridViewRegistrationFields.Size = New System.Drawing.Size(463, 98)
        Me.DataGridViewRegistrationFields.TabIndex = 9
        '
        'Field
        '
        Me.Field.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Field.DividerWidth = 1
        Me.Field.HeaderText = "Attribute"
        Me.Field.Name = "Field"
        Me.Field.ReadOnly = True
        Me.Field.Width = 72
        '
        'Value
        '
        Me.Value.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Value.HeaderText = "Value"
        Me.Value.Name = "Value"
        Me.Value.ReadOnly = True
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "menuRecords.gif")
        Me.ImageList1.Images.SetKeyName(1, "properties.gif")
        Me.ImageList1.Images.SetKeyName(2, "external.gif")
        '
        'ctrl_TransactionProcessor_Gift
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStrip_Main)
        Me.Name = "ctrl_TransactionProcessor_Gift"
        Me.Size = New System.Drawing.Size(477, 590)
        Me.ToolStrip_Main.ResumeLayout(False)
        Me.ToolStrip_Main.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.PanelConstit.ResumeLayout(False)
        Me.PanelConstit.PerformLayout()
        Me.ToolStrip_Constit.ResumeLayout(False)
        Me.ToolStrip_Constit.PerformLayout()
        Me.GroupBoxConstituentCode.ResumeLayout(False)
        Me.PanelTribute.ResumeLayout(False)
        Me.PanelTribute.PerformLayout()
        Me.ToolStrip_Tribute.ResumeLayout(False)
        Me.ToolStrip_Tribute.PerformLayout()
        Me.PanelBank.ResumeLayout(False)
        Me.PanelBank.PerformLayout()
        Me.ToolStrip_Bank.ResumeLayout(False)
        Me.ToolStrip_Bank.PerformLayout()
        Me.PanelEvent.ResumeLayout(False)
        Me.PanelEvent.PerformLayout()
        Me.ToolStrip_Event.ResumeLayout(False)
        Me.ToolStrip_Event.PerformLayout()
        Me.PanelDesignation.ResumeLayout(False)
        Me.PanelDesignation.PerformLayout()
        Me.ToolStrip_Fund.ResumeLayout(False)
        Me.ToolStrip_Fund.PerformLayout()
        Me.PanelMatchingGift.ResumeLayout(False)
        Me.PanelMatchingGift.PerformLayout()
        Me.ToolStrip_MatchingGift.ResumeLayout(False)
        Me.ToolStrip_MatchingGift.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageLinking.ResumeLayout(False)
        Me.TabPageRegistrations.ResumeLayout(False)
        Me.TabPageRegistrations.PerformLayout()
        Me.GroupBoxEventName.ResumeLayout(False)
        CType(Me.DataGridViewRegistrationFields, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
