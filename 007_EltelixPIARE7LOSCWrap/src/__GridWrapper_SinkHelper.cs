/*
 * Receives grid events through the __GridWrapper interface and forwards each one to a matching
 * delegate field so managed code can react to them. Each event method checks its own delegate and,
 * when one is attached, calls it with the same arguments. Ref arguments pass straight through, so
 * a handler's changes reach the event's caller. When a delegate is null the event is dropped and
 * ref arguments keep their incoming values. The delegate fields and m_dwCookie are public, so
 * handlers are attached or detached by assigning these fields from outside the class.
 */
#pragma warning disable CS0108 // 'member' hides inherited member; missing new keyword
#pragma warning disable CS0114 // 'member1' hides inherited member 'member2'. To make the current member override that implementation, add the override keyword. Otherwise add the new keyword.

namespace Eltelix.PIA.RE7.LO_SCWrap {

using global::System;
using global::System.Runtime.InteropServices;

    /// <summary>
    /// FHidden marks the type as hidden in its type library, and ClassInterfaceType.None stops COM
    /// from generating a class interface, so COM clients reach this object only through the
    /// interfaces it implements, here __GridWrapper.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class __GridWrapper_SinkHelper : __GridWrapper
    {
        /// <summary>
        /// Internal, so only code in this assembly can create a sink.
        /// </summary>
        internal __GridWrapper_SinkHelper()
        {
            // C# would already leave these fields at 0 and null; the explicit assignments show
            // that a new sink starts with no handler attached, so every event is ignored until a
            // field is set.
            this.m_dwCookie = 0;
            this.m_AfterDeletionDelegate = null;
            this.m_AfterSortDelegate = null;
            this.m_BeforeSortDelegate = null;
            this.m_CellClickDelegate = null;
            this.m_CellGotFocusDelegate = null;
            this.m_CellLostFocusDelegate = null;
            this.m_CellSelChangedDelegate = null;
            this.m_CheckBoxClickDelegate = null;
            this.m_ClickDelegate = null;
            this.m_DoubleClickDelegate = null;
            this.m_EditKeyDownDelegate = null;
            this.m_EditKeyPressDelegate = null;
            this.m_EditKeyUpDelegate = null;
            this.m_HeaderClickDelegate = null;
            this.m_KeyDownDelegate = null;
            this.m_KeyUpDelegate = null;
            this.m_MouseDownDelegate = null;
            this.m_MouseEnterDelegate = null;
            this.m_MouseExitDelegate = null;
            this.m_MouseUpDelegate = null;
            this.m_PreDeleteRowsDelegate = null;
            this.m_RowSelectorClickDelegate = null;
            this.m_SelChangedDelegate = null;
            this.m_SEButonClickDelegate = null;
        }

        /// <summary>
        /// Every event method follows this pattern: a null check on its delegate, then a call with
        /// the arguments unchanged; with no handler the call does nothing and returns normally.
        /// </summary>
        public void AfterDeletion(int num)
        {
            if (m_AfterDeletionDelegate != null)
                m_AfterDeletionDelegate(num);
        }

        public void AfterSort(int col)
        {
            if (m_AfterSortDelegate != null)
                m_AfterSortDelegate(col);
        }

        public void BeforeSort(int col)
        {
            if (m_BeforeSortDelegate != null)
                m_BeforeSortDelegate(col);
        }

        /// <summary>
        /// The row, column and szPath values reach the handler exactly as received; for example
        /// CellClick(3, 2, p) calls the handler with 3, 2 and p.
        /// </summary>
        public void CellClick(int row, int col, string szPath)
        {
            if (m_CellClickDelegate != null)
                m_CellClickDelegate(row, col, szPath);
        }

        public void CellGotFocus(int row, int col, string szPath)
        {
            if (m_CellGotFocusDelegate != null)
                m_CellGotFocusDelegate(row, col, szPath);
        }

        /// <summary>
        /// pbCancel is passed by reference, so whatever the handler writes to it is what the caller
        /// of CellLostFocus sees afterwards; with no handler it keeps the caller's value.
        /// </summary>
        public void CellLostFocus(int row, int col, string szPath, ref bool pbCancel)
        {
            if (m_CellLostFocusDelegate != null)
                m_CellLostFocusDelegate(row, col, szPath, ref pbCancel);
        }

        /// <summary>
        /// Both corners are forwarded in order, so CellSelChanged(2, 1, 5, 3) reaches the handler
        /// as nRow0 2, nCol0 1, nRow1 5, nCol1 3.
        /// </summary>
        public void CellSelChanged(int nRow0, int nCol0, int nRow1, int nCol1)
        {
            if (m_CellSelChangedDelegate != null)
                m_CellSelChangedDelegate(nRow0, nCol0, nRow1, nCol1);
        }

        public void CheckBoxClick(int row, int col, string szPath)
        {
            if (m_CheckBoxClickDelegate != null)
                m_CheckBoxClickDelegate(row, col, szPath);
        }

        public void Click(int row, int col)
        {
            if (m_ClickDelegate != null)
                m_ClickDelegate(row, col);
        }

        public void DoubleClick(int row, int col)
        {
            if (m_DoubleClickDelegate != null)
                m_DoubleClickDelegate(row, col);
        }

        /// <summary>
        /// keyCode and shift go by reference, letting the handler replace them before control
        /// returns to the caller; row and col are copies.
        /// </summary>
        public void EditKeyDown(int row, int col, ref short keyCode, ref short shift)
        {
            if (m_EditKeyDownDelegate != null)
                m_EditKeyDownDelegate(row, col, ref keyCode, ref shift);
        }

        /// <summary>
        /// Only the key value is passed; unlike EditKeyDown and EditKeyUp, no row or column is
        /// given.
        /// </summary>
        public void EditKeyPress(ref short keyAscii)
        {
            if (m_EditKeyPressDelegate != null)
                m_EditKeyPressDelegate(ref keyAscii);
        }

        public void EditKeyUp(int row, int col, ref short keyCode, ref short shift)
        {
            if (m_EditKeyUpDelegate != null)
                m_EditKeyUpDelegate(row, col, ref keyCode, ref shift);
        }

        /// <summary>
        /// nCol is by reference: if the caller passes 4 and the handler sets it to 6, the caller
        /// reads 6 on return.
        /// </summary>
        public void HeaderClick(ref int nCol)
        {
            if (m_HeaderClickDelegate != null)
                m_HeaderClickDelegate(ref nCol);
        }

        public void KeyDown(ref short keyCode, ref short shift)
        {
            if (m_KeyDownDelegate != null)
                m_KeyDownDelegate(ref keyCode, ref shift);
        }

        public void KeyUp(ref short keyCode, ref short shift)
        {
            if (m_KeyUpDelegate != null)
                m_KeyUpDelegate(ref keyCode, ref shift);
        }

        /// <summary>
        /// All four values are by reference, so a handler may rewrite button, shift or the x and y
        /// coordinates and the caller sees the new values; MouseUp below has the same shape.
        /// </summary>
        public void MouseDown(ref short button, ref short shift, ref float x, ref float y)
        {
            if (m_MouseDownDelegate != null)
                m_MouseDownDelegate(ref button, ref shift, ref x, ref y);
        }

        /// <summary>
        /// MouseEnter and MouseExit pass row and column by value, so handler changes to them are
        /// not returned.
        /// </summary>
        public void MouseEnter(int wRow0, int wCol0)
        {
            if (m_MouseEnterDelegate != null)
                m_MouseEnterDelegate(wRow0, wCol0);
        }

        public void MouseExit(int wRow1, int wCol1)
        {
            if (m_MouseExitDelegate != null)
                m_MouseExitDelegate(wRow1, wCol1);
        }

        public void MouseUp(ref short button, ref short shift, ref float x, ref float y)
        {
            if (m_MouseUpDelegate != null)
                m_MouseUpDelegate(ref button, ref shift, ref x, ref y);
        }

        /// <summary>
        /// As with CellLostFocus, pbCancel returns whatever the handler leaves in it; nRow is a
        /// plain copy.
        /// </summary>
        public void PreDeleteRows(int nRow, ref bool pbCancel)
        {
            if (m_PreDeleteRowsDelegate != null)
                m_PreDeleteRowsDelegate(nRow, ref pbCancel);
        }

        public void RowSelectorClick(int row)
        {
            if (m_RowSelectorClickDelegate != null)
                m_RowSelectorClickDelegate(row);
        }

        public void SelChanged(int row)
        {
            if (m_SelChangedDelegate != null)
                m_SelChangedDelegate(row);
        }

        /// <summary>
        /// The method and its delegate keep the SEButon spelling, so handlers must be attached to
        /// m_SEButonClickDelegate under that exact name.
        /// </summary>
        public void SEButonClick(int row, int col)
        {
            if (m_SEButonClickDelegate != null)
                m_SEButonClickDelegate(row, col);
        }

        /// <summary>
        /// Set to 0 by the constructor and not read or written anywhere else in this class.
        /// </summary>
        public int m_dwCookie;
        /// <summary>
        /// Assigning one of these fields replaces whatever handler it held, and setting it back to
        /// null stops the matching event from reaching managed code.
        /// </summary>
        public __GridWrapper_AfterDeletionEventHandler m_AfterDeletionDelegate;
        public __GridWrapper_AfterSortEventHandler m_AfterSortDelegate;
        public __GridWrapper_BeforeSortEventHandler m_BeforeSortDelegate;
        public __GridWrapper_CellClickEventHandler m_CellClickDelegate;
        public __GridWrapper_CellGotFocusEventHandler m_CellGotFocusDelegate;
        public __GridWrapper_CellLostFocusEventHandler m_CellLostFocusDelegate;
        public __GridWrapper_CellSelChangedEventHandler m_CellSelChangedDelegate;
        public __GridWrapper_CheckBoxClickEventHandler m_CheckBoxClickDelegate;
        public __GridWrapper_ClickEventHandler m_ClickDelegate;
        public __GridWrapper_DoubleClickEventHandler m_DoubleClickDelegate;
        public __GridWrapper_EditKeyDownEventHandler m_EditKeyDownDelegate;
        public __GridWrapper_EditKeyPressEventHandler m_EditKeyPressDelegate;
        public __GridWrapper_EditKeyUpEventHandler m_EditKeyUpDelegate;
        public __GridWrapper_HeaderClickEventHandler m_HeaderClickDelegate;
        public __GridWrapper_KeyDownEventHandler m_KeyDownDelegate;
        public __GridWrapper_KeyUpEventHandler m_KeyUpDelegate;
        public __GridWrapper_MouseDownEventHandler m_MouseDownDelegate;
        public __GridWrapper_MouseEnterEventHandler m_MouseEnterDelegate;
        public __GridWrapper_MouseExitEventHandler m_MouseExitDelegate;
        public __GridWrapper_MouseUpEventHandler m_MouseUpDelegate;
        public __GridWrapper_PreDeleteRowsEventHandler m_PreDeleteRowsDelegate;
        public __GridWrapper_RowSelectorClickEventHandler m_RowSelectorClickDelegate;
        public __GridWrapper_SelChangedEventHandler m_SelChangedDelegate;
        public __GridWrapper_SEButonClickEventHandler m_SEButonClickDelegate;
    }
}
