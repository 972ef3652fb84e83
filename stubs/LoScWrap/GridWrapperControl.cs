// Stand-in for the host's grid ActiveX control (LO_SCWrap.GridWrapper, coclass GridWrapperClass),
// which cannot run here: a managed Windows Forms grid over DataGridView with the members the
// plug-in calls, raising the control's events through __GridWrapper_Event. Rows and columns are
// numbered from 1; a check box cell reads "-1" when ticked and "0" when not.
namespace LoScWrap
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Drawing;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using Eltelix.PIA.RE7.LO_SCWrap;

    [ProgId("LO_SCWrap.GridWrapper"), ComVisible(true), ClassInterface(ClassInterfaceType.None)]
    public class GridWrapperControl : UserControl, GridWrapper, GridWrapper___v0
    {
        /// <summary>Type, lock and combo item data of a cell, or the defaults of a column.</summary>
        private sealed class CellState
        {
            public sgColTypes Type;
            public lockStatuses Lock;
            public readonly List<object> ItemData = new List<object>();
        }

        private static readonly DataGridViewContentAlignment[] alignments = {
            DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleRight,
            DataGridViewContentAlignment.TopLeft, DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.TopRight,
            DataGridViewContentAlignment.BottomLeft, DataGridViewContentAlignment.BottomCenter, DataGridViewContentAlignment.BottomRight };

        private readonly DataGridView grid = new DataGridView {
            Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, AllowUserToResizeRows = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect, MultiSelect = false, RowHeadersWidth = 24,
            EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2, BackgroundColor = SystemColors.Window };
        private readonly TextBoxObject multiLineTextBox = new TextBoxObject(new TextBox { Multiline = true });
        private bool redraw = true;
        private int previousRow, previousCol;
        private Control editingControl;

        public GridWrapperControl()
        {
            Controls.Add(grid);
            grid.CellMouseClick += (s, e) =>
            {
                if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
                OnCurrentCellMoved();
                OnCellClicked(e.RowIndex + 1, e.ColumnIndex + 1);
            };
            grid.CellMouseDoubleClick += (s, e) => { if (e.RowIndex >= 0 && e.ColumnIndex >= 0) DoubleClick?.Invoke(e.RowIndex + 1, e.ColumnIndex + 1); };
            grid.CellEnter += (s, e) => CellGotFocus?.Invoke(e.RowIndex + 1, e.ColumnIndex + 1, CellText(grid[e.ColumnIndex, e.RowIndex]));
            grid.CellValidating += OnCellValidating;
            grid.CellBeginEdit += (s, e) => e.Cancel = !Editable(grid[e.ColumnIndex, e.RowIndex]);
            grid.ColumnHeaderMouseClick += (s, e) => OnHeaderClicked(e.ColumnIndex + 1);
            grid.RowHeaderMouseClick += (s, e) => RowSelectorClick?.Invoke(e.RowIndex + 1);
            grid.CellMouseEnter += (s, e) => { if (e.RowIndex >= 0 && e.ColumnIndex >= 0) MouseEnter?.Invoke(e.RowIndex + 1, e.ColumnIndex + 1); };
            grid.CellMouseLeave += (s, e) => { if (e.RowIndex >= 0 && e.ColumnIndex >= 0) MouseExit?.Invoke(e.RowIndex + 1, e.ColumnIndex + 1); };
            grid.KeyDown += (s, e) => e.Handled = RaiseKey(KeyDown, e);
            grid.KeyUp += (s, e) =>
            {
                OnCurrentCellMoved();
                e.Handled = RaiseKey(KeyUp, e);
            };
            grid.MouseDown += (s, e) => RaiseMouse(MouseDown, e);
            grid.MouseUp += (s, e) => RaiseMouse(MouseUp, e);
            grid.EditingControlShowing += OnEditingControlShowing;
            grid.DataError += (s, e) => e.ThrowException = false;
        }

        public new event __GridWrapper_ClickEventHandler Click;
        public new event __GridWrapper_DoubleClickEventHandler DoubleClick;
        public new event __GridWrapper_KeyDownEventHandler KeyDown;
        public new event __GridWrapper_KeyUpEventHandler KeyUp;
        public new event __GridWrapper_MouseDownEventHandler MouseDown;
        public new event __GridWrapper_MouseEnterEventHandler MouseEnter;
        public new event __GridWrapper_MouseUpEventHandler MouseUp;
        public event __GridWrapper_AfterDeletionEventHandler AfterDeletion;
        public event __GridWrapper_AfterSortEventHandler AfterSort;
        public event __GridWrapper_BeforeSortEventHandler BeforeSort;
        public event __GridWrapper_CellClickEventHandler CellClick;
        public event __GridWrapper_CellGotFocusEventHandler CellGotFocus;
        public event __GridWrapper_CellLostFocusEventHandler CellLostFocus;
        public event __GridWrapper_CellSelChangedEventHandler CellSelChanged;
        public event __GridWrapper_CheckBoxClickEventHandler CheckBoxClick;
        public event __GridWrapper_EditKeyDownEventHandler EditKeyDown;
        public event __GridWrapper_EditKeyPressEventHandler EditKeyPress;
        public event __GridWrapper_EditKeyUpEventHandler EditKeyUp;
        public event __GridWrapper_HeaderClickEventHandler HeaderClick;
        public event __GridWrapper_MouseExitEventHandler MouseExit;
        public event __GridWrapper_PreDeleteRowsEventHandler PreDeleteRows;
        public event __GridWrapper_RowSelectorClickEventHandler RowSelectorClick;
        public event __GridWrapper_SelChangedEventHandler SelChanged;
#pragma warning disable CS0067 // The stand-in's cells have no super-edit buttons, so SEButonClick is never raised.
        public event __GridWrapper_SEButonClickEventHandler SEButonClick;
#pragma warning restore CS0067

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            grid.Focus();
        }

        // ---- columns and rows ----

        public void AddColumn(string sHeaderText, int lWidth, sgColTypes colType, colAligns lCellAlign = colAligns.selAlignLeft)
        {
            DataGridViewColumn column = new DataGridViewColumn(NewCell(colType)) {
                HeaderText = sHeaderText, Width = lWidth > 0 ? lWidth : 100, SortMode = DataGridViewColumnSortMode.Programmatic,
                Tag = new CellState { Type = colType } };
            column.DefaultCellStyle.Alignment = alignments[(int)lCellAlign];
            grid.Columns.Add(column);
        }

        public void AddRow(ref object[] Cols)
        {
            // Values past the last column are kept in hidden columns, as the host's grid keeps them.
            for (int i = grid.Columns.Count; i < (Cols?.Length ?? 0); i++)
            {
                AddColumn("", 0, sgColTypes.sgCHARACTER);
                grid.Columns[i].Visible = false;
            }
            DataGridViewRow row = new DataGridViewRow();
            foreach (DataGridViewColumn column in grid.Columns)
            {
                CellState columnState = (CellState)column.Tag;
                DataGridViewCell cell = NewCell(columnState.Type);
                State(cell).Lock = columnState.Lock;
                row.Cells.Add(cell);
            }
            grid.Rows.Add(row);
            for (int i = 0; i < Math.Min(Cols?.Length ?? 0, grid.Columns.Count); i++)
            {
                SetValue(row.Cells[i], Cols[i]);
            }
            foreach (DataGridViewCell cell in row.Cells)
            {
                ShowLock(cell);
            }
        }

        public void Clear(bool bRemoveAllColumns = false)
        {
            grid.Rows.Clear();
            if (bRemoveAllColumns) grid.Columns.Clear();
        }

        public void DeleteRow(int rowNum)
        {
            grid.Rows.RemoveAt(rowNum - 1);
        }

        /// <summary>Asks PreDeleteRows for each selected row, deletes those not cancelled, then reports AfterDeletion.</summary>
        public void deleteSelectedRows()
        {
            int deleted = 0;
            foreach (DataGridViewRow row in grid.SelectedRows.Cast<DataGridViewRow>().OrderByDescending(r => r.Index).ToList())
            {
                bool cancel = false;
                PreDeleteRows?.Invoke(row.Index + 1, ref cancel);
                if (!cancel)
                {
                    grid.Rows.Remove(row);
                    deleted++;
                }
            }
            AfterDeletion?.Invoke(deleted);
        }

        public int RowCount => grid.Rows.Count;

        public int RowHeight
        {
            get => grid.RowTemplate.Height;
            set => grid.RowTemplate.Height = value;
        }

        public void set_ColVisible(int lCol, bool bVisible)
        {
            grid.Columns[lCol - 1].Visible = bVisible;
        }

        /// <summary>Makes the row (-1: every row) as tall as its tallest cell text, wrapped to the column widths.</summary>
        public void AutosizeRow(int lRow = -1)
        {
            IEnumerable<DataGridViewRow> rows = lRow == -1 ? grid.Rows.Cast<DataGridViewRow>() : new[] { grid.Rows[lRow - 1] };
            foreach (DataGridViewRow row in rows)
            {
                row.Height = row.Cells.Cast<DataGridViewCell>().Where(c => c.OwningColumn.Visible)
                    .Select(c => TextRenderer.MeasureText(CellText(c), c.InheritedStyle.Font, new Size(c.OwningColumn.Width, 0), TextFormatFlags.WordBreak).Height + 6)
                    .DefaultIfEmpty(0).Max(h => Math.Max(h, grid.RowTemplate.Height));
            }
        }

        /// <summary>The columns share the grid's width.</summary>
        public bool AutoAdjustColumnSize
        {
            get => grid.AutoSizeColumnsMode == DataGridViewAutoSizeColumnsMode.Fill;
            set => grid.AutoSizeColumnsMode = value ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None;
        }

        public void AdjustLastColumnToFitGrid(bool bRedraw = false)
        {
            DataGridViewColumn last = grid.Columns.Cast<DataGridViewColumn>().LastOrDefault(c => c.Visible);
            if (last != null) last.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            if (bRedraw) grid.Invalidate();
        }

        public bool AllowColumnSizing
        {
            get => grid.AllowUserToResizeColumns;
            set => grid.AllowUserToResizeColumns = value;
        }

        public bool AllowHeaderDrag
        {
            get => grid.AllowUserToOrderColumns;
            set => grid.AllowUserToOrderColumns = value;
        }

        public bool ShowHeaders
        {
            get => grid.ColumnHeadersVisible;
            set => grid.ColumnHeadersVisible = value;
        }

        public bool ShowRowSelectors
        {
            get => grid.RowHeadersVisible;
            set => grid.RowHeadersVisible = value;
        }

        public int headerHeight
        {
            get => grid.ColumnHeadersHeight;
            set => grid.ColumnHeadersHeight = value;
        }

        /// <summary>Holding redraw off suspends the grid's layout until it is turned back on.</summary>
        public bool SetReDraw
        {
            get => redraw;
            set
            {
                if (value == redraw) return;
                redraw = value;
                if (value)
                {
                    grid.ResumeLayout();
                    grid.Invalidate();
                }
                else grid.SuspendLayout();
            }
        }

        // ---- cells ----

        public sgColTypes this[int lRow, int lCol]
        {
            get => State(Cell(lRow, lCol)).Type;
            set
            {
                DataGridViewCell old = Cell(lRow, lCol);
                DataGridViewCell cell = NewCell(value);
                State(cell).Lock = State(old).Lock;
                grid.Rows[lRow - 1].Cells[lCol - 1] = cell;
                SetValue(cell, CellText(old));
                ShowLock(cell);
            }
        }

        public string getText(int lRow, int lCol)
        {
            return CellText(Cell(lRow, lCol));
        }

        public void setText(int lRow, int lCol, object sText)
        {
            SetValue(Cell(lRow, lCol), sText);
        }

        public void SetCellLockStatus(int lRow, int lCol, lockStatuses lLockAction)
        {
            DataGridViewCell cell = Cell(lRow, lCol);
            State(cell).Lock = lLockAction;
            ShowLock(cell);
        }

        public void SetColumnLockStatus(int lCol, lockStatuses lLockAction)
        {
            ((CellState)grid.Columns[lCol - 1].Tag).Lock = lLockAction;
            foreach (DataGridViewCell cell in Cells(-1, lCol))
            {
                State(cell).Lock = lLockAction;
                ShowLock(cell);
            }
        }

        public void SetFontBold(int lRow = -1, int lCol = -1, bool bBold = false)
        {
            foreach (DataGridViewCell cell in Cells(lRow, lCol))
            {
                Font font = cell.InheritedStyle.Font;
                cell.Style.Font = new Font(font, bBold ? font.Style | FontStyle.Bold : font.Style & ~FontStyle.Bold);
            }
        }

        /// <summary>An argument left out (Missing) keeps that part of the font.</summary>
        public void SetFontCharacteristics(int lRow, int lCol, bool bBold, object bItalic, object snSize, object bStrikeThru, object bUnderline)
        {
            foreach (DataGridViewCell cell in Cells(lRow, lCol))
            {
                Font font = cell.InheritedStyle.Font;
                FontStyle style = bBold ? FontStyle.Bold : FontStyle.Regular;
                style |= FontPart(bItalic, font.Italic) ? FontStyle.Italic : 0;
                style |= FontPart(bStrikeThru, font.Strikeout) ? FontStyle.Strikeout : 0;
                style |= FontPart(bUnderline, font.Underline) ? FontStyle.Underline : 0;
                float size = snSize == null || snSize is System.Reflection.Missing ? font.Size : Convert.ToSingle(snSize);
                cell.Style.Font = new Font(font.FontFamily, size, style);
            }
        }

        public object MultiLineTextBox => multiLineTextBox;

        // ---- combos ----

        public int AddComboItemByCell(int lRow, int lCol, string sItem, object vItemData)
        {
            DataGridViewComboBoxCell cell = (DataGridViewComboBoxCell)Cell(lRow, lCol);
            State(cell).ItemData.Add(vItemData);
            return cell.Items.Add(sItem ?? "");
        }

        public void ComboClear(int lRow = -1, int lCol = -1)
        {
            foreach (DataGridViewComboBoxCell cell in Cells(lRow, lCol).OfType<DataGridViewComboBoxCell>())
            {
                cell.Items.Clear();
                State(cell).ItemData.Clear();
            }
        }

        /// <summary>The item data of the item the cell shows; Nothing when it shows none (or is no combo).</summary>
        public object get_ComboItemData(int lRow, int lCol)
        {
            DataGridViewComboBoxCell cell = Cell(lRow, lCol) as DataGridViewComboBoxCell;
            if (cell == null) return null;
            int index = cell.Items.IndexOf(CellText(cell));
            return index >= 0 ? State(cell).ItemData[index] : null;
        }

        /// <summary>
        /// Fills the combo cell with the entries of a host code table (the host database's
        /// TABLEENTRIES), short or long descriptions, with each entry's ID as its item data.
        /// </summary>
        public void LoadSuperGridComboCellFromCodeTable(ref object oCTS, int lRow, int lColumn, int lTableNumber, bool bUseShort, ref bool bActiveOnly)
        {
            ComboClear(lRow, lColumn);
            DataTable entries = HostDatabase.Database.Current.Query(
                "SELECT TABLEENTRIESID, LONGDESCRIPTION, SHORTDESCRIPTION FROM TABLEENTRIES WHERE CODETABLESID = @p0 AND (@p1 = 0 OR ACTIVE <> 0) ORDER BY LONGDESCRIPTION",
                lTableNumber, bActiveOnly ? 1 : 0);
            foreach (DataRow entry in entries.Rows)
            {
                AddComboItemByCell(lRow, lColumn, Convert.ToString(entry[bUseShort ? "SHORTDESCRIPTION" : "LONGDESCRIPTION"]), entry["TABLEENTRIESID"]);
            }
        }

        // ---- selection ----

        public void selectRow(int lRow, sgSelRowActions lSelectAction, bool bSetFocusToGrid, ref bool bPreventCellFocus)
        {
            DataGridViewRow row = grid.Rows[lRow - 1];
            if (lSelectAction == sgSelRowActions.sgClearRowSelection)
            {
                row.Selected = false;
                return;
            }
            if (lSelectAction == sgSelRowActions.sgSelectOnlyThisRow)
            {
                grid.ClearSelection();
                DataGridViewColumn first = grid.Columns.Cast<DataGridViewColumn>().FirstOrDefault(c => c.Visible);
                if (first != null) grid.CurrentCell = row.Cells[first.Index];
            }
            row.Selected = true;
            if (bSetFocusToGrid) grid.Focus();
        }

        public int[] getSelectedRows()
        {
            return grid.SelectedRows.Cast<DataGridViewRow>().Select(r => r.Index + 1).OrderBy(r => r).ToArray();
        }

        public int SelectedRowCount => grid.SelectedRows.Count;

        // ---- not used by the plug-in ----

        private static Exception Unused() => new NotSupportedException("The stand-in grid does not offer this member; the plug-in does not use it.");
        public void AddColumnEx(string sHeaderText = "", int lWidth = 0, sgColTypes colType = sgColTypes.sgcNonEditable, colAligns lHeaderAlign = colAligns.selAlignLeft,
                                colAligns lCellAlign = colAligns.selAlignLeft, bool bSortable = true, sgSortTypes lSortType = sgSortTypes.sgSortNumber,
                                int lSuperEditStyle = -1, string sBuddyName = "") => throw Unused();
        public void addRowFromArray(ref string[] s, ref int lRowHeight, ref stdole.StdFont CustomFont) => throw Unused();
        public selectModes SelectionMode { get => throw Unused(); set => throw Unused(); }
        public void addColumnGroup(string sCaption = "", int lNumColumns = 0) => throw Unused();
        public int AddComboItem(int lCol, string sItem, object vItemData) => throw Unused();
        public void addCustomFont(ref stdole.StdFont f, string sKey) => throw Unused();
        public void addCustomPicture(ref stdole.StdPicture p, string sKey) => throw Unused();
        public void addCustomPictureByURL(string sURL, string sKey) => throw Unused();
        public string BGPictureURL { set => throw Unused(); }
        public object get_ComboItemDataByIndex(int lRow, int lCol, int lIndex) => throw Unused();
        public void set_ComboItemDataByIndex(int lRow, int lCol, int lIndex, object p3) => throw Unused();
        public string get_ColumnGroupCaption(int lColumnGroup) => throw Unused();
        public void set_ColumnGroupCaption(int lColumnGroup, string p1) => throw Unused();
        public void customizeFont(string sFontKey, int lRow, int lCol, ref bool bAutosizeRow, ref bool bFlyOverFont) => throw Unused();
        public void customizeHeaderPicture(ref object sPictureKey, int lCol) => throw Unused();
        public void customizePicture(ref object sPictureKey, int lRow, int lCol, ref bool bAutosizeRow) => throw Unused();
        public int FindResourceFromText(string sText) => throw Unused();
        public bool FlatScrollBars { get => throw Unused(); set => throw Unused(); }
        public bool FlyOverEffects { get => throw Unused(); set => throw Unused(); }
        public stdole.StdFont FlyOverFont { get => throw Unused(); set => throw Unused(); }
        public int get_FlyHighlightStyle() => throw Unused();
        public void set_FlyHighlightStyle(FlyStyles p0) => throw Unused();
        public int get_headerDrawStyle() => throw Unused();
        public void set_headerDrawStyle(headerDrawStyles p0) => throw Unused();
        public int MaxVisibleRows(ref bool bIncludePartiallyVisibleRows) => throw Unused();
        public bool ShowColGridLines { get => throw Unused(); set => throw Unused(); }
        public bool ShowRowGridLines { get => throw Unused(); set => throw Unused(); }
        public sgGridStyles style { get => throw Unused(); set => throw Unused(); }
        public bool VirtualMode { get => throw Unused(); set => throw Unused(); }

        // ---- helpers ----

        private DataGridViewCell Cell(int lRow, int lCol) => grid.Rows[lRow - 1].Cells[lCol - 1];

        /// <summary>The cells of a row and column; -1 stands for every row or every column.</summary>
        private IEnumerable<DataGridViewCell> Cells(int lRow, int lCol)
        {
            IEnumerable<DataGridViewRow> rows = lRow == -1 ? grid.Rows.Cast<DataGridViewRow>() : new[] { grid.Rows[lRow - 1] };
            return rows.SelectMany(r => lCol == -1 ? r.Cells.Cast<DataGridViewCell>() : new[] { r.Cells[lCol - 1] });
        }

        private static CellState State(DataGridViewCell cell) => (CellState)(cell.Tag ?? (cell.Tag = new CellState()));

        private static bool IsCheck(DataGridViewCell cell) => State(cell).Type == sgColTypes.sgcCheckBox;

        private static bool IsMultiLine(sgColTypes type) => type == sgColTypes.sgcMultiLineEdit || type == sgColTypes.sgcMultiLineNonEdit;

        private static DataGridViewCell NewCell(sgColTypes type)
        {
            DataGridViewCell cell = type == sgColTypes.sgcCheckBox ? new DataGridViewCheckBoxCell()
                : type == sgColTypes.sgcCombo || type == sgColTypes.sgcEditCombo ? new DataGridViewComboBoxCell()
                : (DataGridViewCell)new DataGridViewTextBoxCell();
            cell.Tag = new CellState { Type = type };
            // Read-only to the grid itself, so that only OnCellClicked ticks it.
            cell.ReadOnly = type == sgColTypes.sgcCheckBox;
            if (IsMultiLine(type)) cell.Style.WrapMode = DataGridViewTriState.True;
            return cell;
        }

        /// <summary>Whether the user may edit the cell's text (check boxes are ticked by a click instead).</summary>
        private bool Editable(DataGridViewCell cell)
        {
            CellState state = State(cell);
            switch (state.Type)
            {
                case sgColTypes.sgcNonEditable:
                case sgColTypes.sgcCheckBox:
                case sgColTypes.sgc3DRect:
                case sgColTypes.sgcMultiLineNonEdit:
                    return false;
                case sgColTypes.sgcMultiLineEdit:
                    return state.Lock == lockStatuses.sgUnLock && !multiLineTextBox.Locked;
                default:
                    return state.Lock == lockStatuses.sgUnLock;
            }
        }

        /// <summary>A locked cell is greyed, unless it was locked silently.</summary>
        private void ShowLock(DataGridViewCell cell)
        {
            bool grey = State(cell).Lock == lockStatuses.sgLock;
            cell.Style.BackColor = grey ? SystemColors.Control : Color.Empty;
            cell.Style.ForeColor = grey ? SystemColors.GrayText : Color.Empty;
        }

        private static bool Checked(object value)
        {
            if (value == null || value is DBNull) return false;
            if (value is bool b) return b;
            string s = Convert.ToString(value).Trim();
            if (bool.TryParse(s, out b)) return b;
            return double.TryParse(s, out double d) && d != 0;
        }

        private static string CellText(DataGridViewCell cell)
        {
            if (IsCheck(cell)) return Checked(cell.Value) ? "-1" : "0";
            return Convert.ToString(cell.Value);
        }

        private static void SetValue(DataGridViewCell cell, object value)
        {
            cell.Value = IsCheck(cell) ? (object)Checked(value) : Convert.ToString(value);
        }

        private static bool FontPart(object value, bool current) =>
            value == null || value is System.Reflection.Missing ? current : Checked(value);

        private static short Shift(Keys modifiers) =>
            (short)(((modifiers & Keys.Shift) != 0 ? 1 : 0) | ((modifiers & Keys.Control) != 0 ? 2 : 0) | ((modifiers & Keys.Alt) != 0 ? 4 : 0));

        // ---- events ----

        /// <summary>A click ticks or clears an unlocked check box (CheckBoxClick), then reports Click and CellClick.</summary>
        private void OnCellClicked(int lRow, int lCol)
        {
            DataGridViewCell cell = Cell(lRow, lCol);
            if (IsCheck(cell) && State(cell).Lock == lockStatuses.sgUnLock)
            {
                cell.Value = !Checked(cell.Value);
                CheckBoxClick?.Invoke(lRow, lCol, CellText(cell));
            }
            Click?.Invoke(lRow, lCol);
            CellClick?.Invoke(lRow, lCol, CellText(cell));
        }

        /// <summary>
        /// After a click or a key the user may have moved to another cell: CellSelChanged, and
        /// SelChanged when the row changed. Moves made by the calling code raise neither.
        /// </summary>
        private void OnCurrentCellMoved()
        {
            DataGridViewCell cell = grid.CurrentCell;
            if (cell == null) return;
            int lRow = cell.RowIndex + 1, lCol = cell.ColumnIndex + 1;
            if (lRow == previousRow && lCol == previousCol) return;
            CellSelChanged?.Invoke(lRow, lCol, previousRow, previousCol);
            bool rowChanged = lRow != previousRow;
            previousRow = lRow;
            previousCol = lCol;
            if (rowChanged) SelChanged?.Invoke(lRow);
        }

        private void OnCellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0 || e.RowIndex >= grid.Rows.Count) return;
            DataGridViewCell cell = grid[e.ColumnIndex, e.RowIndex];
            bool cancel = false;
            CellLostFocus?.Invoke(e.RowIndex + 1, e.ColumnIndex + 1, IsCheck(cell) ? CellText(cell) : Convert.ToString(e.FormattedValue), ref cancel);
            e.Cancel = cancel;
        }

        /// <summary>A header click reports HeaderClick, then sorts a sortable column between BeforeSort and AfterSort.</summary>
        private void OnHeaderClicked(int lCol)
        {
            HeaderClick?.Invoke(ref lCol);
            DataGridViewColumn column = grid.Columns[lCol - 1];
            if (column.SortMode == DataGridViewColumnSortMode.NotSortable) return;
            BeforeSort?.Invoke(lCol);
            bool ascending = grid.SortedColumn != column || grid.SortOrder != SortOrder.Ascending;
            grid.Sort(column, ascending ? System.ComponentModel.ListSortDirection.Ascending : System.ComponentModel.ListSortDirection.Descending);
            AfterSort?.Invoke(lCol);
        }

        private static bool RaiseKey(Delegate handler, KeyEventArgs e)
        {
            short keyCode = (short)e.KeyCode, shift = Shift(e.Modifiers);
            if (handler is __GridWrapper_KeyDownEventHandler down) down(ref keyCode, ref shift);
            if (handler is __GridWrapper_KeyUpEventHandler up) up(ref keyCode, ref shift);
            return keyCode == 0;
        }

        private static void RaiseMouse(Delegate handler, MouseEventArgs e)
        {
            short button = (short)((int)e.Button >> 20), shift = Shift(Control.ModifierKeys);
            float x = e.X, y = e.Y;
            if (handler is __GridWrapper_MouseDownEventHandler down) down(ref button, ref shift, ref x, ref y);
            if (handler is __GridWrapper_MouseUpEventHandler up) up(ref button, ref shift, ref x, ref y);
        }

        /// <summary>Keys typed in a cell's editor are reported as EditKeyDown, EditKeyPress and EditKeyUp.</summary>
        private void OnEditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            if (editingControl == e.Control) return;
            editingControl = e.Control;
            e.Control.KeyDown += (s, k) => k.Handled = RaiseEditKey(EditKeyDown, k);
            e.Control.KeyUp += (s, k) => k.Handled = RaiseEditKey(EditKeyUp, k);
            e.Control.KeyPress += (s, k) =>
            {
                short ascii = (short)k.KeyChar;
                EditKeyPress?.Invoke(ref ascii);
                k.KeyChar = (char)ascii;
                k.Handled = ascii == 0;
            };
        }

        private bool RaiseEditKey(Delegate handler, KeyEventArgs e)
        {
            DataGridViewCell cell = grid.CurrentCell;
            short keyCode = (short)e.KeyCode, shift = Shift(e.Modifiers);
            if (handler is __GridWrapper_EditKeyDownEventHandler down) down(cell.RowIndex + 1, cell.ColumnIndex + 1, ref keyCode, ref shift);
            if (handler is __GridWrapper_EditKeyUpEventHandler up) up(cell.RowIndex + 1, cell.ColumnIndex + 1, ref keyCode, ref shift);
            return keyCode == 0;
        }
    }
}
