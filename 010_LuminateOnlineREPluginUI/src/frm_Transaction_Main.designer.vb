Partial Class frm_Transaction_Main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConstituentUpdatesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GiftsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadTransactionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ProcessSelectedTransactionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteSelectedTransactionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.RefreshGridToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.FiltersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TransactionOptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparatorEnhanced = New System.Windows.Forms.ToolStripSeparator()
        Me.TransactionDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TransactionGridToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AllTransactionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClosedTransactionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeletedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NetCommunityOnlineHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton_Open = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_BulkProcess = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_RejectSelected = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton_Refresh = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparatorFilter = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton_Filter = New System.Windows.Forms.ToolStripButton()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SliderControl = New LuminateOnlineREPluginUI.SliderControl()
        Me.MainFilterControl = New LuminateOnlineREPluginUI.MainFilterControl()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage_All = New System.Windows.Forms.TabPage()
        Me.GridTransactions = New AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper()
        Me.PanelRefreshAllTab = New System.Windows.Forms.Panel()
        Me.LinkLabelRefresh = New System.Windows.Forms.LinkLabel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TabPage_Linked = New System.Windows.Forms.TabPage()
        Me.GridLinkedTransactions = New AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper()
        Me.PanelRefreshLinkedTab = New System.Windows.Forms.Panel()
        Me.LinkLabelRefresh2 = New System.Windows.Forms.LinkLabel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TabPage_Matched = New System.Windows.Forms.TabPage()
        Me.GridMatchedTransactions = New AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper()
        Me.PanelRefreshMatchedTab = New System.Windows.Forms.Panel()
        Me.LinkLabelRefresh3 = New System.Windows.Forms.LinkLabel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TabPage_Unmatched = New System.Windows.Forms.TabPage()
        Me.GridUnmatchedTransactions = New AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper()
        Me.PanelRefreshUnmatchedTab = New System.Windows.Forms.Panel()
        Me.LinkLabelRefresh4 = New System.Windows.Forms.LinkLabel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.CheckBoxSelectAll = New System.Windows.Forms.CheckBox()
        Me.lblTxnCount = New System.Windows.Forms.Label()
        Me.LabelNoTransactions = New System.Windows.Forms.Label()
        Me.Label_PleaseWait = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage_All.SuspendLayout()
        CType(Me.GridTransactions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRefreshAllTab.SuspendLayout()
        Me.TabPage_Linked.SuspendLayout()
        CType(Me.GridLinkedTransactions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRefreshLinkedTab.SuspendLayout()
        Me.TabPage_Matched.SuspendLayout()
        CType(Me.GridMatchedTransactions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRefreshMatchedTab.SuspendLayout()
        Me.TabPage_Unmatched.SuspendLayout()
        CType(Me.GridUnmatchedTransactions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRefreshUnmatchedTab.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1200, 24)
        Me.MenuStrip1.TabIndex = 0
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConstituentUpdatesToolStripMenuItem, Me.GiftsToolStripMenuItem, Me.ToolStripSeparator3, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'ConstituentUpdatesToolStripMenuItem
        '
        Me.ConstituentUpdatesToolStripMenuItem.Name = "ConstituentUpdatesToolStripMenuItem"
        Me.ConstituentUpdatesToolStripMenuItem.Text = "&Constituent Information"
        '
        'GiftsToolStripMenuItem
        '
        Me.GiftsToolStripMenuItem.Name = "GiftsToolStripMenuItem"
        Me.GiftsToolStripMenuItem.Text = "&Gifts && Registrations"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadTransactionToolStripMenuItem, Me.ToolStripSeparator4, Me.ProcessSelectedTransactionsToolStripMenuItem, Me.DeleteSelectedTransactionsToolStripMenuItem, Me.ToolStripSeparator5, Me.RefreshGridToolStripMenuItem, Me.ToolStripSeparator7, Me.FiltersToolStripMenuItem})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Text = "&Edit"
        '
        'LoadTransactionToolStripMenuItem
        '
        Me.LoadTransactionToolStripMenuItem.Name = "LoadTransactionToolStripMenuItem"
        Me.LoadTransactionToolStripMenuItem.Text = "&Load Transaction"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'ProcessSelectedTransactionsToolStripMenuItem
        '
        Me.ProcessSelectedTransactionsToolStripMenuItem.Name = "ProcessSelectedTransactionsToolStripMenuItem"
        Me.ProcessSelectedTransactionsToolStripMenuItem.Text = "&Process Selected Transactions"
        '
        'DeleteSelectedTransactionsToolStripMenuItem
        '
        Me.DeleteSelectedTransactionsToolStripMenuItem.Name = "DeleteSelectedTransactionsToolStripMenuItem"
        Me.DeleteSelectedTransactionsToolStripMenuItem.Text = "&Reject Selected Transactions"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        '
        'RefreshGridToolStripMenuItem
        '
        Me.RefreshGridToolStripMenuItem.Name = "RefreshGridToolStripMenuItem"
        Me.RefreshGridToolStripMenuItem.ShortcutKeyDisplayString = "F5"
        Me.RefreshGridToolStripMenuItem.Text = "Re&fresh"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        '
        'FiltersToolStripMenuItem
        '
        Me.FiltersToolStripMenuItem.Name = "FiltersToolStripMenuItem"
        Me.FiltersToolStripMenuItem.Text = "F&ilters"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptionsToolStripMenuItem, Me.TransactionOptionsToolStripMenuItem, Me.ToolStripSeparatorEnhanced, Me.TransactionDataToolStripMenuItem, Me.TransactionGridToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Text = "&Tools"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Text = "&Options..."
        '
        'TransactionOptionsToolStripMenuItem
        '
        Me.TransactionOptionsToolStripMenuItem.Name = "TransactionOptionsToolStripMenuItem"
        Me.TransactionOptionsToolStripMenuItem.Text = "&Transaction Options..."
        '
        'ToolStripSeparatorEnhanced
        '
        Me.ToolStripSeparatorEnhanced.Name = "ToolStripSeparatorEnhanced"
        '
        'TransactionDataToolStripMenuItem
        '
        Me.TransactionDataToolStripMenuItem.Name = "TransactionDataToolStripMenuItem"
        Me.TransactionDataToolStripMenuItem.Text = "Transaction &Data"
        '
        'TransactionGridToolStripMenuItem
        '
        Me.TransactionGridToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AllTransactionsToolStripMenuItem, Me.ClosedTransactionsToolStripMenuItem, Me.DeletedToolStripMenuItem})
        Me.TransactionGridToolStripMenuItem.Name = "TransactionGridToolStripMenuItem"
        Me.TransactionGridToolStripMenuItem.Text = "Transaction &Grid"
        '
        'AllTransactionsToolStripMenuItem
        '
        Me.AllTransactionsToolStripMenuItem.Name = "AllTransactionsToolStripMenuItem"
        Me.AllTransactionsToolStripMenuItem.Text = "&All"
        '
        'ClosedTransactionsToolStripMenuItem
        '
        Me.ClosedTransactionsToolStripMenuItem.Name = "ClosedTransactionsToolStripMenuItem"
        Me.ClosedTransactionsToolStripMenuItem.Text = "&Closed"
        '
        'DeletedToolStripMenuItem
        '
        Me.DeletedToolStripMenuItem.Name = "DeletedToolStripMenuItem"
        Me.DeletedToolStripMenuItem.Text = "&Deleted"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NetCommunityOnlineHelpToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'NetCommunityOnlineHelpToolStripMenuItem
        '
        Me.NetCommunityOnlineHelpToolStripMenuItem.Name = "NetCommunityOnlineHelpToolStripMenuItem"
        Me.NetCommunityOnlineHelpToolStripMenuItem.Text = "Luminate Online &Help"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton_Open, Me.ToolStripButton_BulkProcess, Me.ToolStripButton_RejectSelected, Me.ToolStripSeparator1, Me.ToolStripButton_Refresh, Me.ToolStripSeparatorFilter, Me.ToolStripButton_Filter})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1200, 25)
        Me.ToolStrip1.TabIndex = 1
        '
        'ToolStripButton_Open
        '
        Me.ToolStripButton_Open.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton_Open.Name = "ToolStripButton_Open"
        Me.ToolStripButton_Open.Text = "Open"
        Me.ToolStripButton_Open.Visible = False
        '
        'ToolStripButton_BulkProcess
        '
        Me.ToolStripButton_BulkProcess.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton_BulkProcess.Name = "ToolStripButton_BulkProcess"
        Me.ToolStripButton_BulkProcess.Text = "Process Selected"
        Me.ToolStripButton_BulkProcess.ToolTipText = "Process the selected transactions"
        '
        'ToolStripButton_RejectSelected
        '
        Me.ToolStripButton_RejectSelected.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton_RejectSelected.Name = "ToolStripButton_RejectSelected"
        Me.ToolStripButton_RejectSelected.Text = "Reject Selected"
        Me.ToolStripButton_RejectSelected.ToolTipText = "Reject the selected transactions"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'ToolStripButton_Refresh
        '
        Me.ToolStripButton_Refresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton_Refresh.Name = "ToolStripButton_Refresh"
        Me.ToolStripButton_Refresh.Text = "Refresh"
        '
        'ToolStripSeparatorFilter
        '
        Me.ToolStripSeparatorFilter.Name = "ToolStripSeparatorFilter"
        '
        'ToolStripButton_Filter
        '
        Me.ToolStripButton_Filter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton_Filter.Name = "ToolStripButton_Filter"
        Me.ToolStripButton_Filter.Text = "Filter"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 738)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1200, 22)
        Me.StatusStrip1.TabIndex = 3
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Text = ""
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 49)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SliderControl)
        Me.SplitContainer1.Panel1.Controls.Add(Me.TabControl1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel2)
        Me.SplitContainer1.Size = New System.Drawing.Size(1200, 689)
        Me.SplitContainer1.SplitterDistance = 540
        Me.SplitContainer1.TabIndex = 2
        ' The editor of the open transaction is hosted in the right panel.
        Me.TransactionPanel = Me.SplitContainer1.Panel2
        '
        'MainFilterControl
        '
        Me.MainFilterControl.Location = New System.Drawing.Point(0, 0)
        Me.MainFilterControl.Name = "MainFilterControl"
        Me.MainFilterControl.Size = New System.Drawing.Size(231, 661)
        Me.MainFilterControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.MainFilterControl.TabIndex = 0
        '
        'SliderControl
        '
        Me.SliderControl.Location = New System.Drawing.Point(0, 28)
        Me.SliderControl.Name = "SliderControl"
        Me.SliderControl.Size = New System.Drawing.Size(231, 661)
        Me.SliderControl.TabIndex = 2
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage_All)
        Me.TabControl1.Controls.Add(Me.TabPage_Linked)
        Me.TabControl1.Controls.Add(Me.TabPage_Matched)
        Me.TabControl1.Controls.Add(Me.TabPage_Unmatched)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.ImageList = Me.ImageList1
        Me.TabControl1.Location = New System.Drawing.Point(0, 28)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(540, 661)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage_All
        '
        Me.TabPage_All.Controls.Add(Me.GridTransactions)
        Me.TabPage_All.Controls.Add(Me.PanelRefreshAllTab)
        Me.TabPage_All.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_All.Name = "TabPage_All"
        Me.TabPage_All.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage_All.Size = New System.Drawing.Size(532, 635)
        Me.TabPage_All.TabIndex = 0
        Me.TabPage_All.Text = "All"
        Me.TabPage_All.UseVisualStyleBackColor = True
        '
        'GridTransactions
        '
        Me.GridTransactions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridTransactions.Enabled = True
        Me.GridTransactions.Location = New System.Drawing.Point(3, 3)
        Me.GridTransactions.Name = "GridTransactions"
        Me.GridTransactions.Size = New System.Drawing.Size(526, 629)
        Me.GridTransactions.TabIndex = 0
        '
        'PanelRefreshAllTab
        '
        Me.PanelRefreshAllTab.Controls.Add(Me.LinkLabelRefresh)
        Me.PanelRefreshAllTab.Controls.Add(Me.Label5)
        Me.PanelRefreshAllTab.Controls.Add(Me.Label15)
        Me.PanelRefreshAllTab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRefreshAllTab.Location = New System.Drawing.Point(3, 3)
        Me.PanelRefreshAllTab.Name = "PanelRefreshAllTab"
        Me.PanelRefreshAllTab.Size = New System.Drawing.Size(526, 629)
        Me.PanelRefreshAllTab.TabIndex = 1
        Me.PanelRefreshAllTab.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label5.Location = New System.Drawing.Point(20, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "There are no transactions to display."
        '
        'LinkLabelRefresh
        '
        Me.LinkLabelRefresh.AutoSize = True
        Me.LinkLabelRefresh.Location = New System.Drawing.Point(20, 50)
        Me.LinkLabelRefresh.Name = "LinkLabelRefresh"
        Me.LinkLabelRefresh.TabStop = True
        Me.LinkLabelRefresh.Text = "Refresh"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(70, 50)
        Me.Label15.Name = "Label15"
        Me.Label15.Text = "the list to check for new transactions."
        '
        'TabPage_Linked
        '
        Me.TabPage_Linked.Controls.Add(Me.GridLinkedTransactions)
        Me.TabPage_Linked.Controls.Add(Me.PanelRefreshLinkedTab)
        Me.TabPage_Linked.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Linked.Name = "TabPage_Linked"
        Me.TabPage_Linked.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage_Linked.Size = New System.Drawing.Size(532, 635)
        Me.TabPage_Linked.TabIndex = 1
        Me.TabPage_Linked.Text = "Linked"
        Me.TabPage_Linked.UseVisualStyleBackColor = True
        '
        'GridLinkedTransactions
        '
        Me.GridLinkedTransactions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridLinkedTransactions.Enabled = True
        Me.GridLinkedTransactions.Location = New System.Drawing.Point(3, 3)
        Me.GridLinkedTransactions.Name = "GridLinkedTransactions"
        Me.GridLinkedTransactions.Size = New System.Drawing.Size(526, 629)
        Me.GridLinkedTransactions.TabIndex = 0
        '
        'PanelRefreshLinkedTab
        '
        Me.PanelRefreshLinkedTab.Controls.Add(Me.LinkLabelRefresh2)
        Me.PanelRefreshLinkedTab.Controls.Add(Me.Label10)
        Me.PanelRefreshLinkedTab.Controls.Add(Me.Label11)
        Me.PanelRefreshLinkedTab.Controls.Add(Me.Label12)
        Me.PanelRefreshLinkedTab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRefreshLinkedTab.Location = New System.Drawing.Point(3, 3)
        Me.PanelRefreshLinkedTab.Name = "PanelRefreshLinkedTab"
        Me.PanelRefreshLinkedTab.Size = New System.Drawing.Size(526, 629)
        Me.PanelRefreshLinkedTab.TabIndex = 1
        Me.PanelRefreshLinkedTab.Visible = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label10.Location = New System.Drawing.Point(20, 20)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "There are no transactions to display."
        '
        'LinkLabelRefresh2
        '
        Me.LinkLabelRefresh2.AutoSize = True
        Me.LinkLabelRefresh2.Location = New System.Drawing.Point(20, 50)
        Me.LinkLabelRefresh2.Name = "LinkLabelRefresh2"
        Me.LinkLabelRefresh2.TabStop = True
        Me.LinkLabelRefresh2.Text = "Refresh"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(70, 50)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "the list to check for new transactions."
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(20, 80)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "Only linked transactions are listed on this tab."
        '
        'TabPage_Matched
        '
        Me.TabPage_Matched.Controls.Add(Me.GridMatchedTransactions)
        Me.TabPage_Matched.Controls.Add(Me.PanelRefreshMatchedTab)
        Me.TabPage_Matched.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Matched.Name = "TabPage_Matched"
        Me.TabPage_Matched.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage_Matched.Size = New System.Drawing.Size(532, 635)
        Me.TabPage_Matched.TabIndex = 2
        Me.TabPage_Matched.Text = "Matched"
        Me.TabPage_Matched.UseVisualStyleBackColor = True
        '
        'GridMatchedTransactions
        '
        Me.GridMatchedTransactions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridMatchedTransactions.Enabled = True
        Me.GridMatchedTransactions.Location = New System.Drawing.Point(3, 3)
        Me.GridMatchedTransactions.Name = "GridMatchedTransactions"
        Me.GridMatchedTransactions.Size = New System.Drawing.Size(526, 629)
        Me.GridMatchedTransactions.TabIndex = 0
        '
        'PanelRefreshMatchedTab
        '
        Me.PanelRefreshMatchedTab.Controls.Add(Me.LinkLabelRefresh3)
        Me.PanelRefreshMatchedTab.Controls.Add(Me.Label3)
        Me.PanelRefreshMatchedTab.Controls.Add(Me.Label4)
        Me.PanelRefreshMatchedTab.Controls.Add(Me.Label6)
        Me.PanelRefreshMatchedTab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRefreshMatchedTab.Location = New System.Drawing.Point(3, 3)
        Me.PanelRefreshMatchedTab.Name = "PanelRefreshMatchedTab"
        Me.PanelRefreshMatchedTab.Size = New System.Drawing.Size(526, 629)
        Me.PanelRefreshMatchedTab.TabIndex = 1
        Me.PanelRefreshMatchedTab.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(20, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "There are no transactions to display."
        '
        'LinkLabelRefresh3
        '
        Me.LinkLabelRefresh3.AutoSize = True
        Me.LinkLabelRefresh3.Location = New System.Drawing.Point(20, 50)
        Me.LinkLabelRefresh3.Name = "LinkLabelRefresh3"
        Me.LinkLabelRefresh3.TabStop = True
        Me.LinkLabelRefresh3.Text = "Refresh"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(70, 50)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "the list to check for new transactions."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(20, 80)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Only matched transactions are listed on this tab."
        '
        'TabPage_Unmatched
        '
        Me.TabPage_Unmatched.Controls.Add(Me.GridUnmatchedTransactions)
        Me.TabPage_Unmatched.Controls.Add(Me.PanelRefreshUnmatchedTab)
        Me.TabPage_Unmatched.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Unmatched.Name = "TabPage_Unmatched"
        Me.TabPage_Unmatched.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage_Unmatched.Size = New System.Drawing.Size(532, 635)
        Me.TabPage_Unmatched.TabIndex = 3
        Me.TabPage_Unmatched.Text = "Unmatched"
        Me.TabPage_Unmatched.UseVisualStyleBackColor = True
        '
        'GridUnmatchedTransactions
        '
        Me.GridUnmatchedTransactions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridUnmatchedTransactions.Enabled = True
        Me.GridUnmatchedTransactions.Location = New System.Drawing.Point(3, 3)
        Me.GridUnmatchedTransactions.Name = "GridUnmatchedTransactions"
        Me.GridUnmatchedTransactions.Size = New System.Drawing.Size(526, 629)
        Me.GridUnmatchedTransactions.TabIndex = 0
        '
        'PanelRefreshUnmatchedTab
        '
        Me.PanelRefreshUnmatchedTab.Controls.Add(Me.LinkLabelRefresh4)
        Me.PanelRefreshUnmatchedTab.Controls.Add(Me.Label2)
        Me.PanelRefreshUnmatchedTab.Controls.Add(Me.Label7)
        Me.PanelRefreshUnmatchedTab.Controls.Add(Me.Label8)
        Me.PanelRefreshUnmatchedTab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRefreshUnmatchedTab.Location = New System.Drawing.Point(3, 3)
        Me.PanelRefreshUnmatchedTab.Name = "PanelRefreshUnmatchedTab"
        Me.PanelRefreshUnmatchedTab.Size = New System.Drawing.Size(526, 629)
        Me.PanelRefreshUnmatchedTab.TabIndex = 1
        Me.PanelRefreshUnmatchedTab.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(20, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "There are no transactions to display."
        '
        'LinkLabelRefresh4
        '
        Me.LinkLabelRefresh4.AutoSize = True
        Me.LinkLabelRefresh4.Location = New System.Drawing.Point(20, 50)
        Me.LinkLabelRefresh4.Name = "LinkLabelRefresh4"
        Me.LinkLabelRefresh4.TabStop = True
        Me.LinkLabelRefresh4.Text = "Refresh"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(70, 50)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "the list to check for new transactions."
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(20, 80)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "Only unmatched transactions are listed on this tab."
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.CheckBoxSelectAll)
        Me.Panel2.Controls.Add(Me.lblTxnCount)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(540, 28)
        Me.Panel2.TabIndex = 0
        '
        'CheckBoxSelectAll
        '
        Me.CheckBoxSelectAll.AutoSize = True
        Me.CheckBoxSelectAll.Location = New System.Drawing.Point(8, 6)
        Me.CheckBoxSelectAll.Name = "CheckBoxSelectAll"
        Me.CheckBoxSelectAll.TabIndex = 0
        Me.CheckBoxSelectAll.Text = "Select all"
        Me.CheckBoxSelectAll.UseVisualStyleBackColor = True
        '
        'lblTxnCount
        '
        Me.lblTxnCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTxnCount.AutoSize = True
        Me.lblTxnCount.Location = New System.Drawing.Point(400, 8)
        Me.lblTxnCount.Name = "lblTxnCount"
        Me.lblTxnCount.Text = "Displaying 0"
        '
        'LabelNoTransactions
        '
        Me.LabelNoTransactions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelNoTransactions.Name = "LabelNoTransactions"
        Me.LabelNoTransactions.Text = "No transaction is selected. Click a transaction in the list to open it."
        Me.LabelNoTransactions.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label_PleaseWait
        '
        Me.Label_PleaseWait.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_PleaseWait.Name = "Label_PleaseWait"
        Me.Label_PleaseWait.Text = "Loading the transaction, please wait..."
        Me.Label_PleaseWait.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(40, 200)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(570, 23)
        Me.ProgressBar1.Step = 1
        '
        'frm_Transaction_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1200, 760)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(800, 500)
        Me.Name = "frm_Transaction_Main"
        Me.ShowInTaskbar = False
        Me.Text = "Transactions"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.PanelRefreshAllTab.ResumeLayout(False)
        Me.PanelRefreshAllTab.PerformLayout()
        CType(Me.GridTransactions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage_All.ResumeLayout(False)
        Me.PanelRefreshLinkedTab.ResumeLayout(False)
        Me.PanelRefreshLinkedTab.PerformLayout()
        CType(Me.GridLinkedTransactions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage_Linked.ResumeLayout(False)
        Me.PanelRefreshMatchedTab.ResumeLayout(False)
        Me.PanelRefreshMatchedTab.PerformLayout()
        CType(Me.GridMatchedTransactions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage_Matched.ResumeLayout(False)
        Me.PanelRefreshUnmatchedTab.ResumeLayout(False)
        Me.PanelRefreshUnmatchedTab.PerformLayout()
        CType(Me.GridUnmatchedTransactions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage_Unmatched.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label67 As System.Windows.Forms.Label
    Friend WithEvents Label68 As System.Windows.Forms.Label
    Friend WithEvents TextBox22 As System.Windows.Forms.TextBox
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton_BulkProcess As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_Open As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_RejectSelected As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton_Refresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage_All As System.Windows.Forms.TabPage
    Friend WithEvents GridTransactions As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
    Friend WithEvents PanelRefreshAllTab As System.Windows.Forms.Panel
    Friend WithEvents LinkLabelRefresh As System.Windows.Forms.LinkLabel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TransactionOptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TabPage_Linked As System.Windows.Forms.TabPage
    Friend WithEvents GridLinkedTransactions As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadTransactionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ProcessSelectedTransactionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteSelectedTransactionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshGridToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ConstituentUpdatesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GiftsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckBoxSelectAll As System.Windows.Forms.CheckBox

End Class
