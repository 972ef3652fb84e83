' The library example of 004 and 005.
'   mono CoreExample.exe                 shows 005's controls: the options tree switches the pages
'                                        (tree view, dual list, dialogs, export through ctlExport)
'   mono CoreExample.exe --export DIR    004 exports a sample table to CSV, XML and Excel in DIR
Imports System.IO
Imports Eltelix.Core.Export
Imports Eltelix.CoreUI.Controls
Imports Eltelix.CoreUI.Dialogs

Module Program
    ''' <summary>
    ''' Builds a new three-row table on each call, so every export gets its own table. The second
    ''' donor's name holds literal double quotes, which the VB literal writes doubled.
    ''' </summary>
    Function SampleTable() As DataTable
        Dim t As New DataTable("Gifts")
        t.Columns.Add("Donor") : t.Columns.Add("Amount", GetType(Decimal))
        t.Rows.Add("Ann Lee", 25D) : t.Rows.Add("Bob ""B"" Ray", 100D) : t.Rows.Add("Cy Dunn", 7.5D)
        ' Gives the table a parent DataSet named Export, reachable through t.DataSet. A DataTable
        ' can belong to only one DataSet, which is another reason each call builds a new table.
        Dim ds As New DataSet("Export") : ds.Tables.Add(t)
        Return t
    End Function

    ''' <summary>
    ''' A call with exactly two arguments, the first being --export, writes the files and returns
    ''' before any window exists; any other arguments, including none, fall through to the
    ''' interactive form.
    ''' </summary>
    Sub Main(ByVal args() As String)
        If args.Length = 2 AndAlso args(0) = "--export" Then
            For Each fmt In {ExportFormats.CharacterDelimited, ExportFormats.XML, ExportFormats.Excel}
                Dim w As New ExportWriter(fmt)
                ' The TypeOf test guards the CType, which would throw InvalidCastException for the
                ' other implementors.
                If TypeOf w.FormatImplementor Is ExportImplementor_Excel Then CType(w.FormatImplementor, ExportImplementor_Excel).OpenInExcel = False ' nothing opens it here
                With w.FormatImplementor
                    ' No dot is added here, so DefaultExtension must carry its own. If it is
                    ' ".csv" and args(1) is "out", the path is out/gifts.csv.
                    Dim file As String = Path.Combine(args(1), "gifts" & .DefaultExtension)
                    .ExportData(SampleTable(), file)
                    ' NumberOfRecordsExported is read from the same implementor right after its
                    ' ExportData call, so it reports that format's run.
                    Console.WriteLine(file & ": " & .NumberOfRecordsExported & " rows")
                End With
            Next
            Return
        End If
        ' What the SQL-DMO stand-in holds: one server with a login, a database and folders.
        Dim srv As New SQLDMO.SQLServer With {.Name = "127.0.0.1", .Group = "Local"}
        srv.Logins.Add("sa", "example")
        Dim db As New SQLDMO.Database With {.Name = "Gifts", .ID = 5}
        db.FileGroups.Add(New SQLDMO.FileGroup) : db.FileGroups(1).DBFiles.Add(New SQLDMO.DBFile With {.Name = "Gifts_Data", .PhysicalName = "C:\Data\Gifts.mdf"})
        srv.Databases.Add(db)
        srv.Folders.AddRange({"C:\Data", "C:\Backup\Daily", "C:\Backup\Weekly"})
        ' The server is registered before the form is built, so anything that reads
        ' Application.Servers during or after construction finds it.
        SQLDMO.Application.Servers.Add(srv)
        ' Blocks until MainForm closes.
        Application.Run(New MainForm)
    End Sub
End Module

''' <summary>
''' A tree on the left picks a page by node text, and a themed group box on the right hosts every
''' page, with only one shown at a time.
''' </summary>
Class MainForm
    Inherits Form
    Private ReadOnly mTree As New BBTreeView
    Private ReadOnly mPage As New BBGroupBox
    ''' <summary>
    ''' Keys must equal the tree's top-level node texts. Child nodes such as Checked item have no
    ''' entry, so selecting them changes nothing.
    ''' </summary>
    Private ReadOnly mPages As New Dictionary(Of String, Control)

    Sub New()
        Text = "Eltelix.CoreUI example" : Size = New Size(720, 460)
        Dim main As New BBSizeGroup With {.Dock = DockStyle.Fill, .ChildGap = 3}
        Dim nav As New BBGroupBox With {.Dock = DockStyle.Left, .Width = 180, .BackColor = SystemColors.Window}
        nav.UseThemePart = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemePart.OptionsBar
        nav.UseThemeClass = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemeClass.OptionsBar
        ' Copies the navigation panel's theme part and class so both panels use the same theme
        ' settings.
        mPage.UseThemePart = nav.UseThemePart : mPage.UseThemeClass = nav.UseThemeClass
        mPage.Dock = DockStyle.Fill : mPage.BackColor = SystemColors.Window : mPage.DockPadding.All = 8
        With mTree
            .Dock = DockStyle.Fill : .Columns.Caption = "Options" : .Columns.CaptionAlign = StringAlignment.Center
            .FullRowSelect = True : .ShowRootLines = False : .ShowLines = False : .MinItemHeight = 20
            Dim root As New BBTreeView.BBTreeNode
            For Each page In {"Tree view", "Dual list", "Dialogs", "Export", "Browser"}
                Dim n = root.Nodes.Add(page)
                If page = "Tree view" Then
                    For Each s In {"Checked item", "Unchecked item"}
                        ' The check style is set on the node that Add returns, so only the two
                        ' children get check boxes.
                        n.Nodes.Add(s).CheckBoxStyle = BBTreeView.BBTreeNode.BBTreeNodeCheckStyle.Checkbox
                    Next
                    ' FirstNode is Checked item, the first child added in the loop.
                    n.FirstNode.Checked = True
                    n.ExpandState = BBTreeView.BBTreeNode.BBTreeNodeExpandState.expanded
                End If
            Next
            root.ExpandState = BBTreeView.BBTreeNode.BBTreeNodeExpandState.expanded
            .RootNode = root
            ' Every selection, including the child nodes, passes only its text. ShowPage ignores
            ' names it has no page for.
            AddHandler .AfterSelect, Sub(s, e) ShowPage(e.Node.Text)
        End With
        nav.Controls.Add(mTree)
        mPages("Tree view") = New Label With {.Text = "Select, expand and check nodes in the tree on the left.", .Dock = DockStyle.Fill}
        Dim dual As New BBDualList With {.Dock = DockStyle.Fill}
        For Each s In {"Appeal", "Fund", "Campaign", "Event"}
            dual.LeftList.RootNode.Nodes.Add(s)
        Next
        mPages("Dual list") = dual
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
        ' Call is needed to invoke ShowDialog on a New expression as a statement.
        AddButton(buttons, "Name dialog...", Sub() Call New BBNameDialog With {.FormTitle = "Name", .EntityName = "New list"}.ShowDialog(Me))
        AddButton(buttons, "SQL server and database...", Sub() Call New MSSQL.SQLServerCombo With {.ServerName = "127.0.0.1"}.ShowDialog(Me))
        AddButton(buttons, "SQL server login...", Sub() Call New MSSQL.SQLServerLoginCombo().ShowDialog(Me))
        AddButton(buttons, "Server folders...", Sub()
                                                     Dim svr As New SQLDMO.SQLServerClass With {.LoginSecure = True}
                                                     ' The connection is made on each click, inside the
                                                     ' handler, so a failed Connect surfaces only when
                                                     ' this button is pressed.
                                                     svr.Connect("127.0.0.1")
                                                     Call New SQLFolderBrowser With {.SQLServer = svr}.ShowDialog(Me)
                                                 End Sub)
        AddButton(buttons, "Report viewer...", Sub() Call New Eltelix.CoreUI.CrystalViewer.frm_CrystalViewer With {.ReportFile = "Gifts.rpt"}.ShowDialog(Me))
        mPages("Dialogs") = buttons
        Dim htm As String = Path.Combine(Path.GetTempPath(), "coreexample.htm")
        ' Rewrites the same temp file each time the form is built, overwriting earlier content.
        File.WriteAllText(htm, "<html><head><title>Example page</title></head><body>This page is shown by the browser stand-in.</body></html>")
        Dim browser As New BBBrowser With {.Dock = DockStyle.Fill}
        browser.Navigate2(New Uri(htm).AbsoluteUri)
        mPages("Browser") = browser
        ' GetTempPath ends with a separator, which is trimmed off, for example "/tmp/" becomes
        ' "/tmp".
        Dim tempPath As String = Path.GetTempPath().TrimEnd("/"c, "\"c)
        Dim export As New Eltelix.CoreUI.Export.ctlExport With {.Dock = DockStyle.Top, .PathName = tempPath, .FileName = "gifts", .Separator = ",", .CreateHeader = True}
        ' Fills the control's format list before any export, since the Export button reads
        ' SelectedExportFormat.
        export.LoadExportFormats()
        Dim pnl As New Panel With {.Dock = DockStyle.Fill}
        AddButton(pnl, "Export", Sub()
                                     Try
                                         ' A failed check shows the message and leaves the handler
                                         ' before ExportData runs.
                                         export.ValidateFileName()
                                     Catch ex As Exception
                                         MsgBox(ex.Message & vbCrLf & ex.InnerException.Message, MsgBoxStyle.Exclamation)
                                         Return
                                     End Try
                                     export.SelectedExportFormat.FormatImplementor.ExportData(SampleTable(), export.FileNameandPath)
                                     MessageBox.Show(Me, "Wrote " & export.FileNameandPath)
                                 End Sub)
        pnl.Controls.Add(export)
        mPages("Export") = pnl
        ' Every page starts hidden inside mPage, and ShowPage later makes exactly one visible.
        For Each c In mPages.Values
            c.Visible = False : mPage.Controls.Add(c)
        Next
        main.Controls.Add(mPage) : main.Controls.Add(nav)
        Controls.Add(main)
        ' Runs last, so every mPages entry already exists by the time a selection can reach
        ' ShowPage.
        mTree.SelectedNode = mTree.RootNode.FirstNode
    End Sub

    ''' <summary>
    ''' Buttons in a FlowLayoutPanel stay undocked so the panel arranges them. Any other parent gets
    ''' them docked to its bottom.
    ''' </summary>
    Private Sub AddButton(ByVal parent As Control, ByVal text As String, ByVal click As Action)
        Dim b As New Button With {.Text = text, .AutoSize = True, .Dock = If(TypeOf parent Is FlowLayoutPanel, DockStyle.None, DockStyle.Bottom)}
        ' Wraps the parameterless action so it fits the Click event, which ignores sender and
        ' arguments.
        AddHandler b.Click, Sub() click()
        parent.Controls.Add(b)
    End Sub

    Private Sub ShowPage(ByVal name As String)
        ' An unknown name leaves the current page and caption as they were.
        If Not mPages.ContainsKey(name) Then Return
        For Each c In mPages.Values
            c.Visible = (c Is mPages(name))
        Next
        ' The group box caption shows the selected page's name.
        mPage.Text = name
    End Sub
End Class
