/*
 * Forwards each callback of the month view's event interface to the owning AxMonthView. Every
 * method packs its arguments into an event object and calls the matching Raise method on the
 * parent, passing the parent as sender. For ref or out parameters, it then copies the object's
 * fields back to the caller. Handlers can therefore change values such as drag effects, key codes
 * or the cancel flag, and the caller reads the changed values.
 */
using System.Windows.Forms;
using System.ComponentModel;
using System.Security.Permissions;

namespace AxMicrosoft.PIA.MSComCtl2 {
    public class AxMonthViewEventMulticaster : Microsoft.PIA.MSComCtl2.DMonthViewEvents
    {
        /// <summary>
        /// Owner whose Raise methods receive every event; it is set only in the constructor, and
        /// each callback dereferences it without a check.
        /// </summary>
        AxMonthView parent;
        public AxMonthViewEventMulticaster(AxMonthView parent)
        {
            this.parent = parent;
        }
        public virtual void OLEDragDrop(ref Microsoft.PIA.MSComCtl2.DataObject data, ref int effect, ref short button, ref short shift, ref float x, ref float y)
        {
            // The fields are read back only after the Raise call returns, so whatever a handler
            // assigned to any of the six values is what the caller sees.
            DMonthViewEvents_OLEDragDropEvent e = new DMonthViewEvents_OLEDragDropEvent(data, effect, button, shift, x, y);
            parent.RaiseOnOLEDragDrop(parent, e);
            data = e.data;
            effect = e.effect;
            button = e.button;
            shift = e.shift;
            x = e.x;
            y = e.y;
        }
        /// <summary>
        /// Follows the same pattern as OLEDragDrop, with an extra state value that is also copied
        /// back after the handlers run.
        /// </summary>
        public virtual void OLEDragOver(ref Microsoft.PIA.MSComCtl2.DataObject data, ref int effect, ref short button, ref short shift, ref float x, ref float y, ref short state)
        {
            DMonthViewEvents_OLEDragOverEvent e = new DMonthViewEvents_OLEDragOverEvent(data, effect, button, shift, x, y, state);
            parent.RaiseOnOLEDragOver(parent, e);
            data = e.data;
            effect = e.effect;
            button = e.button;
            shift = e.shift;
            x = e.x;
            y = e.y;
            state = e.state;
        }
        public virtual void OLECompleteDrag(ref int effect)
        {
            DMonthViewEvents_OLECompleteDragEvent e = new DMonthViewEvents_OLECompleteDragEvent(effect);
            parent.RaiseOnOLECompleteDrag(parent, e);
            effect = e.effect;
        }
        public virtual void OLESetData(ref Microsoft.PIA.MSComCtl2.DataObject data, ref short dataFormat)
        {
            DMonthViewEvents_OLESetDataEvent e = new DMonthViewEvents_OLESetDataEvent(data, dataFormat);
            parent.RaiseOnOLESetData(parent, e);
            data = e.data;
            dataFormat = e.dataFormat;
        }
        public virtual void OLEGiveFeedback(ref int effect, ref bool defaultCursors)
        {
            DMonthViewEvents_OLEGiveFeedbackEvent e = new DMonthViewEvents_OLEGiveFeedbackEvent(effect, defaultCursors);
            parent.RaiseOnOLEGiveFeedback(parent, e);
            effect = e.effect;
            defaultCursors = e.defaultCursors;
        }
        public virtual void OLEStartDrag(ref Microsoft.PIA.MSComCtl2.DataObject data, ref int allowedEffects)
        {
            DMonthViewEvents_OLEStartDragEvent e = new DMonthViewEvents_OLEStartDragEvent(data, allowedEffects);
            parent.RaiseOnOLEStartDrag(parent, e);
            data = e.data;
            allowedEffects = e.allowedEffects;
        }
        /// <summary>
        /// Mouse arguments arrive by value, so changes a handler makes to the event object never
        /// reach the caller; the Move and Down variants behave the same way.
        /// </summary>
        public virtual void MouseUp(short button, short shift, int x, int y)
        {
            DMonthViewEvents_MouseUpEvent e = new DMonthViewEvents_MouseUpEvent(button, shift, x, y);
            parent.RaiseOnMouseUpEvent(parent, e);
        }
        public virtual void MouseMove(short button, short shift, int x, int y)
        {
            DMonthViewEvents_MouseMoveEvent e = new DMonthViewEvents_MouseMoveEvent(button, shift, x, y);
            parent.RaiseOnMouseMoveEvent(parent, e);
        }
        public virtual void MouseDown(short button, short shift, int x, int y)
        {
            DMonthViewEvents_MouseDownEvent e = new DMonthViewEvents_MouseDownEvent(button, shift, x, y);
            parent.RaiseOnMouseDownEvent(parent, e);
        }
        public virtual void KeyPress(ref short keyAscii)
        {
            DMonthViewEvents_KeyPressEvent e = new DMonthViewEvents_KeyPressEvent(keyAscii);
            parent.RaiseOnKeyPressEvent(parent, e);
            keyAscii = e.keyAscii;
        }
        /// <summary>
        /// Only keyCode is written back, because shift is passed by value and a handler's change to
        /// e.shift is dropped; KeyDown follows the same rule.
        /// </summary>
        public virtual void KeyUp(ref short keyCode, short shift)
        {
            DMonthViewEvents_KeyUpEvent e = new DMonthViewEvents_KeyUpEvent(keyCode, shift);
            parent.RaiseOnKeyUpEvent(parent, e);
            keyCode = e.keyCode;
        }
        public virtual void KeyDown(ref short keyCode, short shift)
        {
            DMonthViewEvents_KeyDownEvent e = new DMonthViewEvents_KeyDownEvent(keyCode, shift);
            parent.RaiseOnKeyDownEvent(parent, e);
            keyCode = e.keyCode;
        }
        /// <summary>
        /// Double-click and click carry no data, so each raises a fresh empty EventArgs.
        /// </summary>
        public virtual void DblClick()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnDblClick(parent, e);
        }
        public virtual void Click()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnClickEvent(parent, e);
        }
        /// <summary>
        /// The event constructor never sets cancel, so it starts false. For example, a handler that
        /// only reads startDate leaves cancel false, and the change is reported as not cancelled.
        /// </summary>
        public virtual void SelChange(System.DateTime startDate, System.DateTime endDate, out bool cancel)
        {
            DMonthViewEvents_SelChangeEvent e = new DMonthViewEvents_SelChangeEvent(startDate, endDate);
            parent.RaiseOnSelChange(parent, e);
            cancel = e.cancel;
        }
        /// <summary>
        /// The caller's array reference goes into the event, so a handler can fill its elements in
        /// place or assign a new array to e.state; either way the caller receives e.state.
        /// </summary>
        public virtual void GetDayBold(System.DateTime startDate, short count, ref bool[] state)
        {
            DMonthViewEvents_GetDayBoldEvent e = new DMonthViewEvents_GetDayBoldEvent(startDate, count, state);
            parent.RaiseOnGetDayBold(parent, e);
            state = e.state;
        }
        /// <summary>
        /// Date clicks pass only the date by value, so nothing flows back to the caller.
        /// </summary>
        public virtual void DateDblClick(System.DateTime dateDblClicked)
        {
            DMonthViewEvents_DateDblClickEvent e = new DMonthViewEvents_DateDblClickEvent(dateDblClicked);
            parent.RaiseOnDateDblClick(parent, e);
        }
        public virtual void DateClick(System.DateTime dateClicked)
        {
            DMonthViewEvents_DateClickEvent e = new DMonthViewEvents_DateClickEvent(dateClicked);
            parent.RaiseOnDateClick(parent, e);
        }
    }
}
