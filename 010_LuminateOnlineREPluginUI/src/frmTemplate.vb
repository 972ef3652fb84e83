' A three-step wizard form that builds and saves a group-level export definition for constituent
' records. Next and Back move between a title page, a phone-type grid and a results page;
' _currentTab (1 to 3) decides what each click does, and HideAndDisplayTabs removes the three
' wizard pages and adds back only the one requested. On the grid step SaveGrid stores the chosen
' phone type for each row in PhoneGroupTableEntries. CreateEqualizationExport then fills the
' export by calling the CreateExport_ helpers in a fixed order; each helper finds its branch of
' the export tree with GetNode before adding fields, and CreateExport_Phones reads the dictionary
' SaveGrid filled. The grid control is released by FreeGrid on every closing path.
Imports Eltelix.PIA.RE7.SuperData7_2
Imports Eltelix.PIA.RE7.RELibB
Imports Eltelix.PIA.RE7.ExportData
Imports System.Windows.Forms
Imports Eltelix.PIA.RE7.BBInterfaces

Public Class frmTemplate
    Private api As Eltelix.PIA.RE7.REAPI.REAPI
    Private _context As IBBSessionContext

    ''' <summary>
    ''' Supplies the code table server that LoadGrid uses to fill the phone type combo cells.
    ''' </summary>
    Private _plugin As Plugin
    ''' <summary>
    ''' Set only by LoadGrid, so going back to the title page and pressing Next again does not add
    ''' the columns and rows a second time.
    ''' </summary>
    Private _isInitialized As Boolean = False
    ''' <summary>
    ''' 1 is the title page, 2 the grid and 3 the results; btnNext_Click and btnBack_Click branch on
    ''' it, and a successful export is the only way it reaches 3.
    ''' </summary>
    Private _currentTab As Integer = 1

    ''' <summary>
    ''' Grid columns are 1-based here, matching the row loops that start at 1 and the use of
    ''' RowCount as the index of the last row.
    ''' </summary>
    Private Const COL_PHONEGROUP As Integer = 1
    Private Const COL_PHONETYPE As Integer = 2

    ''' <summary>
    ''' One grid row is created per entry, in this order, and the row number becomes the key in
    ''' PhoneGroupTableEntries, so "Work Phone" is row 3 and key 3.
    ''' </summary>
    Private _phoneTypes() As String = {"Primary Email", "Secondary Email", "Work Phone", "Mobile Phone", "Home Phone", "Home Fax"}

    ''' <summary>
    ''' Context and plugin are stored before InitializeComponent, and the wizard opens showing only
    ''' the title page.
    ''' </summary>
    Public Sub New(ctx As IBBSessionContext, plugin As Plugin)
        _context = ctx
        _plugin = plugin

        ' This call is required by the designer.
        InitializeComponent()

        HideAndDisplayTabs(tpTemplate)
    End Sub

    Private _tableServer As Eltelix.PIA.RE7.RELibB.CCodeTablesServer
   
    ''' <summary>
    ''' Shows a single wizard page: all three pages are removed first, so calling it with any of
    ''' them leaves just that one in TabControl2.
    ''' </summary>
    Private Sub HideAndDisplayTabs(tabPage As TabPage)
        TabControl2.Focus() ' (under Mono removing the page that holds the focus hands it to the tab control while its selection names the removed page)
        TabControl2.TabPages.Remove(tpTemplate)
        TabControl2.TabPages.Remove(tpGrid)
        TabControl2.TabPages.Remove(tpResults)

        TabControl2.TabPages.Add(tabPage)
    End Sub

    ''' <summary>
    ''' Adds the two columns with redraw switched off and turns it back on at the end; btnNext_Click
    ''' calls it once, before LoadGrid, guarded by _isInitialized.
    ''' </summary>
    Private Sub SetupGrid()
        With AxSuperGrid70Ex1
            .SetReDraw = False

            .AddColumn("Phone Group", 150, CType(6, Eltelix.PIA.RE7.LO_SCWrap.sgColTypes), Eltelix.PIA.RE7.LO_SCWrap.colAligns.ColAlignLeft)
            .AddColumn("Phone Type", 150, CType(2, Eltelix.PIA.RE7.LO_SCWrap.sgColTypes), Eltelix.PIA.RE7.LO_SCWrap.colAligns.ColAlignLeft)
            .AllowColumnSizing = True
            .MultiLineTextBox.Locked = True
            .ShowRowSelectors = False
            .SetReDraw = True
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the rows from _phoneTypes, placing the type name in the first column and a combo in
    ''' the second that is filled from the plugin's code table server.
    ''' </summary>
    Private Sub LoadGrid()
        AxSuperGrid70Ex1.Clear()

        With AxSuperGrid70Ex1
            For Each phoneType As String In _phoneTypes
                .AddRow(New Object() {phoneType})
                ' Right after AddRow, RowCount is the index of the row just added, so every cell
                ' call in this loop targets the new row.
                .CellType(.RowCount, COL_PHONETYPE) = CType(9, Eltelix.PIA.RE7.LO_SCWrap.sgColTypes)
                .LoadSuperGridComboCellFromCodeTable(_plugin.CodeTableServer, .RowCount, COL_PHONETYPE, 5014, True, True)
                ' The combo starts blank, so SaveGrid finds zero-length text in any row the user
                ' has not chosen a type for.
                .setText(.RowCount, COL_PHONETYPE, "")
            Next
        End With
        _isInitialized = True
    End Sub

   
    ''' <summary>
    ''' Creates the export, names it from txtExportName, sets its type and short name from static
    ''' table translations, adds the field groups and saves it. On any exception the message is
    ''' shown in red and _currentTab stays at 2. btnNext_Click still switches to the results page,
    ''' and a further Next click runs SaveGrid and this method again.
    ''' </summary>
    Private Sub CreateEqualizationExport()
        Dim oExport As CExport = New CExport
        Try
            With oExport
                .Init(_context)
                .Fields(EEXPORTFields.EXP_NAME) = txtExportName.Text
                .Fields(EEXPORTFields.EXP_TYPE) = CodeTablesServer.StaticTableTranslation(EStaticTableNumbers.TABLE_EXPORT_TYPE, Eltelix.PIA.RE7.ExportData.ExportTypes.TYPE_GROUP_LEVEL)
                .Fields(EEXPORTFields.EXP_SHORTNAME) = CodeTablesServer.StaticTableTranslation(EStaticTableNumbers.TABLE_RECORD_TYPE, ERecordType.CONSTITUENT_INFORMATION)

                Dim oExportSaver As CExport = oExport

                ' Each helper adds to oExport.Group, so the groups appear in the export in this
                ' call order; a helper whose tree node is absent adds nothing and does not raise
                ' an error.
                CreateExport_ConstitInfo(oExport)
                CreateExport_LastGiftInfo(oExport)
                CreateExport_AddSal(oExport)
                CreateExport_PrefAddress(oExport)
                CreateExport_Phones(oExport)
                CreateExport_Aliases(oExport)
                CreateExport_Business(oExport)
                CreateExport_Spouse(oExport)

                .Save()
                .Closedown()

                lblResult.ForeColor = Color.Black
                lblResult.Text = "RELO export template created successfully."
                ' With the template saved, Back is disabled and _currentTab 3 makes the next Next
                ' click close the window.
                btnBack.Enabled = False
                _currentTab = 3
            End With
        Catch ex As Exception
            lblResult.Text = ex.Message
            lblResult.ForeColor = Color.Red
        Finally
            ' Finally runs after both success and failure, so the export object is closed down and
            ' released even when a helper or Save throws.
            If oExport IsNot Nothing Then
                oExport.Closedown()
                oExport = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Adds the constituent name and identity fields from the Individuals node, or nothing when
    ''' that node is not found.
    ''' </summary>
    Private Sub CreateExport_ConstitInfo(oExport As CExport)
        Dim nodeConstit As CExportTreeNode = GetNode(oExport.RootNode, ExportNodeAlias.ExportNode_Individuals)

        If nodeConstit Is Nothing = False Then
            ' The first field is added to the export's top group, and the group holding it is kept
            ' so the remaining fields are added into that same group.
            Dim nodeClassicView As IBBExportGroup = oExport.Group.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 15)).ParentGroup
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 56)) 'Individual Honor
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 11)) 'First Name
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 30)) 'Middle Name
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 22)) 'Last Name
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 23)) 'Individual Suffix
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 34)) 'Title
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 53)) 'My Lookup ID
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 54)) 'Record ID
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 4)) 'Primary Address Line 1
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 112)) '--- Display As  
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 24)) 'Suffix
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 64)) 'Spouse Display As
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 10)) 'Sequence
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 46)) 'Matching Gift Element
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 14)) 'Gender
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 5)) 'Record Type
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 79)) 'Network Shared
            nodeClassicView.AddField(nodeConstit.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 7)) 'Modified Date
            nodeConstit = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Adds a single field from the Gifts node; when the node is missing the export simply has no
    ''' gift field.
    ''' </summary>
    Private Sub CreateExport_LastGiftInfo(oExport As CExport)
        Dim nodeGifts As CExportTreeNode = GetNode(oExport.RootNode, ExportNodeAlias.ExportNode_Gifts)

        If nodeGifts Is Nothing = False Then
            Dim nodeClassicView As IBBExportGroup = oExport.Group.AddField(nodeGifts.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_GIFT_CLASSICVIEW, 33)).ParentGroup 'Date
            nodeGifts = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Adds two address/salutation fields from the same leaf family, both formatted as the
    ''' individual's name. The first uses the display name and the second the address name.
    ''' </summary>
    Private Sub CreateExport_AddSal(oExport As CExport)
        Dim nodeAddrSal As CExportTreeNode = GetNode(oExport.RootNode, ExportNodeAlias.ExportNode_AddrSal)

        If nodeAddrSal Is Nothing = False Then
            Dim ndDisplayName As CGroupField = oExport.Group.AddField(nodeAddrSal.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, AddrSalLeaves.INDIVIDUAL_ADDRSAL, 7000))
            ndDisplayName.FormatOptions.AddrSalIndFormat = AddrSalForInd.INDIVIDUALS_NAME
            ndDisplayName.FormatOptions.IndividualNameIfPresent = IndividualAddrSalToUse.DISPLAY_NAME
            ' Added to the first field's parent group, so both salutation fields sit together.
            Dim ndAddr As CGroupField = ndDisplayName.ParentGroup.AddField(nodeAddrSal.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, AddrSalLeaves.INDIVIDUAL_ADDRSAL, 7031)) 'Individual Address
            ndAddr.FormatOptions.AddrSalIndFormat = AddrSalForInd.INDIVIDUALS_NAME
            ndAddr.FormatOptions.IndividualNameIfPresent = IndividualAddrSalToUse.ADDRESS_NAME
            nodeAddrSal = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Adds one phone group per saved grid row, each filtered to the phone type chosen on that row.
    ''' The loop indexes the dictionary by key from 1 to Count, which matches SaveGrid's keys only
    ''' because it adds rows 1, 2, 3 and so on in order. With all six rows chosen this creates six
    ''' groups.
    ''' </summary>
    Private Sub CreateExport_Phones(oExport As CExport)
        Dim nodePhones As CExportTreeNode = GetNode(oExport.RootNode, ExportNodeAlias.ExportNode_Phones)

        If nodePhones Is Nothing = False Then
            For i As Long = 1 To PhoneGroupTableEntries.Count
                Dim nodeAllPhonesRepeate As IBBExportGroup = oExport.Group.AddField(nodePhones.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_PHONE_ALLPHONESREPEAT, 14)).ParentGroup
                nodeAllPhonesRepeate.AddField(nodePhones.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_PHONE_ALLPHONESREPEAT, 3)) 'Area Code
                nodeAllPhonesRepeate.AddField(nodePhones.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_PHONE_ALLPHONESREPEAT, 2)) 'Number
                ' Limits each group to one number, so every group yields at most the first phone
                ' of its filtered type.
                nodeAllPhonesRepeate.NumberToExport = 1
                nodeAllPhonesRepeate.FilterCollections(ExportFilterTypes.EXPORTFILTER_PHONE_PHONETYPE).Add(PhoneGroupTableEntries(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Needs both the All Addresses node and its Preferred child; if either is missing, no address
    ''' fields are added.
    ''' </summary>
    Private Sub CreateExport_PrefAddress(oExport As CExport)
        Dim nodeAddress As CExportTreeNode = GetNode(oExport.RootNode, ExportNodeAlias.ExportNode_AllAddresses)

        If nodeAddress Is Nothing = False Then
            ' GetNode searches only direct children, so Preferred must sit immediately under All
            ' Addresses.
            Dim nodePreferred As CExportTreeNode = GetNode(nodeAddress, ExportNodeAlias.ExportNode_Preferred)

            If nodePreferred Is Nothing = False Then
                Dim nodeAddressFlds As IBBExportGroup = oExport.Group.AddField(nodePreferred.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, 7)).ParentGroup
                nodeAddressFlds.AddField(nodePreferred.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, CType(0, Short), 7014))
                nodeAddressFlds.AddField(nodePreferred.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, CType(0, Short), 7015))
                nodeAddressFlds.AddField(nodePreferred.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, CType(0, Short), 7016))
                nodeAddressFlds.AddField(nodePreferred.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, 24)) 'Zip
                nodeAddressFlds.AddField(nodePreferred.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, 29)) 'Country
                nodeAddressFlds.AddField(nodePreferred.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, 27)) 'City
                nodeAddressFlds.AddField(nodePreferred.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, 26)) 'TypeCode Value
                nodeAddressFlds.AddField(nodePreferred.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, CType(0, Short), 7034))
                nodeAddressFlds.AddField(nodePreferred.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, 10)) 'Country 
                nodePreferred = Nothing
            End If
            nodeAddress = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Adds one alias field and caps its group at one entry, so a constituent with several aliases
    ''' exports only one.
    ''' </summary>
    Private Sub CreateExport_Aliases(oExport As CExport)
        Dim nodeAliases As CExportTreeNode = GetNode(oExport.RootNode, ExportNodeAlias.ExportNode_Aliases)

        If nodeAliases Is Nothing = False Then
            Dim nodeConstituentName As IBBExportGroup = oExport.Group.AddField(nodeAliases.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_WEBALIAS_WEBALIAS, 3)).ParentGroup
            nodeConstituentName.NumberToExport = 1
            nodeAliases = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Adds business relationship fields, then the parent record's address fields from the
    ''' ParentInfo child node.
    ''' </summary>
    Private Sub CreateExport_Business(oExport As CExport)
        Dim nodeBusiness As CExportTreeNode = GetNode(oExport.RootNode, ExportNodeAlias.ExportNode_Business)

        If nodeBusiness Is Nothing = False Then
            Dim nodeBusinessRelat As IBBExportGroup = oExport.Group.AddField(nodeBusiness.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_BUSREL_BUSINESSDIRECT, 7)).ParentGroup
            nodeBusinessRelat.AddField(nodeBusiness.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_BUSREL_BUSINESSDIRECT, 18)) 'Employment Start Date
            nodeBusinessRelat.AddField(nodeBusiness.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_BUSREL_BUSINESSDIRECT, 19)) 'Employment End Date
            nodeBusinessRelat.AddField(nodeBusiness.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_BUSREL_BUSINESSDIRECT, 58)) 'MG Enterable
            nodeBusinessRelat.AddField(nodeBusiness.Leaves.FindLeaf(734, CType(0, Short), 7079))

            Dim nodeBusinessView As CExportTreeNode = GetNode(nodeBusiness, ExportNodeAlias.ExportNode_ParentInfo)

            If nodeBusinessView Is Nothing = False Then
                ' These address fields are added through the relationship group, not
                ' oExport.Group, so they are nested under the business relationship.
                Dim nodeAddressFlds As IBBExportGroup = nodeBusinessRelat.AddField(nodeBusinessView.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, 7)).ParentGroup
                nodeAddressFlds.AddField(nodeBusinessView.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, CType(0, Short), 7014))
                nodeAddressFlds.AddField(nodeBusinessView.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, CType(0, Short), 7015))
                nodeAddressFlds.AddField(nodeBusinessView.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, CType(0, Short), 7016))
                nodeAddressFlds.AddField(nodeBusinessView.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, 24)) 'Zip
                nodeAddressFlds.AddField(nodeBusinessView.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, 29))
                nodeAddressFlds.AddField(nodeBusinessView.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, 27)) 'City
                nodeAddressFlds.AddField(nodeBusinessView.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_ADDRESS_FULLADDRESS, CType(0, Short), 7034))
                nodeBusinessView = Nothing
            End If
            nodeBusinessRelat = Nothing
            nodeBusiness = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Adds spouse name fields from the SpouseView node under Spouse; both nodes must be present or
    ''' nothing is added.
    ''' </summary>
    Private Sub CreateExport_Spouse(oExport As CExport)
        Dim nodeSpouse As CExportTreeNode = GetNode(oExport.RootNode, ExportNodeAlias.ExportNode_Spouse)

        If nodeSpouse Is Nothing = False Then
            Dim nodeSpouseview As CExportTreeNode = GetNode(nodeSpouse, ExportNodeAlias.ExportNode_SpouseView)

            If nodeSpouseview Is Nothing = False Then
                Dim nodeClassicView As IBBExportGroup = oExport.Group.AddField(nodeSpouseview.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 15)).ParentGroup
                nodeClassicView.AddField(nodeSpouseview.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, CType(0, Short), 7077))
                nodeClassicView.AddField(nodeSpouseview.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 56)) 'Individual Honor
                nodeClassicView.AddField(nodeSpouseview.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 11)) 'First Name
                nodeClassicView.AddField(nodeSpouseview.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 30)) 'Middle Name
                nodeClassicView.AddField(nodeSpouseview.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 22)) 'Last Name
                nodeClassicView.AddField(nodeSpouseview.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 53)) 'My Lookup ID
                nodeClassicView.AddField(nodeSpouseview.Leaves.FindLeaf(UIsToDataStoresDC.UIDATASTORE_IDS_CLASSICVIEW, 112)) '--- Display As  
                nodeSpouseview = Nothing
            End If
            nodeSpouse = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Clears the grid and detaches it from its page, ignoring errors, and disposes it in Finally
    ''' so disposal happens even when Clear or Remove throws.
    ''' </summary>
    Private Sub FreeGrid()
        Try
            AxSuperGrid70Ex1.Clear()
            If tpGrid IsNot Nothing Then tpGrid.Controls.Remove(AxSuperGrid70Ex1)
        Catch ex As Exception
            'just get it freed do not care about errors
        Finally
            AxSuperGrid70Ex1.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Frees the grid before closing; Close also raises FormClosing, which runs FreeGrid again.
    ''' </summary>
    Private Sub CloseExportWindow()
        FreeGrid()
        Close()
    End Sub

    ''' <summary>
    ''' Covers closes that do not go through CloseExportWindow, such as the window's own close box.
    ''' </summary>
    Private Sub frmTemplate_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        FreeGrid()
    End Sub

    Private _phoneGroupTableEntries As Dictionary(Of Integer, String)
    ''' <summary>
    ''' Creates and initialises the code tables server on first read and reuses it afterwards;
    ''' CreateEqualizationExport uses it to translate the export and record type values.
    ''' </summary>
    Private ReadOnly Property CodeTablesServer As Eltelix.PIA.RE7.RELibB.CCodeTablesServer
        Get
            If reLibB Is Nothing Then
                reLibB = New Eltelix.PIA.RE7.RELibB.CCodeTablesServerClass
                reLibB.Init(_context)
            End If
            Return reLibB
        End Get
    End Property
    ''' <summary>
    ''' Reading after it has been set to Nothing yields a new empty dictionary, which lets SaveGrid
    ''' reset it by assignment and then add to it straight away.
    ''' </summary>
    Private Property PhoneGroupTableEntries() As Dictionary(Of Integer, String)
        Get
            If _phoneGroupTableEntries Is Nothing Then
                _phoneGroupTableEntries = New Dictionary(Of Integer, String)
            End If
            Return _phoneGroupTableEntries
        End Get
        Set(value As Dictionary(Of Integer, String))
            _phoneGroupTableEntries = value
        End Set
    End Property

    Private reLibB As Eltelix.PIA.RE7.RELibB.CCodeTablesServer
    ''' <summary>
    ''' Walks the grid rows and stops at the first row with no phone type, showing that row's name,
    ''' focusing the grid and returning False. Otherwise it stores one entry per row. For example,
    ''' if "Work Phone" is left blank, rows 1 and 2 are stored, the message reads "Required Field
    ''' Missing: Work Phone" and no export is created.
    ''' </summary>
    Private Function SaveGrid() As Boolean
        'Save grid contents
        Dim isSaved As Boolean = True
        ' Starts from an empty dictionary on every save attempt, so entries from an earlier
        ' attempt do not carry over.
        PhoneGroupTableEntries = Nothing

        For Row As Integer = 1 To AxSuperGrid70Ex1.RowCount
            Dim LenOfTextInGrid As Integer = Len(AxSuperGrid70Ex1.getText(Row, COL_PHONETYPE))

            If LenOfTextInGrid.Equals(0) Then ' if the length is 0 then alert   
                MsgBox("Required Field Missing: " & AxSuperGrid70Ex1.getText(Row, 1))
                AxSuperGrid70Ex1.Focus()
                isSaved = False
                Exit For
            Else
                ' Stores the selected combo item's data value rather than its visible text;
                ' CreateExport_Phones adds it as the phone type filter.
                PhoneGroupTableEntries.Add(Row, AxSuperGrid70Ex1.ComboItemData(Row, COL_PHONETYPE))
            End If
        Next

        Return isSaved
    End Function

    ''' <summary>
    ''' Returns the first direct child of oParent whose Alias matches. When none matches it returns
    ''' Nothing.
    ''' </summary>
    Private Function GetNode(ByVal oParent As CExportTreeNode, lAlias As ExportNodeAlias) As CExportTreeNode
        ' Reads oParent.Nodes directly, so the parent must not be Nothing; callers pass either
        ' RootNode or a node they have already checked.
        Dim oFoundNode As CExportTreeNode = Nothing

        For Each oNode In oParent.Nodes
            If oNode.Alias = lAlias Then
                oFoundNode = oNode
                Exit For
            End If
        Next

        Return oFoundNode
    End Function

    ''' <summary>
    ''' Re-enables Back on each click and resets the button caption, then acts on the page currently
    ''' shown.
    ''' </summary>
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        btnBack.Enabled = True
        btnNext.Text = "Next >"
        Cursor.Current = Cursors.WaitCursor

        Select Case _currentTab
            Case 1 'Title screen was displayed - verify all fields filled out
                ' The grid is built only on the first pass, so choices made on the grid survive a
                ' trip back to the title page.
                If _isInitialized = False Then
                    _tableServer = New CCodeTablesServerClass
                    _tableServer.Init(_context)

                    SetupGrid()
                    LoadGrid()
                End If
                HideAndDisplayTabs(tpGrid)
                _currentTab = 2
            Case 2 'Grid input screen is showing - verify all fields filled out
                ' The export is attempted only when every row has a phone type; otherwise the
                ' wizard stays on the grid page.
                If SaveGrid() = True Then
                    CreateEqualizationExport()
                    HideAndDisplayTabs(tpResults)
                    btnNext.Text = "Finished"
                End If
            Case 3  'Results are displayed - close window
                btnNext.Text = "Finished"
                btnNext.Enabled = False
                CloseExportWindow()
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Steps back one page and resets _currentTab to match, so the next Next click repeats that
    ''' page's action.
    ''' </summary>
    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        btnNext.Text = "Next >"
        Select Case _currentTab
            Case 2 'Grid input screen is showing
                HideAndDisplayTabs(tpTemplate)
                _currentTab = 1
            Case 3 'Results are displayed
                HideAndDisplayTabs(tpGrid)
                _currentTab = 2
        End Select
    End Sub

    ''' <summary>
    ''' Can be used from any page; it frees the grid before closing, as the Finished path does.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        CloseExportWindow()
    End Sub
End Class
