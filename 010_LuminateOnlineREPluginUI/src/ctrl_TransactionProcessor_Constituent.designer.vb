Partial Public Class ctrl_TransactionProcessor_Constituent
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrl_TransactionProcessor_Constituent))
        Me.CheckBoxSpouseAll = New System.Windows.Forms.CheckBox
        Me.CheckBoxPriBusAll = New System.Windows.Forms.CheckBox
        Me.CheckBoxAttributesAll = New System.Windows.Forms.CheckBox
        Me.CheckBoxAddressAll = New System.Windows.Forms.CheckBox
        Me.CheckBoxBioAll = New System.Windows.Forms.CheckBox
        Me.PrevAddrTypeLabel = New System.Windows.Forms.Label
        Me.Grid_Matching = New AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
        Me.PanelMatching = New System.Windows.Forms.Panel
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.LabelSearchCriteria = New System.Windows.Forms.Label
        Me.CheckBoxIncludeInactive = New System.Windows.Forms.CheckBox
        Me.CheckBoxIncludeDeceased = New System.Windows.Forms.CheckBox
        Me.CheckBoxMatchExact = New System.Windows.Forms.CheckBox
        Me.ButtonSearch = New System.Windows.Forms.Button
        Me.PanelMatchingParent = New System.Windows.Forms.Panel
        Me.LabelSearchTitle = New System.Windows.Forms.Label
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.LabelConstitName = New System.Windows.Forms.Label
        Me.pnl_Top = New System.Windows.Forms.Panel
        Me.TabControl2 = New System.Windows.Forms.TabControl
        Me.TabPageMain = New LuminateOnlineREPluginUI.AxHostTabPage
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPageBio = New LuminateOnlineREPluginUI.AxHostTabPage
        Me.grd_BioBefore = New AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
        Me.TabPagePrefAddress = New LuminateOnlineREPluginUI.AxHostTabPage
        Me.PanelAddressGridParent = New System.Windows.Forms.Panel
        Me.grd_Address = New AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
        Me.PanelPrimaryAddressOptions = New System.Windows.Forms.Panel
        Me.PanelPrimAddressShared = New System.Windows.Forms.Panel
        Me.CheckBoxUpdateSharedPrimAddress = New System.Windows.Forms.CheckBox
        Me.ddAddressType = New System.Windows.Forms.ComboBox
        Me.chk_MakeNewPrimAddr = New System.Windows.Forms.CheckBox
        Me.opt_MakePrefAddr = New System.Windows.Forms.RadioButton
        Me.opt_AddNewAddress = New System.Windows.Forms.RadioButton
        Me.TabPageAttributes = New LuminateOnlineREPluginUI.AxHostTabPage
        Me.grd_Attributes = New AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
        Me.TabPagePriBusiness = New LuminateOnlineREPluginUI.AxHostTabPage
        Me.grd_PrimBus = New AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
        Me.PanelPrimaryBusinessOptions = New System.Windows.Forms.Panel
        Me.chk_PrimBus_UpdateName = New System.Windows.Forms.CheckBox
        Me.chk_MakeNewPrimBus = New System.Windows.Forms.CheckBox
        Me.opt_MakePrimBus = New System.Windows.Forms.RadioButton
        Me.opt_AddNewPrimBus = New System.Windows.Forms.RadioButton
        Me.TabPageSpouse = New LuminateOnlineREPluginUI.AxHostTabPage
        Me.grd_Spouse = New AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.lblTableLayoutSpacer = New System.Windows.Forms.Label
        Me.LabelAutoMatch_Constit = New System.Windows.Forms.Label
        Me.lnkViewMatches = New System.Windows.Forms.LinkLabel
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ConstitNameToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Dim Panel6 As System.Windows.Forms.Panel
        Dim Panel5 As System.Windows.Forms.Panel
        Dim Panel7 As System.Windows.Forms.Panel
        Dim Panel1 As System.Windows.Forms.Panel
        Dim Panel3 As System.Windows.Forms.Panel
        Panel6 = New System.Windows.Forms.Panel
        Panel5 = New System.Windows.Forms.Panel
        Panel7 = New System.Windows.Forms.Panel
        Panel1 = New System.Windows.Forms.Panel
        Panel3 = New System.Windows.Forms.Panel
        Panel6.SuspendLayout()
        Panel5.SuspendLayout()
        Panel7.SuspendLayout()
        Panel1.SuspendLayout()
        Panel3.SuspendLayout()
        CType(Me.Grid_Matching, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelMatching.SuspendLayout()
        Me.PanelMatchingParent.SuspendLayout()
        Me.pnl_Top.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPageMain.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageBio.SuspendLayout()
        CType(Me.grd_BioBefore, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPagePrefAddress.SuspendLayout()
        Me.PanelAddressGridParent.SuspendLayout()
        CType(Me.grd_Address, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPrimaryAddressOptions.SuspendLayout()
        Me.PanelPrimAddressShared.SuspendLayout()
        Me.TabPageAttributes.SuspendLayout()
        CType(Me.grd_Attributes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPagePriBusiness.SuspendLayout()
        CType(Me.grd_PrimBus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPrimaryBusinessOptions.SuspendLayout()
        Me.TabPageSpouse.SuspendLayout()
        CType(Me.grd_Spouse, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel6
        '
        Panel6.Controls.Add(Me.CheckBoxSpouseAll)
        Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Panel6.Location = New System.Drawing.Point(0, 0)
        Panel6.Name = "Panel6"
        Panel6.Size = New System.Drawing.Size(609, 24)
        Panel6.TabIndex = 3
        '
        'CheckBoxSpouseAll
        '
        Me.CheckBoxSpouseAll.Checked = True
        Me.CheckBoxSpouseAll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxSpouseAll.Location = New System.Drawing.Point(4, 4)
        Me.CheckBoxSpouseAll.Name = "CheckBoxSpouseAll"
        Me.CheckBoxSpouseAll.Size = New System.Drawing.Size(80, 16)
        Me.CheckBoxSpouseAll.TabIndex = 2
        Me.CheckBoxSpouseAll.Text = "Select All"
        '
        'Panel5
        '
        Panel5.Controls.Add(Me.CheckBoxPriBusAll)
        Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Panel5.Location = New System.Drawing.Point(0, 0)
        Panel5.Name = "Panel5"
        Panel5.Size = New System.Drawing.Size(609, 24)
        Panel5.TabIndex = 3
        '
        'CheckBoxPriBusAll
        '
        Me.CheckBoxPriBusAll.Checked = True
        Me.CheckBoxPriBusAll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxPriBusAll.Location = New System.Drawing.Point(4, 4)
        Me.CheckBoxPriBusAll.Name = "CheckBoxPriBusAll"
        Me.CheckBoxPriBusAll.Size = New System.Drawing.Size(76, 16)
        Me.CheckBoxPriBusAll.TabIndex = 2
        Me.CheckBoxPriBusAll.Text = "Select All"
        '
        'Panel7
        '
        Panel7.Controls.Add(Me.CheckBoxAttributesAll)
        Panel7.Dock = System.Windows.Forms.DockStyle.Top
        Panel7.Location = New System.Drawing.Point(0, 0)
        Panel7.Name = "Panel7"
        Panel7.Size = New System.Drawing.Size(609, 24)
        Panel7.TabIndex = 2
        '
        'CheckBoxAttributesAll
        '
        Me.CheckBoxAttributesAll.Checked = True
        Me.CheckBoxAttributesAll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxAttributesAll.Location = New System.Drawing.Point(4, 4)
        Me.CheckBoxAttributesAll.Name = "CheckBoxAttributesAll"
        Me.CheckBoxAttributesAll.Size = New System.Drawing.Size(80, 16)
        Me.CheckBoxAttributesAll.TabIndex = 1
        Me.CheckBoxAttributesAll.Text = "Select All"
        '
        'Panel1
        '
        Panel1.Controls.Add(Me.CheckBoxAddressAll)
        Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Panel1.Location = New System.Drawing.Point(0, 0)
        Panel1.Name = "Panel1"
        Panel1.Size = New System.Drawing.Size(609, 24)
        Panel1.TabIndex = 4
        '
        'CheckBoxAddressAll
        '
        Me.CheckBoxAddressAll.Checked = True
        Me.CheckBoxAddressAll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxAddressAll.Location = New System.Drawing.Point(4, 4)
        Me.CheckBoxAddressAll.Name = "CheckBoxAddressAll"
        Me.CheckBoxAddressAll.Size = New System.Drawing.Size(80, 16)
        Me.CheckBoxAddressAll.TabIndex = 2
        Me.CheckBoxAddressAll.Text = "Select All"
        '
        'Panel3
        '
        Panel3.Controls.Add(Me.CheckBoxBioAll)
        Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Panel3.Location = New System.Drawing.Point(0, 0)
        Panel3.Name = "Panel3"
        Panel3.Size = New System.Drawing.Size(609, 24)
        Panel3.TabIndex = 3
        '
        'CheckBoxBioAll
        '
        Me.CheckBoxBioAll.Checked = True
        Me.CheckBoxBioAll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxBioAll.Location = New System.Drawing.Point(4, 4)
        Me.CheckBoxBioAll.Name = "CheckBoxBioAll"
        Me.CheckBoxBioAll.Size = New System.Drawing.Size(80, 16)
        Me.CheckBoxBioAll.TabIndex = 2
        Me.CheckBoxBioAll.Text = "Select All"
        '
        'PrevAddrTypeLabel
        '
        Me.PrevAddrTypeLabel.Location = New System.Drawing.Point(36, 59)
        Me.PrevAddrTypeLabel.Name = "PrevAddrTypeLabel"
        Me.PrevAddrTypeLabel.Size = New System.Drawing.Size(124, 23)
        Me.PrevAddrTypeLabel.TabIndex = 4
        Me.PrevAddrTypeLabel.Text = "Previous address type:"
        '
        'Grid_Matching
        '
        Me.Grid_Matching.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Grid_Matching.Enabled = True
        Me.Grid_Matching.Location = New System.Drawing.Point(7, 35)
        Me.Grid_Matching.Name = "Grid_Matching"
        Me.Grid_Matching.OcxState = CType(resources.GetObject("Grid_Matching.OcxState"), System.Windows.Forms.AxHost.State)
        Me.Grid_Matching.Size = New System.Drawing.Size(594, 115)
        Me.Grid_Matching.TabIndex = 5
        '
        'PanelMatching
        '
        Me.PanelMatching.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelMatching.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelMatching.Controls.Add(Me.ProgressBar1)
        Me.PanelMatching.Controls.Add(Me.LabelSearchCriteria)
        Me.PanelMatching.Controls.Add(Me.CheckBoxIncludeInactive)
        Me.PanelMatching.Controls.Add(Me.CheckBoxIncludeDeceased)
        Me.PanelMatching.Controls.Add(Me.CheckBoxMatchExact)
        Me.PanelMatching.Controls.Add(Me.Grid_Matching)
        Me.PanelMatching.Controls.Add(Me.ButtonSearch)
        Me.PanelMatching.Location = New System.Drawing.Point(12, 29)
        Me.PanelMatching.Name = "PanelMatching"
        Me.PanelMatching.Size = New System.Drawing.Size(613, 232)
        Me.PanelMatching.TabIndex = 3
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(7, 156)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(594, 17)
        Me.ProgressBar1.TabIndex = 11
        '
        'LabelSearchCriteria
        '
        Me.LabelSearchCriteria.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.LabelSearchCriteria.BackColor = System.Drawing.Color.WhiteSmoke
        Me.LabelSearchCriteria.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelSearchCriteria.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSearchCriteria.Location = New System.Drawing.Point(7, 180)
        Me.LabelSearchCriteria.Name = "LabelSearchCriteria"
        Me.LabelSearchCriteria.Size = New System.Drawing.Size(594, 40)
        Me.LabelSearchCriteria.TabIndex = 5
        Me.LabelSearchCriteria.Text = "Selected Search Criteria:"
        '
        'CheckBoxIncludeInactive
        '
        Me.CheckBoxIncludeInactive.Location = New System.Drawing.Point(10, 9)
        Me.CheckBoxIncludeInactive.Name = "CheckBoxIncludeInactive"
        Me.CheckBoxIncludeInactive.Size = New System.Drawing.Size(170, 19)
        Me.CheckBoxIncludeInactive.TabIndex = 14
        Me.CheckBoxIncludeInactive.Text = "Display inactive constituents"
        '
        'CheckBoxIncludeDeceased
        '
        Me.CheckBoxIncludeDeceased.Location = New System.Drawing.Point(180, 9)
        Me.CheckBoxIncludeDeceased.Name = "CheckBoxIncludeDeceased"
        Me.CheckBoxIncludeDeceased.Size = New System.Drawing.Size(180, 19)
        Me.CheckBoxIncludeDeceased.TabIndex = 13
        Me.CheckBoxIncludeDeceased.Text = "Display deceased constituents"
        '
        'CheckBoxMatchExact
        '
        Me.CheckBoxMatchExact.Location = New System.Drawing.Point(364, 9)
        Me.CheckBoxMatchExact.Name = "CheckBoxMatchExact"
        Me.CheckBoxMatchExact.Size = New System.Drawing.Size(123, 19)
        Me.CheckBoxMatchExact.TabIndex = 6
        Me.CheckBoxMatchExact.Text = "Exact match only"
        '
        'ButtonSearch
        '
        Me.ButtonSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSearch.Image = CType(resources.GetObject("ButtonSearch.Image"), System.Drawing.Image)
        Me.ButtonSearch.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonSearch.Location = New System.Drawing.Point(497, 5)
        Me.ButtonSearch.Name = "ButtonSearch"
        Me.ButtonSearch.Size = New System.Drawing.Size(102, 24)
        Me.ButtonSearch.TabIndex = 4
        Me.ButtonSearch.Text = "&Find Now"
        '
        'PanelMatchingParent
        '
        Me.PanelMatchingParent.Controls.Add(Me.LabelSearchTitle)
        Me.PanelMatchingParent.Controls.Add(Me.PanelMatching)
        Me.PanelMatchingParent.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelMatchingParent.Location = New System.Drawing.Point(0, 373)
        Me.PanelMatchingParent.Name = "PanelMatchingParent"
        Me.PanelMatchingParent.Size = New System.Drawing.Size(635, 267)
        Me.PanelMatchingParent.TabIndex = 6
        '
        'LabelSearchTitle
        '
        Me.LabelSearchTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelSearchTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSearchTitle.Location = New System.Drawing.Point(13, 6)
        Me.LabelSearchTitle.Name = "LabelSearchTitle"
        Me.LabelSearchTitle.Size = New System.Drawing.Size(607, 20)
        Me.LabelSearchTitle.TabIndex = 4
        Me.LabelSearchTitle.Text = "Link Luminate Online User to a Raiser's Edge Constituent"
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "redcheck.gif")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "littleOpen.gif")
        Me.ImageList1.Images.SetKeyName(2, "properties.gif")
        Me.ImageList1.Images.SetKeyName(3, "user_profile_updates_32.gif")
        '
        'LabelConstitName
        '
        Me.LabelConstitName.BackColor = System.Drawing.SystemColors.Control
        Me.LabelConstitName.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelConstitName.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelConstitName.Location = New System.Drawing.Point(0, 0)
        Me.LabelConstitName.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelConstitName.Name = "LabelConstitName"
        Me.LabelConstitName.Size = New System.Drawing.Size(515, 23)
        Me.LabelConstitName.TabIndex = 3
        Me.LabelConstitName.Text = "Constituent Name"
        '
        'pnl_Top
        '
        Me.pnl_Top.BackColor = System.Drawing.SystemColors.Control
        Me.pnl_Top.Controls.Add(Me.TabControl2)
        Me.pnl_Top.Controls.Add(Me.TableLayoutPanel1)
        Me.pnl_Top.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_Top.Location = New System.Drawing.Point(0, 0)
        Me.pnl_Top.Name = "pnl_Top"
        Me.pnl_Top.Size = New System.Drawing.Size(635, 373)
        Me.pnl_Top.TabIndex = 7
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPageMain)
        Me.TabControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl2.ImageList = Me.ImageList1
        Me.TabControl2.Location = New System.Drawing.Point(0, 42)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(635, 331)
        Me.TabControl2.TabIndex = 14
        '
        'TabPageMain
        '
        Me.TabPageMain.Controls.Add(Me.TabControl1)
        Me.TabPageMain.ImageIndex = 3
        Me.TabPageMain.Location = New System.Drawing.Point(4, 23)
        Me.TabPageMain.Name = "TabPageMain"
        Me.TabPageMain.Padding = New System.Windows.Forms.Padding(5)
        Me.TabPageMain.Size = New System.Drawing.Size(627, 304)
        Me.TabPageMain.TabIndex = 0
        Me.TabPageMain.Text = "Constituent Information"
        Me.TabPageMain.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageBio)
        Me.TabControl1.Controls.Add(Me.TabPagePrefAddress)
        Me.TabControl1.Controls.Add(Me.TabPageAttributes)
        Me.TabControl1.Controls.Add(Me.TabPagePriBusiness)
        Me.TabControl1.Controls.Add(Me.TabPageSpouse)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.ImageList = Me.ImageList2
        Me.TabControl1.Location = New System.Drawing.Point(5, 5)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(617, 294)
        Me.TabControl1.TabIndex = 4
        '
        'TabPageBio
        '
        Me.TabPageBio.Controls.Add(Me.grd_BioBefore)
        Me.TabPageBio.Controls.Add(Panel3)
        Me.TabPageBio.ImageIndex = 0
        Me.TabPageBio.Location = New System.Drawing.Point(4, 23)
        Me.TabPageBio.Name = "TabPageBio"
        Me.TabPageBio.Size = New System.Drawing.Size(609, 267)
        Me.TabPageBio.TabIndex = 0
        Me.TabPageBio.Text = "Biographical"
        Me.TabPageBio.UseVisualStyleBackColor = True
        '
        'grd_BioBefore
        '
        Me.grd_BioBefore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grd_BioBefore.Enabled = True
        Me.grd_BioBefore.Location = New System.Drawing.Point(0, 24)
        Me.grd_BioBefore.Name = "grd_BioBefore"
        Me.grd_BioBefore.OcxState = CType(resources.GetObject("grd_BioBefore.OcxState"), System.Windows.Forms.AxHost.State)
        Me.grd_BioBefore.Size = New System.Drawing.Size(609, 243)
        Me.grd_BioBefore.TabIndex = 1
        '
        'TabPagePrefAddress
        '
        Me.TabPagePrefAddress.Controls.Add(Me.PanelAddressGridParent)
        Me.TabPagePrefAddress.Controls.Add(Panel1)
        Me.TabPagePrefAddress.ImageIndex = 0
        Me.TabPagePrefAddress.Location = New System.Drawing.Point(4, 23)
        Me.TabPagePrefAddress.Name = "TabPagePrefAddress"
        Me.TabPagePrefAddress.Size = New System.Drawing.Size(609, 267)
        Me.TabPagePrefAddress.TabIndex = 1
        Me.TabPagePrefAddress.Text = "Preferred Address"
        Me.TabPagePrefAddress.UseVisualStyleBackColor = True
        '
        'PanelAddressGridParent
        '
        Me.PanelAddressGridParent.Controls.Add(Me.grd_Address)
        Me.PanelAddressGridParent.Controls.Add(Me.PanelPrimaryAddressOptions)
        Me.PanelAddressGridParent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelAddressGridParent.Location = New System.Drawing.Point(0, 24)
        Me.PanelAddressGridParent.Name = "PanelAddressGridParent"
        Me.PanelAddressGridParent.Size = New System.Drawing.Size(609, 243)
        Me.PanelAddressGridParent.TabIndex = 3
        '
        'grd_Address
        '
        Me.grd_Address.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grd_Address.Enabled = True
        Me.grd_Address.Location = New System.Drawing.Point(0, 0)
        Me.grd_Address.Name = "grd_Address"
        Me.grd_Address.OcxState = CType(resources.GetObject("grd_Address.OcxState"), System.Windows.Forms.AxHost.State)
        Me.grd_Address.Size = New System.Drawing.Size(609, 139)
        Me.grd_Address.TabIndex = 1
        '
        'PanelPrimaryAddressOptions
        '
        Me.PanelPrimaryAddressOptions.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelPrimaryAddressOptions.Controls.Add(Me.PanelPrimAddressShared)
        Me.PanelPrimaryAddressOptions.Controls.Add(Me.ddAddressType)
        Me.PanelPrimaryAddressOptions.Controls.Add(Me.PrevAddrTypeLabel)
        Me.PanelPrimaryAddressOptions.Controls.Add(Me.chk_MakeNewPrimAddr)
        Me.PanelPrimaryAddressOptions.Controls.Add(Me.opt_MakePrefAddr)
        Me.PanelPrimaryAddressOptions.Controls.Add(Me.opt_AddNewAddress)
        Me.PanelPrimaryAddressOptions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelPrimaryAddressOptions.Location = New System.Drawing.Point(0, 139)
        Me.PanelPrimaryAddressOptions.Name = "PanelPrimaryAddressOptions"
        Me.PanelPrimaryAddressOptions.Size = New System.Drawing.Size(609, 104)
        Me.PanelPrimaryAddressOptions.TabIndex = 1
        '
        'PanelPrimAddressShared
        '
        Me.PanelPrimAddressShared.Controls.Add(Me.CheckBoxUpdateSharedPrimAddress)
        Me.PanelPrimAddressShared.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelPrimAddressShared.Location = New System.Drawing.Point(0, 76)
        Me.PanelPrimAddressShared.Name = "PanelPrimAddressShared"
        Me.PanelPrimAddressShared.Size = New System.Drawing.Size(605, 24)
        Me.PanelPrimAddressShared.TabIndex = 7
        '
        'CheckBoxUpdateSharedPrimAddress
        '
        Me.CheckBoxUpdateSharedPrimAddress.Checked = True
        Me.CheckBoxUpdateSharedPrimAddress.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxUpdateSharedPrimAddress.Location = New System.Drawing.Point(4, 4)
        Me.CheckBoxUpdateSharedPrimAddress.Name = "CheckBoxUpdateSharedPrimAddress"
        Me.CheckBoxUpdateSharedPrimAddress.Size = New System.Drawing.Size(416, 16)
        Me.CheckBoxUpdateSharedPrimAddress.TabIndex = 0
        Me.CheckBoxUpdateSharedPrimAddress.Text = "Update Shared Address? This preferred address is currently shared."
        '
        'ddAddressType
        '
        Me.ddAddressType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddAddressType.Enabled = False
        Me.ddAddressType.Location = New System.Drawing.Point(160, 55)
        Me.ddAddressType.Name = "ddAddressType"
        Me.ddAddressType.Size = New System.Drawing.Size(152, 21)
        Me.ddAddressType.TabIndex = 5
        '
        'chk_MakeNewPrimAddr
        '
        Me.chk_MakeNewPrimAddr.Location = New System.Drawing.Point(16, 38)
        Me.chk_MakeNewPrimAddr.Name = "chk_MakeNewPrimAddr"
        Me.chk_MakeNewPrimAddr.Size = New System.Drawing.Size(256, 20)
        Me.chk_MakeNewPrimAddr.TabIndex = 6
        Me.chk_MakeNewPrimAddr.Text = "Make this new address the preferred address"
        '
        'opt_MakePrefAddr
        '
        Me.opt_MakePrefAddr.Checked = True
        Me.opt_MakePrefAddr.Location = New System.Drawing.Point(4, 1)
        Me.opt_MakePrefAddr.Name = "opt_MakePrefAddr"
        Me.opt_MakePrefAddr.Size = New System.Drawing.Size(440, 20)
        Me.opt_MakePrefAddr.TabIndex = 2
        Me.opt_MakePrefAddr.TabStop = True
        Me.opt_MakePrefAddr.Text = "Update the preferred address with the downloaded information"
        Me.opt_MakePrefAddr.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'opt_AddNewAddress
        '
        Me.opt_AddNewAddress.Location = New System.Drawing.Point(4, 20)
        Me.opt_AddNewAddress.Name = "opt_AddNewAddress"
        Me.opt_AddNewAddress.Size = New System.Drawing.Size(440, 16)
        Me.opt_AddNewAddress.TabIndex = 0
        Me.opt_AddNewAddress.Text = "Add the downloaded information as a new address for this constituent"
        '
        'TabPageAttributes
        '
        Me.TabPageAttributes.Controls.Add(Me.grd_Attributes)
        Me.TabPageAttributes.Controls.Add(Panel7)
        Me.TabPageAttributes.ImageIndex = 0
        Me.TabPageAttributes.Location = New System.Drawing.Point(4, 23)
        Me.TabPageAttributes.Name = "TabPageAttributes"
        Me.TabPageAttributes.Size = New System.Drawing.Size(609, 267)
        Me.TabPageAttributes.TabIndex = 2
        Me.TabPageAttributes.Text = "Constituent Attributes"
        Me.TabPageAttributes.UseVisualStyleBackColor = True
        '
        'grd_Attributes
        '
        Me.grd_Attributes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grd_Attributes.Enabled = True
        Me.grd_Attributes.Location = New System.Drawing.Point(0, 24)
        Me.grd_Attributes.Name = "grd_Attributes"
        Me.grd_Attributes.OcxState = CType(resources.GetObject("grd_Attributes.OcxState"), System.Windows.Forms.AxHost.State)
        Me.grd_Attributes.Size = New System.Drawing.Size(609, 243)
        Me.grd_Attributes.TabIndex = 0
        '
        'TabPagePriBusiness
        '
        Me.TabPagePriBusiness.Controls.Add(Me.grd_PrimBus)
        Me.TabPagePriBusiness.Controls.Add(Panel5)
        Me.TabPagePriBusiness.Controls.Add(Me.PanelPrimaryBusinessOptions)
        Me.TabPagePriBusiness.ImageIndex = 0
        Me.TabPagePriBusiness.Location = New System.Drawing.Point(4, 23)
        Me.TabPagePriBusiness.Name = "TabPagePriBusiness"
        Me.TabPagePriBusiness.Size = New System.Drawing.Size(609, 267)
        Me.TabPagePriBusiness.TabIndex = 1
        Me.TabPagePriBusiness.Text = "Primary Business"
        Me.TabPagePriBusiness.UseVisualStyleBackColor = True
        '
        'grd_PrimBus
        '
        Me.grd_PrimBus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grd_PrimBus.Enabled = True
        Me.grd_PrimBus.Location = New System.Drawing.Point(0, 24)
        Me.grd_PrimBus.Name = "grd_PrimBus"
        Me.grd_PrimBus.OcxState = CType(resources.GetObject("grd_PrimBus.OcxState"), System.Windows.Forms.AxHost.State)
        Me.grd_PrimBus.Size = New System.Drawing.Size(609, 159)
        Me.grd_PrimBus.TabIndex = 1
        '
        'PanelPrimaryBusinessOptions
        '
        Me.PanelPrimaryBusinessOptions.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelPrimaryBusinessOptions.Controls.Add(Me.chk_PrimBus_UpdateName)
        Me.PanelPrimaryBusinessOptions.Controls.Add(Me.chk_MakeNewPrimBus)
        Me.PanelPrimaryBusinessOptions.Controls.Add(Me.opt_MakePrimBus)
        Me.PanelPrimaryBusinessOptions.Controls.Add(Me.opt_AddNewPrimBus)
        Me.PanelPrimaryBusinessOptions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelPrimaryBusinessOptions.Location = New System.Drawing.Point(0, 183)
        Me.PanelPrimaryBusinessOptions.Name = "PanelPrimaryBusinessOptions"
        Me.PanelPrimaryBusinessOptions.Size = New System.Drawing.Size(609, 84)
        Me.PanelPrimaryBusinessOptions.TabIndex = 1
        '
        'chk_PrimBus_UpdateName
        '
        Me.chk_PrimBus_UpdateName.Enabled = False
        Me.chk_PrimBus_UpdateName.Location = New System.Drawing.Point(42, 22)
        Me.chk_PrimBus_UpdateName.Name = "chk_PrimBus_UpdateName"
        Me.chk_PrimBus_UpdateName.Size = New System.Drawing.Size(225, 18)
        Me.chk_PrimBus_UpdateName.TabIndex = 4
        Me.chk_PrimBus_UpdateName.Text = "Update shared organization name"
        '
        'chk_MakeNewPrimBus
        '
        Me.chk_MakeNewPrimBus.Enabled = False
        Me.chk_MakeNewPrimBus.Location = New System.Drawing.Point(42, 61)
        Me.chk_MakeNewPrimBus.Name = "chk_MakeNewPrimBus"
        Me.chk_MakeNewPrimBus.Size = New System.Drawing.Size(352, 17)
        Me.chk_MakeNewPrimBus.TabIndex = 2
        Me.chk_MakeNewPrimBus.Text = "Make this new organization the primary business"
        '
        'opt_MakePrimBus
        '
        Me.opt_MakePrimBus.Checked = True
        Me.opt_MakePrimBus.Location = New System.Drawing.Point(6, 4)
        Me.opt_MakePrimBus.Name = "opt_MakePrimBus"
        Me.opt_MakePrimBus.Size = New System.Drawing.Size(336, 16)
        Me.opt_MakePrimBus.TabIndex = 1
        Me.opt_MakePrimBus.TabStop = True
        Me.opt_MakePrimBus.Text = "Update the primary business with the downloaded information"
        '
        'opt_AddNewPrimBus
        '
        Me.opt_AddNewPrimBus.Location = New System.Drawing.Point(6, 41)
        Me.opt_AddNewPrimBus.Name = "opt_AddNewPrimBus"
        Me.opt_AddNewPrimBus.Size = New System.Drawing.Size(459, 16)
        Me.opt_AddNewPrimBus.TabIndex = 0
        Me.opt_AddNewPrimBus.Text = "Add the downloaded information as a new organization relationship for this constit" & _
            "uent"
        '
        'TabPageSpouse
        '
        Me.TabPageSpouse.Controls.Add(Me.grd_Spouse)
        Me.TabPageSpouse.Controls.Add(Panel6)
        Me.TabPageSpouse.ImageIndex = 0
        Me.TabPageSpouse.Location = New System.Drawing.Point(4, 23)
        Me.TabPageSpouse.Name = "TabPageSpouse"
        Me.TabPageSpouse.Size = New System.Drawing.Size(609, 267)
        Me.TabPageSpouse.TabIndex = 0
        Me.TabPageSpouse.Text = "Spouse"
        Me.TabPageSpouse.UseVisualStyleBackColor = True
        '
        'grd_Spouse
        '
        Me.grd_Spouse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grd_Spouse.Enabled = True
        Me.grd_Spouse.Location = New System.Drawing.Point(0, 24)
        Me.grd_Spouse.Name = "grd_Spouse"
        Me.grd_Spouse.OcxState = CType(resources.GetObject("grd_Spouse.OcxState"), System.Windows.Forms.AxHost.State)
        Me.grd_Spouse.Size = New System.Drawing.Size(609, 243)
        Me.grd_Spouse.TabIndex = 1
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.lblTableLayoutSpacer, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelAutoMatch_Constit, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelConstitName, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lnkViewMatches, 1, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 23.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(635, 42)
        Me.TableLayoutPanel1.TabIndex = 20
        '
        'lblTableLayoutSpacer
        '
        Me.lblTableLayoutSpacer.AutoSize = True
        Me.lblTableLayoutSpacer.Location = New System.Drawing.Point(3, 23)
        Me.lblTableLayoutSpacer.Name = "lblTableLayoutSpacer"
        Me.lblTableLayoutSpacer.Size = New System.Drawing.Size(0, 13)
        Me.lblTableLayoutSpacer.TabIndex = 20
        '
        'LabelAutoMatch_Constit
        '
        Me.LabelAutoMatch_Constit.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LabelAutoMatch_Constit.AutoSize = True
        Me.LabelAutoMatch_Constit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAutoMatch_Constit.ForeColor = System.Drawing.Color.Blue
        Me.LabelAutoMatch_Constit.Location = New System.Drawing.Point(518, 4)
        Me.LabelAutoMatch_Constit.Name = "LabelAutoMatch_Constit"
        Me.LabelAutoMatch_Constit.Size = New System.Drawing.Size(95, 15)
        Me.LabelAutoMatch_Constit.TabIndex = 18
        Me.LabelAutoMatch_Constit.Text = LINKING_AUTOMATCHED
        '
        'lnkViewMatches
        '
        Me.lnkViewMatches.AutoSize = True
        Me.lnkViewMatches.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkViewMatches.Location = New System.Drawing.Point(518, 23)
        Me.lnkViewMatches.Name = "lnkViewMatches"
        Me.lnkViewMatches.Size = New System.Drawing.Size(114, 13)
        Me.lnkViewMatches.TabIndex = 21
        Me.lnkViewMatches.TabStop = True
        Me.lnkViewMatches.Text = "View possible matches"
        '
        'ctrl_TransactionProcessor_Constituent
        '
        Me.Controls.Add(Me.pnl_Top)
        Me.Controls.Add(Me.PanelMatchingParent)
        Me.Name = "ctrl_TransactionProcessor_Constituent"
        Me.Size = New System.Drawing.Size(635, 640)
        Panel6.ResumeLayout(False)
        Panel5.ResumeLayout(False)
        Panel7.ResumeLayout(False)
        Panel1.ResumeLayout(False)
        Panel3.ResumeLayout(False)
        CType(Me.Grid_Matching, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelMatching.ResumeLayout(False)
        Me.PanelMatchingParent.ResumeLayout(False)
        Me.pnl_Top.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPageMain.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageBio.ResumeLayout(False)
        CType(Me.grd_BioBefore, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPagePrefAddress.ResumeLayout(False)
        Me.PanelAddressGridParent.ResumeLayout(False)
        CType(Me.grd_Address, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPrimaryAddressOptions.ResumeLayout(False)
        Me.PanelPrimAddressShared.ResumeLayout(False)
        Me.TabPageAttributes.ResumeLayout(False)
        CType(Me.grd_Attributes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPagePriBusiness.ResumeLayout(False)
        CType(Me.grd_PrimBus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPrimaryBusinessOptions.ResumeLayout(False)
        Me.TabPageSpouse.ResumeLayout(False)
        CType(Me.grd_Spouse, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
