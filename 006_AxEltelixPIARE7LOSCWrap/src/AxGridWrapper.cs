namespace AxEltelix.PIA.RE7.LO_SCWrap {
    /// <summary>
    /// Purpose:  Provides event argument wrapper for AfterDeletion event
    /// </summary>
    public class __GridWrapper_AfterDeletionEvent {
        /// <summary>
        /// Purpose:  Provides event argument for AfterDeletion event
        /// </summary>
        public int lNumRowsDeleted;
        /// <summary>
        /// Purpose:  Provides event argument wrapper for AfterDeletion event
        /// Parameters: lNumRowsDeleted - indicates number of rows deleted from grid
        /// </summary>
        public __GridWrapper_AfterDeletionEvent(int lNumRowsDeleted) {
            // The count is reported after the rows are gone. There is no flag to undo the deletion
            // from here.
            this.lNumRowsDeleted = lNumRowsDeleted;
        }
    } // __GridWrapper_AfterDeletionEvent

    /// <summary>
    /// Purpose:  Provides event argument wrapper for AfterSort event
    /// </summary>
    public class __GridWrapper_AfterSortEvent {
        /// <summary>
        /// Purpose:  Provides event argument for AfterSort event
        /// </summary>
        public int lColBeingSorted;
        /// <summary>
        /// Purpose:  Provides event argument wrapper for AfterSort event
        /// </summary>
        public __GridWrapper_AfterSortEvent(int lColBeingSorted) {
            this.lColBeingSorted = lColBeingSorted;
        }
    } // __GridWrapper_AfterSortEvent

    /// <summary>
    /// Purpose:  Provides event argument wrapper for BeforeSort event
    /// </summary>
    public class __GridWrapper_BeforeSortEvent {
        /// <summary>
        /// Purpose:  Provides event argument for BeforeSort event
        /// </summary>
        public int lColBeingSorted;
        /// <summary>
        /// Purpose:  Provides event argument wrapper for BeforeSort event
        /// </summary>
        public __GridWrapper_BeforeSortEvent(int lColBeingSorted) {
            // Reported before the sort. This argument offers no way to cancel it.
            this.lColBeingSorted = lColBeingSorted;
        }
    } // __GridWrapper_BeforeSortEvent

    /// <summary>
    /// Purpose:  Provides event argument wrapper for AxGridWrapper.CellClick events
    /// </summary>
    public class __GridWrapper_CellClickEvent {
        /// <summary>
        /// Purpose:  Provides event argument for row in Cellclick event
        /// </summary>
        public int lRow;
        /// <summary>
        /// Purpose:  Provides event argument for column in CellClick event
        /// </summary>
        public int lCol;
        /// <summary>
        /// Purpose:  Provides event argument for text of cell (on CellClick event)
        /// </summary>
        public string sText;
        /// <summary>
        /// Purpose:  Provides event argument wrapper for AxGridWrapper.CellClick event
        /// Parameters: lRow - indicates the row of the cell that was clicked
        /// 		    lCol - indicates the column of the cell that was clicked
        /// 		    sText - indicates the text of the cell that was clicked
        /// </summary>
        public __GridWrapper_CellClickEvent(int lRow, int lCol,
                                            string sText) {
            this.lRow = lRow;
            this.lCol = lCol;
            this.sText = sText;
        }
    } // __GridWrapper_CellClickEvent


    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.CellGotFocus event
    /// </summary>
    public class __GridWrapper_CellGotFocusEvent {
        /// <summary>
        /// Purpose:  Provides event argument for row of CellGotFocus event
        /// </summary>
        public int lRow;
        /// <summary>
        /// Purpose:  Provides event argument for column of CellGotFocus event
        /// </summary>
        public int lCol;
        /// <summary>
        /// Purpose:  Provides event argument for contents of CellGotFocus event
        /// </summary>
        public string sContents;

        /// <summary>
        /// Purpose:  Provides event argument wrapper for AxGridWrapper.CellGotFocus event
        /// Parameters: lRow - indicates the row of the cell that received focus
        /// 		    lCol - indicates the column of the cell that received focus
        /// 		    sContents - indicates the text of the cell that received focus
        /// </summary>
        public __GridWrapper_CellGotFocusEvent(int lRow, int lCol,
                                               string sContents) {
            this.lRow = lRow;
            this.lCol = lCol;
            this.sContents = sContents;
        }
    } // __GridWrapper_CellGotFocusEvent


    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.CellLostFocus event
    /// </summary>
    public class __GridWrapper_CellLostFocusEvent {
        /// <summary>
        /// Purpose:  Provides event argument for row of CellLostFocus event
        /// </summary>
        public int lRow;
        /// <summary>
        /// Purpose:  Provides event argument for column of CellLostFocus event
        /// </summary>
        public int lCol;
        /// <summary>
        /// Purpose:  Provides event argument for contents of CellLostFocus event
        /// </summary>
        public string sContents;
        /// <summary>
        /// Purpose:  Provides event argument for Cancel flag of CellLostFocus event - provides way for developer to cancel action in event handler
        /// </summary>
        public bool bCancel;

        /// <summary>
        /// Purpose:  Provides event argument wrapper for AxGridWrapper.CellLostFocus event
        /// Parameters: lRow - indicates the row of the cell that lost focus
        /// 		    lCol - indicates the column of the cell that lost focus
        /// 		    sContents - indicates the text of the cell that lost focus
        /// 		    bCancel - used to send cancel request to grid - if set from an event handler, it will change the behavior of the object responding to the event
        /// </summary>
        public __GridWrapper_CellLostFocusEvent(int lRow, int lCol,
                                                string sContents,
                                                bool bCancel) {
            this.lRow = lRow;
            this.lCol = lCol;
            this.sContents = sContents;
            // The initial value comes from the grid. Handlers read it, and the multicaster sends
            // the final value back.
            this.bCancel = bCancel;
        }
    } // __GridWrapper_CellLostFocusEvent


    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.CellSelChanged event
    /// </summary>
    public class __GridWrapper_CellSelChangedEvent {
        /// <summary>
        /// Purpose:  Provides event argument for row of CellSelChanged event
        /// </summary>
        public int lRow;
        /// <summary>
        /// Purpose:  Provides event argument for column of CellSelChanged event
        /// </summary>
        public int lCol;
        /// <summary>
        /// Purpose:  Provides event argument for previous row that was selected before CellSelChanged event
        /// </summary>
        public int lPreviousRow;
        /// <summary>
        /// Purpose:  Provides event argument for previous column that was selected before CellSelChanged event
        /// </summary>
        public int lPreviousCol;

        /// <summary>
        /// Purpose:  Provides event argument wrapper for AxGridWrapper.CellSelChanged event
        /// Parameters: lRow - indicates the row of the cell that is now selected
        /// 		    lCol - indicates the column of the cell that is now selected
        /// 		    lPreviousRow - indicates the row of the cell that was previously selected
        /// 		    lPreviousCol - indicates the column of the cell that was previously selected
        /// </summary>
        public __GridWrapper_CellSelChangedEvent(int lRow, int lCol,
                                                 int lPreviousRow,
                                                 int lPreviousCol) {
            this.lRow = lRow;
            this.lCol = lCol;
            this.lPreviousRow = lPreviousRow;
            this.lPreviousCol = lPreviousCol;
        }
    } // __GridWrapper_CellSelChangedEvent


    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.CheckBoxClick event
    /// </summary>
    public class __GridWrapper_CheckBoxClickEvent {
        /// <summary>
        /// Purpose: Provides event argument for row of CheckBoxClick event
        /// </summary>
        public int lRow;
        /// <summary>
        /// Purpose: Provides event argument for column of CheckBoxClick event
        /// </summary>
        public int lCol;
        /// <summary>
        /// Purpose: Provides event argument for contents of CheckBoxClick event
        /// </summary>
        public string sText;

        /// <summary>
        /// Purpose:  Provides event argument wrapper for AxGridWrapper.CheckBoxClick event
        /// Parameters: lRow - indicates the row of the cell that the check box was clicked
        /// 		    lCol - indicates the column of the cell that the check box was clicked
        /// 		    sText - indicates the text of the cell that the check box was clicked
        /// </summary>
        public __GridWrapper_CheckBoxClickEvent(int lRow, int lCol,
                                                string sText) {
            this.lRow = lRow;
            this.lCol = lCol;
            this.sText = sText;
        }
    } // __GridWrapper_CheckBoxClickEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.Click event
    /// </summary>
    public class __GridWrapper_ClickEvent {
        /// <summary>
        /// Purpose: Provides event argument for row of Click event
        /// </summary>
        public int lRow;
        /// <summary>
        /// Purpose: Provides event argument for column of Click event
        /// </summary>
        public int lCol;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.Click event
        /// Parameters: lRow - indicates the row that was clicked
        /// 		    lCol - indicates the column that was clicked
        /// </summary>
        public __GridWrapper_ClickEvent(int lRow, int lCol) {
            this.lRow = lRow;
            this.lCol = lCol;
        }
    } // __GridWrapper_ClickEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.DoubleClick event -
    /// </summary>
    public class __GridWrapper_DoubleClickEvent {
        /// <summary>
        /// Purpose: Provides event argument for row of DoubleClick event
        /// </summary>
        public int lRow;
        /// <summary>
        /// Purpose: Provides event argument for column of DoubleClick event
        /// </summary>
        public int lCol;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.DoubleClick event
        /// Parameters: lRow - indicates the row that was clicked
        /// 		    lCol - indicates the column that was clicked
        /// </summary>
        public __GridWrapper_DoubleClickEvent(int lRow, int lCol) {
            this.lRow = lRow;
            this.lCol = lCol;
        }
    } // __GridWrapper_DoubleClickEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.EditKeyDown event
    /// </summary>
    public class __GridWrapper_EditKeyDownEvent {
        /// <summary>
        /// Purpose: Provides event argument for row of EditKeyDown event
        /// </summary>
        public int lRow;
        /// <summary>
        /// Purpose: Provides event argument for column of EditKeyDown event
        /// </summary>
        public int lCol;
        /// <summary>
        /// Purpose: Provides event argument for key code of EditKeyDown event
        /// </summary>
        public short keyCode;
        /// <summary>
        /// Purpose: Provides event argument for shift state of EditKeyDown event
        /// </summary>
        public short shift;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.EditKeyDown event
        /// Parameters: lRow - indicates the row where the key was pressed
        /// lCol - indicates the column where the key was pressed
        /// keyCode - indicates the virtual keycode when key was pressed - blank if key does not have keycode (like exclamation (!))
        /// shift - indicates the state of the shift keys when key was pressed
        /// </summary>
        public __GridWrapper_EditKeyDownEvent(int lRow, int lCol,
                                              short keyCode, short shift) {
            // Only keyCode and shift return to the grid. lRow and lCol here are for reading only.
            this.lRow = lRow;
            this.lCol = lCol;
            this.keyCode = keyCode;
            this.shift = shift;
        }
    } // __GridWrapper_EditKeyDownEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.EditKeyPress event
    /// </summary>
    public class __GridWrapper_EditKeyPressEvent {
        /// <summary>
        /// Purpose: Provides event argument for key ascii of EditKeyPress event
        /// </summary>
        public short keyAscii;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.EditKeyPress event
        /// Parameters: keyAscii - indicates ascii code of key being pressed
        /// </summary>
        public __GridWrapper_EditKeyPressEvent(short keyAscii) {
            // The multicaster reads this value back after the raise, so whatever a handler writes
            // here replaces the key the grid uses.
            this.keyAscii = keyAscii;
        }
    } // __GridWrapper_EditKeyPressEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.EditKeyUp event
    /// </summary>
    public class __GridWrapper_EditKeyUpEvent {
        /// <summary>
        /// Purpose: Provides event argument for row of EditKeyUp event
        /// </summary>
        public int lRow;
        /// <summary>
        /// Purpose: Provides event argument for column of EditKeyUp event
        /// </summary>
        public int lCol;
        /// <summary>
        /// Purpose: Provides event argument for key code of EditKeyUp event
        /// </summary>
        public short keyCode;
        /// <summary>
        /// Purpose: Provides event argument for shift state of EditKeyUp event
        /// </summary>
        public short shift;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.EditKeyUp event
        /// Parameters: lRow - indicates row of key being released
        /// lCol - indicates column of key being released
        /// keyCode - indicates the virtual keycode when key was released - blank if key does not have keycode (like exclamation (!))
        /// shift - indicates the state of the shift keys when key was released
        /// </summary>
        public __GridWrapper_EditKeyUpEvent(int lRow, int lCol,
                                            short keyCode, short shift) {
            // Only keyCode and shift return to the grid. lRow and lCol here are for reading only.
            this.lRow = lRow;
            this.lCol = lCol;
            this.keyCode = keyCode;
            this.shift = shift;
        }
    } // __GridWrapper_EditKeyUpEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.HeaderClick event -
    /// </summary>
    public class __GridWrapper_HeaderClickEvent {
        /// <summary>
        /// Purpose: Provides event argument for column of HeaderClick event - can be returned with modified value
        /// </summary>
        public int lCol;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.HeaderClick event
        /// Parameters: lCol - indicates the column of the header that was clicked - can be modified
        /// </summary>
        public __GridWrapper_HeaderClickEvent(int lCol) {
            // Only the value a handler leaves here is handed back to the grid as the clicked
            // column.
            this.lCol = lCol;
        }
    } // __GridWrapper_HeaderClickEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.KeyDown event
    /// </summary>
    public class __GridWrapper_KeyDownEvent {
        /// <summary>
        /// Purpose: Provides event argument for key code of KeyDown event
        /// </summary>
        public short keyCode;
        /// <summary>
        /// Purpose: Provides event argument for shift state of KeyDown event
        /// </summary>
        public short shift;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.KeyDown event
        /// Parameters: keyCode - indicates the virtual keycode for the key pressed - can be modified
        /// shift - indicates the state of the shift keys when key was pressed - can be modified
        /// </summary>
        public __GridWrapper_KeyDownEvent(short keyCode, short shift) {
            // Both fields are read back by the multicaster once every subscriber has run.
            this.keyCode = keyCode;
            this.shift = shift;
        }
    } // __GridWrapper_KeyDownEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.KeyUp event
    /// </summary>
    public class __GridWrapper_KeyUpEvent {
        /// <summary>
        /// Purpose: Provides event argument for key code of KeyUp event
        /// </summary>
        public short keyCode;
        /// <summary>
        /// Purpose: Provides event argument for shift state of KeyUp event
        /// </summary>
        public short shift;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.KeyUp event -
        /// Parameters: keyCode - indicates the virtual keycode for the key pressed - can be modified
        /// shift - indicates the state of the shift keys when key was pressed - can be modified
        /// </summary>
        public __GridWrapper_KeyUpEvent(short keyCode, short shift) {
            // Both fields are read back by the multicaster after the raise.
            this.keyCode = keyCode;
            this.shift = shift;
        }
    } // __GridWrapper_KeyUpEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.MouseDown event
    /// </summary>
    public class __GridWrapper_MouseDownEvent {
        /// <summary>
        /// Purpose: Provides event argument for button of MouseDown event
        /// </summary>
        public short button;
        /// <summary>
        /// Purpose: Provides event argument for shift state of MouseDown event
        /// </summary>
        public short shift;
        /// <summary>
        /// Purpose: Provides event argument for x coordinate of MouseDown event
        /// </summary>
        public float x;
        /// <summary>
        /// Purpose: Provides event argument for y coordinate of MouseDown event
        /// </summary>
        public float y;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.MouseDown event
        /// Parameters: button - indicates the mouse button being pressed can be modified
        /// shift - indicates the state of the shift keys can be modified
        /// x - indicates the x pixel position of the mouse can be modified
        /// y - indicates the y pixel position of the mouse can be modified
        /// </summary>
        public __GridWrapper_MouseDownEvent(short button, short shift,
                                            float x, float y) {
            // Each of the four values here is copied back to the grid's ref parameter once the
            // event completes.
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    } // __GridWrapper_MouseDownEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.MouseEnter event
    /// </summary>
    public class __GridWrapper_MouseEnterEvent {
        /// <summary>
        /// Purpose: Provides event argument for row of MouseEnter event
        /// </summary>
        public int lRow;
        /// <summary>
        /// Purpose: Provides event argument for column of MouseEnter event
        /// </summary>
        public int lCol;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.MouseEnter event
        /// Parameters: lRow - indicates the row of the cell that the mouse has entered
        /// lCol - indicates the column of the cell that the mouse has entered
        /// </summary>
        public __GridWrapper_MouseEnterEvent(int lRow, int lCol) {
            this.lRow = lRow;
            this.lCol = lCol;
        }
    } // __GridWrapper_MouseEnterEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.MouseExit event
    /// </summary>
    public class __GridWrapper_MouseExitEvent {
        /// <summary>
        /// Purpose: Provides event argument for row of MouseExit event
        /// </summary>
        public int lRow;
        /// <summary>
        /// Purpose: Provides event argument for column of MouseExit event
        /// </summary>
        public int lCol;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.MouseExit event
        /// Parameters: lRow - indicates the row of the cell that the mouse has left
        /// lCol - indicates the column of the cell that the mouse has left
        /// </summary>
        public __GridWrapper_MouseExitEvent(int lRow, int lCol) {
            this.lRow = lRow;
            this.lCol = lCol;
        }
    } // __GridWrapper_MouseExitEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.MouseUp event
    /// </summary>
    public class __GridWrapper_MouseUpEvent {
        /// <summary>
        /// Purpose: Provides event argument for button of MouseUp event
        /// </summary>
        public short button;
        /// <summary>
        /// Purpose: Provides event argument for shift state of MouseUp event
        /// </summary>
        public short shift;
        /// <summary>
        /// Purpose: Provides event argument for x coordinate of MouseUp event
        /// </summary>
        public float x;
        /// <summary>
        /// Purpose: Provides event argument for y coordinate of MouseUp event
        /// </summary>
        public float y;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.MouseUp event
        /// Parameters: button - indicates the mouse button that was pressed can be modified
        /// shift - indicates the state of the shift keys when mouse button was pressed can be modified
        /// x - indicates the x pixel position of the mouse when button was pressed can be modified
        /// y - indicates the y pixel position of the mouse when button was pressed can be modified
        /// </summary>
        public __GridWrapper_MouseUpEvent(short button, short shift,
                                          float x, float y) {
            // Each of the four values here is copied back to the grid's ref parameter once the
            // event completes.
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    } // __GridWrapper_MouseUpEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.PreDeleteRows event
    /// </summary>
    public class __GridWrapper_PreDeleteRowsEvent {
        /// <summary>
        /// Purpose: Provides event argument for first row of PreDeleteRows event
        /// </summary>
        public int lDeleteRow;
        /// <summary>
        /// Purpose: Provides event argument for Cancel flag of PreDeleteRows event - provides way for developer to cancel action in event handler
        /// </summary>
        public bool bCancel;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.PreDeleteRows event
        /// Parameters: lDeleteRow - indicates the row beyond which rows are being deleted - can be modified
        /// bCancel - used to send cancel request to grid - if set from an event handler, it will change the behavior of the object responding to the event - can be modified
        /// </summary>
        public __GridWrapper_PreDeleteRowsEvent(int lDeleteRow,
                                                bool bCancel) {
            this.lDeleteRow = lDeleteRow;
            // lDeleteRow is stored here but, unlike bCancel, it is never read back after the
            // raise, so changing it does not affect the deletion.
            this.bCancel = bCancel;
        }
    } // __GridWrapper_PreDeleteRowsEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.RowSelectorClick event -
    /// </summary>
    public class __GridWrapper_RowSelectorClickEvent {
        /// <summary>
        /// Purpose: Provides event argument for row clicked on RowSelectorClick event
        /// </summary>
        public int lRow;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.RowSelectorClick event
        /// Parameters: lRow - indicates the row that was clicked
        /// Data Modified: lRow
        /// </summary>
        public __GridWrapper_RowSelectorClickEvent(int lRow) {
            // Only this argument object holds the value. The multicaster does not read lRow back
            // after raising the event.
            this.lRow = lRow;
        }
    } // __GridWrapper_RowSelectorClickEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.SelChanged event -
    /// </summary>
    public class __GridWrapper_SelChangedEvent {
        /// <summary>
        /// Purpose: Provides event argument for row of SelChanged event
        /// </summary>
        public int lRow;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.SelChanged event
        /// Parameters: lRow - indicates the row that is now selected
        /// </summary>
        public __GridWrapper_SelChangedEvent(int lRow) {
            this.lRow = lRow;
        }
    } // __GridWrapper_SelChangedEvent

    /// <summary>
    /// Purpose: Provides event argument wrapper for AxGridWrapper.SEButtonClick event
    /// </summary>
    public class __GridWrapper_SEButonClickEvent {
        /// <summary>
        /// Purpose: Provides event argument for row of SEButtonClick event
        /// </summary>
        public int lRow;
        /// <summary>
        /// Purpose: Provides event argument for column of SEButtonClick event
        /// </summary>
        public int lCol;

        /// <summary>
        /// Purpose: Provides event argument wrapper for AxGridWrapper.SEButtonClick event
        /// Parameters: lRow - indicates the row of the cell containing the button
        /// lCol - indicates the column of the cell containing the button
        /// </summary>
        public __GridWrapper_SEButonClickEvent(int lRow, int lCol) {
            this.lRow = lRow;
            this.lCol = lCol;
        }
    } // __GridWrapper_SEButonClickEvent

    /// <summary>
    /// Multicasts events that the component used by AxGridWrapper
    /// notices to event subscribers on AxGridWrapper.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(
            System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class AxGridWrapperEventMulticaster : Eltelix.PIA.RE7.LO_SCWrap.__GridWrapper
    {
        /// <summary>
        /// All events are raised on this control, and it is passed as the sender. It is set once in
        /// the constructor and never replaced.
        /// </summary>
        private AxGridWrapper parent;

        /// <summary>
        /// Creates a new AxGridWrapperEventMulticaster that raises
        /// events on the given AxGridWrapper.
        /// </summary>
        public AxGridWrapperEventMulticaster(AxGridWrapper parent) {
            // No null check is made. A null parent would show up only as an exception at the first
            // event the grid fires.
            this.parent = parent;
        }

        /// <summary>
        /// Multicasts occurrences of AfterDeletion to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void AfterDeletion(int lNumRowsDeleted) {
            // No ref parameters here, so the argument only carries information outward and nothing
            // from the handlers returns to the grid.
            __GridWrapper_AfterDeletionEvent e =
                    new __GridWrapper_AfterDeletionEvent(lNumRowsDeleted);
            parent.RaiseOnAfterDeletion(parent, e);
        } // AfterDeletion
    
        /// <summary>
        /// Multicasts occurrences of AfterSort to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void AfterSort(int lColBeingSorted) {
            // The column number is one-way. A handler changing e.lColBeingSorted has no effect on
            // the grid.
            __GridWrapper_AfterSortEvent e =
                    new __GridWrapper_AfterSortEvent(lColBeingSorted);
            parent.RaiseOnAfterSort(parent, e);
        } // AfterSort
    
        /// <summary>
        /// Multicasts occurrences of BeforeSort to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void BeforeSort(int lColBeingSorted) {
            // BeforeSort takes its column by value and gives no cancel flag, so handlers cannot
            // stop or redirect the sort through this argument.
            __GridWrapper_BeforeSortEvent e =
                    new __GridWrapper_BeforeSortEvent(lColBeingSorted);
            parent.RaiseOnBeforeSort(parent, e);
        } // BeforeSort
    
        /// <summary>
        /// Multicasts occurrences of CellClick to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void CellClick(int lRow, int lCol, string sText) {
            // sText is handed over as received. Reassigning e.sText in a handler does not update
            // the cell.
            __GridWrapper_CellClickEvent e =
                    new __GridWrapper_CellClickEvent(lRow, lCol, sText);
            parent.RaiseOnCellClick(parent, e);
        } // CellClick
    
        /// <summary>
        /// Multicasts occurrences of CellGotFocus to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void CellGotFocus(int lRow, int lCol, string sContents) {
            // All three values are one-way. Only CellLostFocus among the focus events returns
            // anything.
            __GridWrapper_CellGotFocusEvent e =
                    new __GridWrapper_CellGotFocusEvent(lRow, lCol, sContents);
            parent.RaiseOnCellGotFocus(parent, e);
        } // CellGotFocus
    
        /// <summary>
        /// Multicasts occurrences of CellLostFocus to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void CellLostFocus(int lRow, int lCol, string sContents,
                                          ref bool bCancel) {
            // The grid's incoming bCancel value is copied into the argument first, so a handler
            // that does nothing hands back the grid's own value rather than resetting it to false.
            __GridWrapper_CellLostFocusEvent e =
                    new __GridWrapper_CellLostFocusEvent(lRow, lCol, sContents,
                                                         bCancel);
            parent.RaiseOnCellLostFocus(parent, e);
            // bCancel is passed by reference, and this write-back is the only way a handler's
            // cancel request reaches the grid. Dropping it would make setting e.bCancel have no
            // effect on the focus change.
            bCancel = e.bCancel;
        } // CellLostFocus

        /// <summary>
        /// Multicasts occurrences of CellSelChanged to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void CellSelChanged(int lRow, int lCol, int lPreviousRow,
                                           int lPreviousCol) {
            // Current and previous positions are both one-way. The constructor order is row,
            // column, previous row, previous column, and swapping any two here would mislabel them
            // for handlers.
            __GridWrapper_CellSelChangedEvent e =
                    new __GridWrapper_CellSelChangedEvent(lRow, lCol,
                                                          lPreviousRow,
                                                          lPreviousCol);
            parent.RaiseOnCellSelChanged(parent, e);
        } // CellSelChanged
    
        /// <summary>
        /// Multicasts occurrences of CheckBoxClick to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void CheckBoxClick(int lRow, int lCol, string sText) {
            // Same one-way shape as CellClick: the checkbox cell's text is reported, not written
            // back.
            __GridWrapper_CheckBoxClickEvent e =
                    new __GridWrapper_CheckBoxClickEvent(lRow, lCol, sText);
            parent.RaiseOnCheckBoxClick(parent, e);
        } // CheckBoxClick
    
        /// <summary>
        /// Multicasts occurrences of Click to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void Click(int lRow, int lCol) {
            // This forwards through RaiseOnClickEvent, not a RaiseOnClick member. Renames on the
            // parent must keep both sides matching.
            __GridWrapper_ClickEvent e =
                    new __GridWrapper_ClickEvent(lRow, lCol);
            parent.RaiseOnClickEvent(parent, e);
        } // Click
    
        /// <summary>
        /// Multicasts occurrences of DoubleClick to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void DoubleClick(int lRow, int lCol) {
            // Row and column are passed by value, so a handler cannot change which cell the grid
            // treats as double-clicked.
            __GridWrapper_DoubleClickEvent e =
                    new __GridWrapper_DoubleClickEvent(lRow, lCol);
            parent.RaiseOnDoubleClickEvent(parent, e);
        } // DoubleClick

        /// <summary>
        /// Multicasts occurrences of EditKeyDown to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void EditKeyDown(int lRow, int lCol,
                                        ref short keyCode, ref short shift) {
            // Row and column are passed by value, so changes to e.lRow or e.lCol are lost. Only
            // keyCode and shift are returned to the grid.
            __GridWrapper_EditKeyDownEvent e =
                    new __GridWrapper_EditKeyDownEvent(lRow, lCol, keyCode,
                                                       shift);
            parent.RaiseOnEditKeyDown(parent, e);
            // keyCode and shift are both copied back so the grid receives whatever the handlers
            // left in them. For example, setting e.keyCode to 0 hands 0 back in place of the
            // pressed key.
            keyCode = e.keyCode;
            shift = e.shift;
        } // EditKeyDown
    
        /// <summary>
        /// Multicasts occurrences of EditKeyPress to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void EditKeyPress(ref short keyAscii) {
            // keyAscii is the only value this event carries, and it is passed by reference, so the
            // argument object serves as both input and output.
            __GridWrapper_EditKeyPressEvent e =
                    new __GridWrapper_EditKeyPressEvent(keyAscii);
            parent.RaiseOnEditKeyPress(parent, e);
            // The grid receives the handlers' final keyAscii through this assignment. Leaving it
            // out would throw away any substitution a handler makes.
            keyAscii = e.keyAscii;
        } // EditKeyPress
    
        /// <summary>
        /// Multicasts occurrences of EditKeyUp to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void EditKeyUp(int lRow, int lCol, ref short keyCode,
                                      ref short shift) {
            // As in EditKeyDown, lRow and lCol are one-way, and only the key fields travel back.
            __GridWrapper_EditKeyUpEvent e =
                    new __GridWrapper_EditKeyUpEvent(lRow, lCol, keyCode, shift);
            parent.RaiseOnEditKeyUp(parent, e);
            // These copy-backs must stay after the raise call. Moved before it, they would return
            // the grid's own values and ignore every handler.
            keyCode = e.keyCode;
            shift = e.shift;
        } // EditKeyUp
    
        /// <summary>
        /// Multicasts occurrences of HeaderClick to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void HeaderClick(ref int lCol) {
            // Only lCol is passed by reference here. The argument object is the handlers' sole
            // channel for changing the column the grid acts on.
            __GridWrapper_HeaderClickEvent e =
                    new __GridWrapper_HeaderClickEvent(lCol);
            parent.RaiseOnHeaderClick(parent, e);
            // Without this copy back, a handler that changes e.lCol would change only its own
            // argument object, and the grid would keep the column it reported. For example, a
            // handler that sets e.lCol from 3 to 0 makes the grid continue with column 0.
            lCol = e.lCol;
        } // HeaderClick
    
        /// <summary>
        /// Multicasts occurrences of KeyDown to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void KeyDown(ref short keyCode, ref short shift) {
            // Unlike EditKeyDown, this event carries no cell position; it reports keys at grid
            // level, not inside a cell editor.
            __GridWrapper_KeyDownEvent e =
                    new __GridWrapper_KeyDownEvent(keyCode, shift);
            parent.RaiseOnKeyDownEvent(parent, e);
            // The write-back runs after all subscribers, so the value returned is the one set by
            // the last handler to change it.
            keyCode = e.keyCode;
            shift = e.shift;
        } // KeyDown
    
        /// <summary>
        /// Multicasts occurrences of KeyUp to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void KeyUp(ref short keyCode, ref short shift) {
            // keyCode and shift go into the argument and come back out, so handlers may rewrite
            // either one on release.
            __GridWrapper_KeyUpEvent e =
                    new __GridWrapper_KeyUpEvent(keyCode, shift);
            parent.RaiseOnKeyUpEvent(parent, e);
            keyCode = e.keyCode;
            shift = e.shift;
        } // KeyUp
    
        /// <summary>
        /// Multicasts occurrences of MouseDown to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void MouseDown(ref short button, ref short shift,
                                      ref float x, ref float y) {
            // All four mouse values are passed by reference and copied into the argument in the
            // same order the constructor declares them: button, shift, x, then y.
            __GridWrapper_MouseDownEvent e =
                    new __GridWrapper_MouseDownEvent(button, shift, x, y);
            parent.RaiseOnMouseDownEvent(parent, e);
            // Each ref parameter must be assigned back one by one. Any field left out here would
            // silently ignore a handler's change to it.
            button = e.button;
            shift = e.shift;
            x = e.x;
            y = e.y;
        } // MouseDown
    
        /// <summary>
        /// Multicasts occurrences of MouseEnter to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void MouseEnter(int lRow, int lCol) {
            // Enter and exit carry only the cell position and return nothing.
            __GridWrapper_MouseEnterEvent e =
                    new __GridWrapper_MouseEnterEvent(lRow, lCol);
            parent.RaiseOnMouseEnterEvent(parent, e);
        } // MouseEnter
    
        /// <summary>
        /// Multicasts occurrences of MouseExit to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void MouseExit(int lRow, int lCol) {
            // This one calls RaiseOnMouseExit without the "Event" suffix that MouseEnter's raiser
            // has. The names here must follow the parent exactly.
            __GridWrapper_MouseExitEvent e =
                    new __GridWrapper_MouseExitEvent(lRow, lCol);
            parent.RaiseOnMouseExit(parent, e);
        } // MouseExit
    
        /// <summary>
        /// Multicasts occurrences of MouseUp to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void MouseUp(ref short button, ref short shift,
                                    ref float x, ref float y) {
            // The same in-and-out pattern as MouseDown. The four values are copied in, and the
            // possibly changed values are copied back after the raise.
            __GridWrapper_MouseUpEvent e =
                    new __GridWrapper_MouseUpEvent(button, shift, x, y);
            parent.RaiseOnMouseUpEvent(parent, e);
            // The write-back order is not significant, since each assignment touches a separate
            // ref parameter.
            button = e.button;
            shift = e.shift;
            x = e.x;
            y = e.y;
        } // MouseUp
    
        /// <summary>
        /// Multicasts occurrences of PreDeleteRows to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void PreDeleteRows(int lDeleteRow, ref bool bCancel) {
            // As with CellLostFocus, the grid's starting bCancel goes into the argument, so "no
            // handler" or "handler left it alone" both return the original value unchanged.
            __GridWrapper_PreDeleteRowsEvent e =
                    new __GridWrapper_PreDeleteRowsEvent(lDeleteRow, bCancel);
            parent.RaiseOnPreDeleteRows(parent, e);
            // The grid reads this ref parameter after the call returns. Only a value left in
            // e.bCancel once every subscriber has run gets back to the grid. If several handlers
            // are attached, the last write wins.
            bCancel = e.bCancel;
        } // PreDeleteRows
    
        /// <summary>
        /// Multicasts occurrences of RowSelectorClick to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void RowSelectorClick(int lRow) {
            // lRow arrives by value, so a handler's change to e.lRow stays inside the argument and
            // does not reach the grid.
            __GridWrapper_RowSelectorClickEvent e =
                    new __GridWrapper_RowSelectorClickEvent(lRow);
            parent.RaiseOnRowSelectorClick(parent, e);
        } // RowSelectorClick
    
        /// <summary>
        /// Multicasts occurrences of SelChanged to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void SelChanged(int lRow) {
            // A one-way notification that carries only the row.
            __GridWrapper_SelChangedEvent e =
                    new __GridWrapper_SelChangedEvent(lRow);
            parent.RaiseOnSelChanged(parent, e);
        } // SelChanged
    
        /// <summary>
        /// Multicasts occurrences of SEButonClick to event subscribers
        /// on AxGridWrapper.
        /// </summary>
        public virtual void SEButonClick(int lRow, int lCol) {
            // The spelling "SEButon" is used throughout: the method, the argument class and the
            // raiser. It has to match the grid's interface member for the callback to bind.
            __GridWrapper_SEButonClickEvent e =
                    new __GridWrapper_SEButonClickEvent(lRow, lCol);
            parent.RaiseOnSEButonClick(parent, e);
        } // SEButonClick
    } // AxGridWrapperEventMulticaster
} // AxEltelix.PIA.RE7.LO_SCWrap
