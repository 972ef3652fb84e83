Imports System.ComponentModel
Imports System.Reflection
Imports AxEltelix.PIA.RE7.LO_SCWrap
Imports Eltelix.PIA.RE7.LO_SCWrap
Imports Xunit

Public Class GridTests
    ''' <summary>
    ''' 006's AxGridWrapper on a form, set up and filled as the plug-in's processor grids are, and
    ''' clicked as a user would: the hosted stand-in raises the grid's events through 006's
    ''' multicaster.
    ''' </summary>
    <Fact>
    Public Sub GridOnAFormTakesRowsAndReportsClicks()
        ' BeginInit and EndInit bracket the docking, the OcxState setting and the adding to the
        ' form. The form is then shown so the hosted grid gets laid out, because ClickCell aims at
        ' cell display rectangles, and those are empty for cells that are not on screen.
        Using form As New Form(), grid As New AxGridWrapper()
            CType(grid, ISupportInitialize).BeginInit()
            grid.Dock = DockStyle.Fill
            grid.OcxState = Nothing
            form.Controls.Add(grid)
            CType(grid, ISupportInitialize).EndInit()
            form.Show()

            ' Each handler appends one line per event, so the final assertion checks both which
            ' events fired and the order they fired in.
            Dim events As New List(Of String)
            AddHandler grid.CheckBoxClick, Sub(s, e) events.Add($"check {e.lRow},{e.lCol}={e.sText}")
            AddHandler grid.SelChanged, Sub(s, e) events.Add($"sel {e.lRow}")
            AddHandler grid.DoubleClickEvent, Sub(s, e) events.Add($"double {e.lRow},{e.lCol}")

            ' Redraw is off while the two columns are defined. Each row is an object array holding
            ' the check box value, then the field text.
            grid.SetReDraw = False
            grid.Clear(True)
            grid.AddColumn("Process?", 25, sgColTypes.sgCheck)
            grid.AddColumn("Field", 65, sgColTypes.sgMoveText)
            grid.AdjustLastColumnToFitGrid()
            grid.SetReDraw = True
            For Each row In {New Object() {False, "First name"}, New Object() {True, "Last name"}}
                grid.AddRow(row)
            Next

            ' getText and CellType take the row first, then the column, both counted from 1. So
            ' cell (2,2) is the second row's field name and cell (2,1) is its check box.
            Assert.Equal(2, grid.RowCount)
            Assert.Equal("Last name", grid.getText(2, 2))
            Assert.True(CBool(grid.getText(2, 1)))
            Assert.Equal(sgColTypes.sgCellTypeCheckBox, grid.CellType(1, 1))

            Dim view = CType(CType(grid.GetOcx(), Control).Controls(0), DataGridView)
            ' ClickCell takes the column before the row. The first click selects row 1 and toggles
            ' its box, so sel 1 comes before the check event. The double-click on the already
            ' selected row 2 adds no second sel 2.
            ClickCell(view, 1, 1, 1)
            ClickCell(view, 2, 2, 1)
            ClickCell(view, 2, 2, 2)

            Assert.Equal({"sel 1", "check 1,1=-1", "sel 2", "double 2,2"}, events)
            Assert.True(CBool(grid.getText(1, 1)))
        End Using
    End Sub

    ''' <summary>Clicks (or double-clicks) a cell of the hosted grid, numbered from 1, at its centre.</summary>
    Private Shared Sub ClickCell(view As DataGridView, col As Integer, row As Integer, clicks As Integer)
        ' Display rectangles count from 0, hence the shift. The event point is the rectangle's
        ' centre, found by integer division.
        Dim cell = view.GetCellDisplayRectangle(col - 1, row - 1, False)
        Dim e As New MouseEventArgs(MouseButtons.Left, clicks, cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2, 0)
        ' These handlers are protected, so reflection calls them in order with the same arguments,
        ' whose click count is 1 or 2.
        For Each name In If(clicks = 2, {"OnMouseDown", "OnMouseUp", "OnMouseDoubleClick"}, {"OnMouseDown", "OnMouseUp", "OnMouseClick"})
            GetType(DataGridView).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(view, {e})
        Next
    End Sub
End Class
