/*
 * Exposes the grid control to Windows Forms code as AxGridWrapper, which builds on ManagedAxHost
 * so the control is a managed object created from a ProgId. AttachInterfaces casts that object to
 * GridWrapper___v0 and stores it. Each property and method of the wrapper then forwards to it with
 * its arguments unchanged. CreateSink uses reflection to hook every event of __GridWrapper_Event
 * on the control to the multicaster method of the same name, and DetachSink removes the same
 * hooks. Members that take row and column indices are offered both as get_/set_ methods and as
 * AxGridWrapperIndexedProperty objects that call those methods.
 */
namespace AxEltelix.PIA.RE7.LO_SCWrap {
    using System;
    using System.Reflection;
    using Eltelix.PIA.RE7.LO_SCWrap;

    /// <summary>
    /// There is one handler type per control event, each taking the sender and an argument object
    /// of the __GridWrapper_ class with the same event name.
    /// </summary>
    public delegate void __GridWrapper_AfterDeletionEventHandler(object sender, __GridWrapper_AfterDeletionEvent e);
    public delegate void __GridWrapper_AfterSortEventHandler(object sender, __GridWrapper_AfterSortEvent e);
    public delegate void __GridWrapper_BeforeSortEventHandler(object sender, __GridWrapper_BeforeSortEvent e);
    public delegate void __GridWrapper_CellClickEventHandler(object sender, __GridWrapper_CellClickEvent e);
    public delegate void __GridWrapper_CellGotFocusEventHandler(object sender, __GridWrapper_CellGotFocusEvent e);
    public delegate void __GridWrapper_CellLostFocusEventHandler(object sender, __GridWrapper_CellLostFocusEvent e);
    public delegate void __GridWrapper_CellSelChangedEventHandler(object sender, __GridWrapper_CellSelChangedEvent e);
    public delegate void __GridWrapper_CheckBoxClickEventHandler(object sender, __GridWrapper_CheckBoxClickEvent e);
    public delegate void __GridWrapper_ClickEventHandler(object sender, __GridWrapper_ClickEvent e);
    public delegate void __GridWrapper_DoubleClickEventHandler(object sender, __GridWrapper_DoubleClickEvent e);
    public delegate void __GridWrapper_EditKeyDownEventHandler(object sender, __GridWrapper_EditKeyDownEvent e);
    public delegate void __GridWrapper_EditKeyPressEventHandler(object sender, __GridWrapper_EditKeyPressEvent e);
    public delegate void __GridWrapper_EditKeyUpEventHandler(object sender, __GridWrapper_EditKeyUpEvent e);
    public delegate void __GridWrapper_HeaderClickEventHandler(object sender, __GridWrapper_HeaderClickEvent e);
    public delegate void __GridWrapper_KeyDownEventHandler(object sender, __GridWrapper_KeyDownEvent e);
    public delegate void __GridWrapper_KeyUpEventHandler(object sender, __GridWrapper_KeyUpEvent e);
    public delegate void __GridWrapper_MouseDownEventHandler(object sender, __GridWrapper_MouseDownEvent e);
    public delegate void __GridWrapper_MouseEnterEventHandler(object sender, __GridWrapper_MouseEnterEvent e);
    public delegate void __GridWrapper_MouseExitEventHandler(object sender, __GridWrapper_MouseExitEvent e);
    public delegate void __GridWrapper_MouseUpEventHandler(object sender, __GridWrapper_MouseUpEvent e);
    public delegate void __GridWrapper_PreDeleteRowsEventHandler(object sender, __GridWrapper_PreDeleteRowsEvent e);
    public delegate void __GridWrapper_RowSelectorClickEventHandler(object sender, __GridWrapper_RowSelectorClickEvent e);
    public delegate void __GridWrapper_SelChangedEventHandler(object sender, __GridWrapper_SelChangedEvent e);
    public delegate void __GridWrapper_SEButonClickEventHandler(object sender, __GridWrapper_SEButonClickEvent e);

    /// <summary>
    /// Wrapper of the grid control (coclass GridWrapperClass) for Windows Forms, with the members
    /// and events the plug-in uses. The control is the managed stand-in made from the ProgId
    /// LO_SCWrap.GridWrapper (see ManagedAxHost); its events reach the events below through
    /// AxGridWrapperEventMulticaster. Rows and columns are numbered from 1.
    /// </summary>
    [System.Windows.Forms.AxHost.Clsid("{4ddc0561-412f-4726-bc73-e89b4d623c66}")]
    [System.ComponentModel.DesignTimeVisible(true)]
    public class AxGridWrapper : ManagedAxHost {
        /// <summary>
        /// ManagedAxHost's constructor calls AttachInterfaces, which fills this field, so it is set
        /// by the time construction finishes; a failed cast makes the constructor throw instead.
        /// </summary>
        private GridWrapper___v0 ocx;
        /// <summary>
        /// Created by CreateSink; DetachSink builds its delegates against this same instance, so it
        /// must not be replaced in between.
        /// </summary>
        private AxGridWrapperEventMulticaster eventMulticaster;

        /// <summary>
        /// Passes the class id, equal to the Clsid attribute, and the ProgId that ManagedAxHost
        /// hands to CreateObject to make the control.
        /// </summary>
        public AxGridWrapper() : base("4ddc0561-412f-4726-bc73-e89b4d623c66", "LO_SCWrap.GridWrapper") {
        }

        /// <summary>
        /// These properties hold no state of their own; each get or set goes straight to ocx.
        /// </summary>
        public virtual int RowCount { get { return ocx.RowCount; } }
        public virtual bool SetReDraw { get { return ocx.SetReDraw; } set { ocx.SetReDraw = value; } }
        public virtual bool AutoAdjustColumnSize { get { return ocx.AutoAdjustColumnSize; } set { ocx.AutoAdjustColumnSize = value; } }
        public virtual bool AllowColumnSizing { get { return ocx.AllowColumnSizing; } set { ocx.AllowColumnSizing = value; } }
        public virtual bool ShowRowSelectors { get { return ocx.ShowRowSelectors; } set { ocx.ShowRowSelectors = value; } }
        public virtual object MultiLineTextBox { get { return ocx.MultiLineTextBox; } }

        /// <summary>CellType(row, col), read and set.</summary>
        public virtual AxGridWrapperIndexedProperty<sgColTypes> CellType {
            // Each read returns a new wrapper bound to get_CellType and set_CellType. For example,
            // CellType[2, 5] = x becomes set_CellType(2, 5, x) and then ocx[2, 5] = x.
            get { return new AxGridWrapperIndexedProperty<sgColTypes>(get_CellType, set_CellType); }
        }
        /// <summary>ComboItemData(row, col): the item data of the cell's chosen combo item.</summary>
        public virtual AxGridWrapperIndexedProperty<object> ComboItemData {
            // Built without a setter, so only reads work; an assignment invokes a null delegate
            // and throws NullReferenceException.
            get { return new AxGridWrapperIndexedProperty<object>(get_ComboItemData, null); }
        }
        /// <summary>ColVisible(col) = visible.</summary>
        public virtual AxGridWrapperIndexedProperty<bool> ColVisible {
            // Built without a getter. The lambda drops the second index, so ColVisible[3] = false
            // uses the default 0 for that index and ends in set_ColVisible(3, false); reading
            // throws NullReferenceException.
            get { return new AxGridWrapperIndexedProperty<bool>(null, (lCol, unused, bVisible) => set_ColVisible(lCol, bVisible)); }
        }

        /// <summary>
        /// The cell type goes through the control's two-index indexer rather than a named member.
        /// </summary>
        public virtual sgColTypes get_CellType(int lRow, int lCol) { return ocx[lRow, lCol]; }
        public virtual void set_CellType(int lRow, int lCol, sgColTypes p2) { ocx[lRow, lCol] = p2; }
        public virtual object get_ComboItemData(int lRow, int lCol) { return ocx.get_ComboItemData(lRow, lCol); }
        public virtual void set_ColVisible(int lCol, bool bVisible) { ocx.set_ColVisible(lCol, bVisible); }
        public virtual string getText(int lRow, int lCol) { return ocx.getText(lRow, lCol); }
        public virtual void setText(int lRow, int lCol, object sText) { ocx.setText(lRow, lCol, sText); }
        public virtual void Clear(bool bRemoveAllColumns = false) { ocx.Clear(bRemoveAllColumns); }
        public virtual void AddColumn(string sHeaderText, int lWidth, sgColTypes colType, colAligns lCellAlign = colAligns.selAlignLeft) {
            ocx.AddColumn(sHeaderText, lWidth, colType, lCellAlign);
        }
        /// <summary>
        /// cols is passed on by reference, so if the control assigns a new array the caller's
        /// variable sees it.
        /// </summary>
        public virtual void AddRow(ref object[] cols) { ocx.AddRow(ref cols); }
        public virtual void DeleteRow(int rowNum) { ocx.DeleteRow(rowNum); }
        public virtual int AddComboItemByCell(int lRow, int lCol, string sItem, object vItemData) {
            return ocx.AddComboItemByCell(lRow, lCol, sItem, vItemData);
        }
        /// <summary>
        /// The -1 defaults here, in SetFontBold and in AutosizeRow are passed through unchanged;
        /// the wrapper attaches no meaning of its own to them.
        /// </summary>
        public virtual void ComboClear(int lRow = -1, int lCol = -1) { ocx.ComboClear(lRow, lCol); }
        /// <summary>
        /// oCTS and bActiveOnly travel by reference, so whatever the control writes back reaches
        /// the caller; selectRow treats bPreventCellFocus the same way.
        /// </summary>
        public virtual void LoadSuperGridComboCellFromCodeTable(ref object oCTS, int lRow, int lColumn, int lTableNumber, bool bUseShort, ref bool bActiveOnly) {
            ocx.LoadSuperGridComboCellFromCodeTable(ref oCTS, lRow, lColumn, lTableNumber, bUseShort, ref bActiveOnly);
        }
        public virtual void SetCellLockStatus(int lRow, int lCol, lockStatuses lLockAction) { ocx.SetCellLockStatus(lRow, lCol, lLockAction); }
        public virtual void SetColumnLockStatus(int lCol, lockStatuses lLockAction) { ocx.SetColumnLockStatus(lCol, lLockAction); }
        public virtual void SetFontBold(int lRow = -1, int lCol = -1, bool bBold = false) { ocx.SetFontBold(lRow, lCol, bBold); }
        public virtual void SetFontCharacteristics(int lRow, int lCol, bool bBold, object bItalic, object snSize, object bStrikeThru, object bUnderline) {
            ocx.SetFontCharacteristics(lRow, lCol, bBold, bItalic, snSize, bStrikeThru, bUnderline);
        }
        public virtual void AdjustLastColumnToFitGrid(bool bRedraw = false) { ocx.AdjustLastColumnToFitGrid(bRedraw); }
        public virtual void AutosizeRow(int lRow = -1) { ocx.AutosizeRow(lRow); }
        public virtual void selectRow(int lRow, sgSelRowActions lSelectAction, bool bSetFocusToGrid, ref bool bPreventCellFocus) {
            ocx.selectRow(lRow, lSelectAction, bSetFocusToGrid, ref bPreventCellFocus);
        }

        /// <summary>
        /// These events are invoked from the RaiseOn methods below, which the multicaster calls.
        /// </summary>
        public event __GridWrapper_AfterDeletionEventHandler AfterDeletion;
        public event __GridWrapper_AfterSortEventHandler AfterSort;
        public event __GridWrapper_BeforeSortEventHandler BeforeSort;
        public event __GridWrapper_CellClickEventHandler CellClick;
        public event __GridWrapper_CellGotFocusEventHandler CellGotFocus;
        public event __GridWrapper_CellLostFocusEventHandler CellLostFocus;
        public event __GridWrapper_CellSelChangedEventHandler CellSelChanged;
        public event __GridWrapper_CheckBoxClickEventHandler CheckBoxClick;
        /// <summary>
        /// The suffix on ClickEvent, DoubleClickEvent, KeyDownEvent, KeyUpEvent, MouseDownEvent,
        /// MouseEnterEvent and MouseUpEvent avoids hiding Control's events of the unsuffixed names.
        /// MouseExit has no such clash, so it keeps its name.
        /// </summary>
        public event __GridWrapper_ClickEventHandler ClickEvent;
        public event __GridWrapper_DoubleClickEventHandler DoubleClickEvent;
        public event __GridWrapper_EditKeyDownEventHandler EditKeyDown;
        public event __GridWrapper_EditKeyPressEventHandler EditKeyPress;
        public event __GridWrapper_EditKeyUpEventHandler EditKeyUp;
        public event __GridWrapper_HeaderClickEventHandler HeaderClick;
        public event __GridWrapper_KeyDownEventHandler KeyDownEvent;
        public event __GridWrapper_KeyUpEventHandler KeyUpEvent;
        public event __GridWrapper_MouseDownEventHandler MouseDownEvent;
        public event __GridWrapper_MouseEnterEventHandler MouseEnterEvent;
        public event __GridWrapper_MouseExitEventHandler MouseExit;
        public event __GridWrapper_MouseUpEventHandler MouseUpEvent;
        public event __GridWrapper_PreDeleteRowsEventHandler PreDeleteRows;
        public event __GridWrapper_RowSelectorClickEventHandler RowSelectorClick;
        public event __GridWrapper_SelChangedEventHandler SelChanged;
        public event __GridWrapper_SEButonClickEventHandler SEButonClick;

        /// <summary>
        /// The null-conditional Invoke reads the event field once. With no handler nothing runs;
        /// otherwise the handlers run in subscription order.
        /// </summary>
        internal void RaiseOnAfterDeletion(object sender, __GridWrapper_AfterDeletionEvent e) { AfterDeletion?.Invoke(sender, e); }
        internal void RaiseOnAfterSort(object sender, __GridWrapper_AfterSortEvent e) { AfterSort?.Invoke(sender, e); }
        internal void RaiseOnBeforeSort(object sender, __GridWrapper_BeforeSortEvent e) { BeforeSort?.Invoke(sender, e); }
        internal void RaiseOnCellClick(object sender, __GridWrapper_CellClickEvent e) { CellClick?.Invoke(sender, e); }
        internal void RaiseOnCellGotFocus(object sender, __GridWrapper_CellGotFocusEvent e) { CellGotFocus?.Invoke(sender, e); }
        internal void RaiseOnCellLostFocus(object sender, __GridWrapper_CellLostFocusEvent e) { CellLostFocus?.Invoke(sender, e); }
        internal void RaiseOnCellSelChanged(object sender, __GridWrapper_CellSelChangedEvent e) { CellSelChanged?.Invoke(sender, e); }
        internal void RaiseOnCheckBoxClick(object sender, __GridWrapper_CheckBoxClickEvent e) { CheckBoxClick?.Invoke(sender, e); }
        internal void RaiseOnClickEvent(object sender, __GridWrapper_ClickEvent e) { ClickEvent?.Invoke(sender, e); }
        internal void RaiseOnDoubleClickEvent(object sender, __GridWrapper_DoubleClickEvent e) { DoubleClickEvent?.Invoke(sender, e); }
        internal void RaiseOnEditKeyDown(object sender, __GridWrapper_EditKeyDownEvent e) { EditKeyDown?.Invoke(sender, e); }
        internal void RaiseOnEditKeyPress(object sender, __GridWrapper_EditKeyPressEvent e) { EditKeyPress?.Invoke(sender, e); }
        internal void RaiseOnEditKeyUp(object sender, __GridWrapper_EditKeyUpEvent e) { EditKeyUp?.Invoke(sender, e); }
        internal void RaiseOnHeaderClick(object sender, __GridWrapper_HeaderClickEvent e) { HeaderClick?.Invoke(sender, e); }
        internal void RaiseOnKeyDownEvent(object sender, __GridWrapper_KeyDownEvent e) { KeyDownEvent?.Invoke(sender, e); }
        internal void RaiseOnKeyUpEvent(object sender, __GridWrapper_KeyUpEvent e) { KeyUpEvent?.Invoke(sender, e); }
        internal void RaiseOnMouseDownEvent(object sender, __GridWrapper_MouseDownEvent e) { MouseDownEvent?.Invoke(sender, e); }
        internal void RaiseOnMouseEnterEvent(object sender, __GridWrapper_MouseEnterEvent e) { MouseEnterEvent?.Invoke(sender, e); }
        internal void RaiseOnMouseExit(object sender, __GridWrapper_MouseExitEvent e) { MouseExit?.Invoke(sender, e); }
        internal void RaiseOnMouseUpEvent(object sender, __GridWrapper_MouseUpEvent e) { MouseUpEvent?.Invoke(sender, e); }
        internal void RaiseOnPreDeleteRows(object sender, __GridWrapper_PreDeleteRowsEvent e) { PreDeleteRows?.Invoke(sender, e); }
        internal void RaiseOnRowSelectorClick(object sender, __GridWrapper_RowSelectorClickEvent e) { RowSelectorClick?.Invoke(sender, e); }
        internal void RaiseOnSelChanged(object sender, __GridWrapper_SelChangedEvent e) { SelChanged?.Invoke(sender, e); }
        internal void RaiseOnSEButonClick(object sender, __GridWrapper_SEButonClickEvent e) { SEButonClick?.Invoke(sender, e); }

        protected override void AttachInterfaces() {
            // GetOcx resolves to ManagedAxHost's version, which returns the hosted control. The
            // cast throws InvalidCastException if that object is not a GridWrapper___v0.
            ocx = (GridWrapper___v0)GetOcx();
        }

        /// <summary>
        /// Joins each event of the control to the multicaster method of the same name.
        /// </summary>
        protected override void CreateSink() {
            // DetachSink relies on this field still holding the multicaster created here.
            eventMulticaster = new AxGridWrapperEventMulticaster(this);
            // Every public event on __GridWrapper_Event is hooked, so the multicaster must have a
            // method with each event's name and a compatible signature; otherwise CreateDelegate
            // throws ArgumentException.
            foreach (EventInfo ev in typeof(__GridWrapper_Event).GetEvents()) {
                // For an event named CellClick, this builds a delegate of that event's handler
                // type bound to eventMulticaster's CellClick method and adds it to ocx.
                ev.AddEventHandler(ocx, Delegate.CreateDelegate(ev.EventHandlerType, eventMulticaster, ev.Name));
            }
        }

        protected override void DetachSink() {
            foreach (EventInfo ev in typeof(__GridWrapper_Event).GetEvents()) {
                // A newly created delegate removes the one added in CreateSink because delegates
                // with the same target and method compare equal. This holds only while
                // eventMulticaster is the instance used there.
                ev.RemoveEventHandler(ocx, Delegate.CreateDelegate(ev.EventHandlerType, eventMulticaster, ev.Name));
            }
        }
    }

    /// <summary>
    /// A parameterized property of the control as Visual Basic calls it, e.g. CellType(row, col);
    /// C# cannot declare one by name.
    /// </summary>
    public sealed class AxGridWrapperIndexedProperty<T> {
        /// <summary>
        /// Either delegate may be null: ComboItemData has no setter and ColVisible has no getter.
        /// </summary>
        private readonly Func<int, int, T> getter;
        private readonly Action<int, int, T> setter;

        internal AxGridWrapperIndexedProperty(Func<int, int, T> getter, Action<int, int, T> setter) {
            this.getter = getter;
            this.setter = setter;
        }

        /// <summary>
        /// index2 defaults to 0, so a property that takes only a column, such as ColVisible, can be
        /// used with a single index.
        /// </summary>
        public T this[int index1, int index2 = 0] {
            get { return getter(index1, index2); }
            // Both indices and the value go to the setter as given, with no range check here.
            set { setter(index1, index2, value); }
        }
    }
}
