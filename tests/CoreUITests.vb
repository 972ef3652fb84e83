Imports System.IO
Imports System.Windows.Forms
Imports Eltelix.Core.BBCommands
Imports Eltelix.CoreUI.BBComHandlers
Imports Eltelix.CoreUI.Controls
Imports Xunit
Imports Node = Eltelix.CoreUI.Controls.BBTreeView.BBTreeNode

''' <summary>
''' Each test builds its controls in code and checks them through public members. Non-public
''' buttons, tree views and Windows Forms methods that only the framework calls are reached through
''' reflection.
''' </summary>
Public Class CoreUITests
    <Fact>
    Public Sub TreeViewAddsExpandsSelectsAndChecks()
        Dim tv As New BBTreeView With {.Size = New Drawing.Size(200, 100)}
        Dim root As New Node
        Dim parent = root.Nodes.Add("Parent")
        Dim child = parent.Nodes.Add("Child")
        root.ExpandState = Node.BBTreeNodeExpandState.expanded
        tv.RootNode = root
        Dim events As New List(Of String)
        ' Handlers are attached after the root is expanded and assigned, so only the three changes
        ' below are recorded, in the order they happen.
        AddHandler tv.AfterExpand, Sub(s, e) events.Add("expand " & e.Node.Text)
        AddHandler tv.AfterSelect, Sub(s, e) events.Add("select " & e.Node.Text)
        AddHandler tv.AfterCheck, Sub(s, e) events.Add("check " & e.Node.Text)

        ' Expand, select and check run in this order, and the first assertion expects the events
        ' in exactly this sequence.
        parent.ExpandState = Node.BBTreeNodeExpandState.expanded
        tv.SelectedNode = child
        child.CheckBoxStyle = Node.BBTreeNodeCheckStyle.Checkbox
        child.Checked = True

        Assert.Equal({"expand Parent", "select Child", "check Child"}, events)
        Assert.Same(child, tv.SelectedNode)
        Assert.Same(parent, child.Parent)
        Assert.True(child.Checked)
    End Sub

    <Fact>
    Public Sub DualListMovesAllItemsAcrossAndBack()
        Dim dual As New BBDualList
        For Each s In {"Appeal", "Fund", "Event"}
            dual.LeftList.RootNode.Nodes.Add(s)
        Next
        ' Moving everything right empties the left list, and the right list keeps the added order
        ' with "Appeal" first.
        dual.MoveAllRight()
        Assert.Null(dual.LeftList.RootNode.FirstNode)
        Assert.Equal("Appeal", dual.RightList.RootNode.FirstNode.Text)
        ' Moving back restores all three items in their original order and leaves the right list
        ' empty.
        dual.MoveAllLeft()
        Dim n = dual.LeftList.RootNode.FirstNode
        Assert.Equal({"Appeal", "Fund", "Event"}, {n.Text, n.NextNode.Text, n.NextNode.NextNode.Text})
        Assert.Null(dual.RightList.RootNode.FirstNode)
    End Sub

    <Fact>
    Public Sub ExportControlWritesTheChosenFormat()
        ' A GUID in "N" format (32 hex digits, no hyphens) gives each run its own folder, so runs
        ' never read each other's files.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "coreui" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim table As New DataTable("Gifts")
        table.Columns.Add("Donor") : table.Columns.Add("Amount", GetType(Decimal))
        table.Rows.Add("Ann Lee", 25D) : table.Rows.Add("Bob Ray", 7.5D)
        ' The file name has no extension; the separator ";" and CreateHeader produce the header
        ' line and the semicolon-separated rows checked below.
        Dim ctl As New Eltelix.CoreUI.Export.ctlExport With {.PathName = dir, .FileName = "gifts", .Separator = ";", .CreateHeader = True}
        ' Formats are loaded before ValidateFileName, which yields a path of "gifts.csv" in the
        ' folder, as the first assertion checks.
        ctl.LoadExportFormats()
        ctl.ValidateFileName()

        ctl.SelectedExportFormat.FormatImplementor.ExportData(table, ctl.FileNameandPath)

        Assert.Equal(Path.Combine(dir, "gifts.csv"), ctl.FileNameandPath)
        ' Decimals are written without padding: 25D becomes "25" and 7.5D becomes "7.5".
        Assert.Equal({"Donor;Amount", "Ann Lee;25", "Bob Ray;7.5"}, File.ReadAllLines(ctl.FileNameandPath))
    End Sub

    <Fact>
    Public Sub ServerFolderPickerGivesTheServersPath()
        Dim svr As New SQLDMO.SQLServer With {.Name = "FolderSrv"}
        svr.Folders.AddRange({"C:\Backup\Daily", "C:\Backup\Weekly"})
        Dim browse As New SQLDirBrowse With {.SQLServer = svr, .Path = "C:\Backup\Weekly"}
        Dim picked As New List(Of String)
        ' Three events are expected: the first refresh selects Weekly, the manual selection picks
        ' Daily, and the second refresh selects Daily again. Each reports drive "C:\".
        AddHandler browse.PathSelected, Sub(s, e) picked.Add(e.Drive & " " & e.Path)
        Using f As New Form
            f.Controls.Add(browse)
            f.Show()
            browse.RefreshList()
            ' The browser's tree view is exposed only through its non-public tvBrowse property.
            Dim tree = CType(GetType(SQLDirBrowse).GetProperty("tvBrowse", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(browse), TreeView)

            ' Folders appear in the order they were added, so the node before Weekly is Daily.
            tree.SelectedNode = tree.SelectedNode.PrevNode
            ' A refresh finds the selected folder again.
            browse.RefreshList()
        End Using

        Assert.Equal({"C:\ C:\Backup\Weekly", "C:\ C:\Backup\Daily", "C:\ C:\Backup\Daily"}, picked)
        Assert.Equal("C:\Backup\Daily", browse.Path)
    End Sub

    <Fact>
    Public Sub CachedBackgroundFollowsImageOpacityAndGradient()
        ' The red bitmap has the control's 40x20 size, so Stretch draws it onto the whole client
        ' area.
        Dim image As New Drawing.Bitmap(40, 20)
        Using g = Drawing.Graphics.FromImage(image)
            g.Clear(Drawing.Color.Red)
        End Using
        Using ctl As New BBTranslucentControlBase With {.Size = New Drawing.Size(40, 20), .BackColor = Drawing.Color.White, .BackgroundImage = image, .BackgroundImageAlignment = BBTranslucentControlBase.EImageAlignment.Stretch, .CacheBGBrush = True}
            ' Each call renders the background into a new bitmap. Reads after a property change
            ' therefore show whether the cached brush followed that change.
            Dim pixel = Function(x As Integer, y As Integer)
                            Using bmp As New Drawing.Bitmap(40, 20), g = Drawing.Graphics.FromImage(bmp)
                                ctl.FillWithbackground(g, ctl.RectangleToScreen(ctl.ClientRectangle))
                                Return bmp.GetPixel(x, y)
                            End Using
                        End Function
            ' At full opacity the top-right pixel is pure image red.
            Assert.Equal(Drawing.Color.Red.ToArgb(), pixel(39, 0).ToArgb())
            ctl.BackgroundImageOpacity = 128
            ' Opacity 128 of 255 blends the red image about halfway into the white back colour.
            ' Green is 0 in red and 255 in white, so it lands near 128, inside 100 to 160.
            Assert.InRange(pixel(39, 0).G, 100, 160)
            ' The gradient is drawn over the image, from clear at the start edge to the end colour.
            ctl.GradientEndColor = Drawing.Color.Blue
            ' With the starting gradient mode, x = 39 is the end edge, so the blue end colour
            ' covers the red there.
            Assert.True(pixel(39, 0).B > 200 AndAlso pixel(39, 0).R < 100)
            ctl.GradientMode = Drawing.Drawing2D.LinearGradientMode.Vertical
            ' In vertical mode y = 0 is the clear start edge, so the red image shows through again
            ' at the same pixel.
            Assert.True(pixel(39, 0).R > 200)
        End Using
    End Sub

    <Fact>
    Public Sub FindInAllDirectionsWrapsToTheFirstNode()
        Dim tv As New BBTreeView
        For Each s In {"Ann Lee", "Bob Ray", "Cy Dunn"}
            tv.Nodes.Add(s)
        Next
        ' Starting on the last node means the search must wrap past the end to reach the first
        ' node.
        tv.SelectedNode = tv.RootNode.LastNode

        Assert.True(New Eltelix.CoreUI.Dialogs.TreeviewSearch(tv) With {.FindWhat = "Ann Lee"}.Find(True))
        Assert.Equal("Ann Lee", tv.SelectedNode.Text)
    End Sub

    <Fact>
    Public Sub ScheduleWizardStopsAtItsLastPageAndFinishes()
        Using wizard As New Eltelix.CoreUI.Wizards.ScheduleForm With {.ButtonStyle = Eltelix.CoreUI.Dialogs.BBDialog.BBDialogButtons.BackNextFinishCancel}
            wizard.Show()
            ' The dialog's buttons are non-public properties declared on BBDialog, so they are
            ' looked up on that type and read from the wizard.
            Dim button = Function(name As String) CType(GetType(Eltelix.CoreUI.Dialogs.BBDialog).GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(wizard), Button)
            ' Eight clicks is an upper bound. Next is clicked only while enabled, so once the last
            ' page disables it the remaining iterations do nothing.
            For i = 1 To 8
                If button("NextBtn").Enabled Then button("NextBtn").PerformClick()
            Next
            Assert.Equal("FinishPanel", wizard.SelectedPanel().Name)

            button("FinishBtn").PerformClick()

            Assert.True(wizard.Finished)
        End Using
    End Sub

    Private Class ProcessClient
        Implements Eltelix.CoreUI.ProcessForm.IBBProcessClient
        ''' <summary>
        ''' Set inside StartProcessing. Single throws unless exactly one processing form is open, so
        ''' the flag records whether that form was visible when the work began.
        ''' </summary>
        Public RanOnShownForm As Boolean
        Public Sub StartProcessing() Implements Eltelix.CoreUI.ProcessForm.IBBProcessClient.StartProcessing
            RanOnShownForm = Application.OpenForms.OfType(Of Eltelix.CoreUI.ProcessForm.frm_Processing)().Single().Visible
        End Sub
    End Class

    <Fact>
    Public Sub ProcessingFormRunsTheClientAndCloses()
        Dim client As New ProcessClient
        ' The timer ticks on the UI thread every 300 ms while Process runs the form's message
        ' loop.
        Using activator As New Timer With {.Interval = 300, .Enabled = True}
            ' The form starts the work when activated, which Xvfb (no window manager) never does.
            AddHandler activator.Tick,
                Sub()
                    Dim shown = Application.OpenForms.OfType(Of Eltelix.CoreUI.ProcessForm.frm_Processing)().SingleOrDefault()
                    ' Ticks before the form exists or becomes visible return early, and the next
                    ' tick tries again.
                    If shown Is Nothing OrElse Not shown.Visible Then Return
                    ' The timer is stopped before activating, so OnActivated is invoked only once.
                    activator.Stop()
                    ' Calling Form.OnActivated directly raises Activated, which starts the
                    ' client's work.
                    GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(shown, {EventArgs.Empty})
                End Sub
            ' Process returns only after the form closes, which is why no processing form remains
            ' open afterwards.
            Assert.True(Eltelix.CoreUI.ProcessForm.frm_Processing.Process("Processing", "Working...", client))
        End Using
        Assert.True(client.RanOnShownForm)
        Assert.Empty(Application.OpenForms.OfType(Of Eltelix.CoreUI.ProcessForm.frm_Processing)())
    End Sub
    ''' <summary>Opens a command menu as Windows Forms does before it shows one; returns the item texts.</summary>
    Private Shared Function Popup(menu As ContextMenu) As String()
        ' OnPopup is where a ContextMenu fills its items, so MenuItems is populated only after
        ' this call.
        GetType(ContextMenu).GetMethod("OnPopup", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(menu, {EventArgs.Empty})
        Return menu.MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text).ToArray()
    End Function

    <Fact>
    Public Sub ToolbarAndContextMenuRunTheProvidersCommands()
        Dim prov As New BBCommandProvider("")
        Dim clicks As New List(Of String)
        With prov.Category("TOOLBAR")
            .CreateCommand("NEW", "New gift", "EDIT", Sub() clicks.Add("new"))
            .CreateCommand("SAVE", "Save", "EDIT", Sub() clicks.Add("save"))
            ' This command sits in a different group ("DANGER"), so a separator precedes it. The
            ' False argument leaves it disabled, as the fourth button's assertion shows.
            .CreateCommand("DELETE", "Delete", "DANGER", False, Sub() clicks.Add("delete"))
        End With
        Dim bar As New BBComToolbar(prov, "TOOLBAR", True)
        bar.ForceRebuild()
        Dim buttons = bar.Buttons.Cast(Of BBComTBItem)().ToArray()
        ' Separator buttons carry no command and are shown as "-".
        Assert.Equal({"New gift", "Save", "-", "Delete"}, buttons.Select(Function(b) If(b.BBCommand Is Nothing, "-", b.Text)))
        Assert.False(buttons(3).Enabled)
        ' Save runs through the toolbar before New runs through the menu, so the clicks are
        ' recorded as "save" then "new".
        buttons(1).BBCommand.InvokeClick()

        Dim menu As New BBComContextMenu(prov, "TOOLBAR")
        ' A context menu built from the same category gets the same layout and separator.
        Assert.Equal({"New gift", "Save", "-", "Delete"}, Popup(menu))
        menu.MenuItems(0).PerformClick()
        Assert.Equal({"save", "new"}, clicks)
    End Sub

    <Fact>
    Public Sub TabBarMeasuresItsTabsAndSelectsTheOneClicked()
        Using f As New Form
            Dim bar As New BBTabBar With {.Dock = DockStyle.Top}
            For Each s In {"Gifts", "Events"}
                bar.AddTab(s)
            Next
            f.Controls.Add(bar)
            f.Show()
            ' The tab rectangles are measured only after the form is shown; a width over 12 shows
            ' the text was measured.
            Dim r = bar.Item(1).Rect()
            Assert.True(r.Width > 12)
            ' Hit-testing at the centre of the second tab's rectangle selects that tab.
            bar.SetActiveTab(bar.HitTest(New Drawing.Point(r.X + r.Width \ 2, r.Y + r.Height \ 2)))
            Assert.Equal("Events", bar.SelectedItem.Value)
        End Using
    End Sub

    <Fact>
    Public Sub ColumnHeaderMenuShowsAndHidesColumns()
        Dim tv As New BBTreeView
        For Each c In {"Name", "Amount", "Fund"}
            tv.Columns.Add(c)
        Next
        Dim cols = tv.Columns.ColumnsMenuProvider
        Dim menu As New BBComContextMenu(cols, cols.ColumnsCategoryName)
        ' The menu lists every column, then a separator and two fixed items.
        Assert.Equal({"Name", "Amount", "Fund", "-", "Reset to defaults", "More options..."}, Popup(menu))
        ' Visible columns appear checked.
        Assert.True(menu.MenuItems(1).Checked)
        ' Clicking a column's item hides the visible column.
        menu.MenuItems(1).PerformClick()
        Assert.False(tv.Columns.Item(1).Visible)
    End Sub
End Class
