/*
 * Defines the argument objects and the event sink for the date picker control. A DDTPickerEvents
 * callback enters an AxDTPickerEventMulticaster method, which packs its parameters into one of the
 * argument classes declared here and passes it to the matching RaiseOn method of the AxDTPicker it
 * was built with. After that call returns, the method copies selected fields back into its ref or
 * out parameters, so values left in the argument object reach the caller. Which fields make that
 * return trip differs by event and is noted on each method.
 */
namespace AxMicrosoft.PIA.MSComCtl2
{
    using System.ComponentModel;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;
    using Microsoft.PIA.MSComCtl2;
    using System;

    /// <summary>
    /// Holds one OLE drop's arguments in public, writable fields. OLEDragDrop reads every field
    /// back after the raise, so a new data object or effect placed here is what the caller
    /// receives.
    /// </summary>
    public class DDTPickerEvents_OLEDragDropEvent
    {
        public Microsoft.PIA.MSComCtl2.DataObject data;
        public int effect;
        public short button;
        public short shift;
        public float x;
        public float y;

        public DDTPickerEvents_OLEDragDropEvent(Microsoft.PIA.MSComCtl2.DataObject data, int effect, short button, short shift, float x, float y)
        {
            this.data = data;
            this.effect = effect;
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    /// <summary>
    /// Holds the same fields as the drop event, plus state. OLEDragOver copies all seven back,
    /// state included.
    /// </summary>
    public class DDTPickerEvents_OLEDragOverEvent
    {
        public Microsoft.PIA.MSComCtl2.DataObject data;
        public int effect;
        public short button;
        public short shift;
        public float x;
        public float y;
        public short state;

        public DDTPickerEvents_OLEDragOverEvent(Microsoft.PIA.MSComCtl2.DataObject data, int effect, short button, short shift, float x, float y, short state)
        {
            this.data = data;
            this.effect = effect;
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
            this.state = state;
        }
    }

    /// <summary>
    /// Holds only the effect. OLECompleteDrag copies it back after the raise.
    /// </summary>
    public class DDTPickerEvents_OLECompleteDragEvent
    {
        public int effect;

        public DDTPickerEvents_OLECompleteDragEvent(int effect)
        {
            this.effect = effect;
        }
    }

    /// <summary>
    /// Holds the data object and the requested format. OLESetData copies both back.
    /// </summary>
    public class DDTPickerEvents_OLESetDataEvent
    {
        public Microsoft.PIA.MSComCtl2.DataObject data;
        public short dataFormat;

        public DDTPickerEvents_OLESetDataEvent(Microsoft.PIA.MSComCtl2.DataObject data, short dataFormat)
        {
            this.data = data;
            this.dataFormat = dataFormat;
        }
    }

    /// <summary>
    /// Holds the effect and the defaultCursors flag, both of which OLEGiveFeedback returns to the
    /// caller.
    /// </summary>
    public class DDTPickerEvents_OLEGiveFeedbackEvent
    {
        public int effect;
        public bool defaultCursors;

        public DDTPickerEvents_OLEGiveFeedbackEvent(int effect, bool defaultCursors)
        {
            this.effect = effect;
            this.defaultCursors = defaultCursors;
        }
    }

    /// <summary>
    /// Holds the data object and allowedEffects. OLEStartDrag copies both back.
    /// </summary>
    public class DDTPickerEvents_OLEStartDragEvent
    {
        public Microsoft.PIA.MSComCtl2.DataObject data;
        public int allowedEffects;

        public DDTPickerEvents_OLEStartDragEvent(Microsoft.PIA.MSComCtl2.DataObject data, int allowedEffects)
        {
            this.data = data;
            this.allowedEffects = allowedEffects;
        }
    }

    /// <summary>
    /// Position here is in ints, whereas the OLE events use floats. The mouse methods take their
    /// parameters by value and never read this object back, so changing its fields does not reach
    /// the caller.
    /// </summary>
    public class DDTPickerEvents_MouseUpEvent
    {
        public short button;
        public short shift;
        public int x;
        public int y;

        public DDTPickerEvents_MouseUpEvent(short button, short shift, int x, int y)
        {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    public class DDTPickerEvents_MouseMoveEvent
    {
        public short button;
        public short shift;
        public int x;
        public int y;

        public DDTPickerEvents_MouseMoveEvent(short button, short shift, int x, int y)
        {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    public class DDTPickerEvents_MouseDownEvent
    {
        public short button;
        public short shift;
        public int x;
        public int y;

        public DDTPickerEvents_MouseDownEvent(short button, short shift, int x, int y)
        {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    /// <summary>
    /// KeyPress returns keyAscii through its ref parameter, so a value written to it here replaces
    /// the caller's key.
    /// </summary>
    public class DDTPickerEvents_KeyPressEvent
    {
        public short keyAscii;

        public DDTPickerEvents_KeyPressEvent(short keyAscii)
        {
            this.keyAscii = keyAscii;
        }
    }

    /// <summary>
    /// KeyUp returns only keyCode. Its shift parameter is passed by value, so a change to shift
    /// stays inside this object.
    /// </summary>
    public class DDTPickerEvents_KeyUpEvent
    {
        public short keyCode;
        public short shift;

        public DDTPickerEvents_KeyUpEvent(short keyCode, short shift)
        {
            this.keyCode = keyCode;
            this.shift = shift;
        }
    }

    public class DDTPickerEvents_KeyDownEvent
    {
        public short keyCode;
        public short shift;

        public DDTPickerEvents_KeyDownEvent(short keyCode, short shift)
        {
            this.keyCode = keyCode;
            this.shift = shift;
        }
    }

    /// <summary>
    /// The constructor leaves size at 0. FormatSize hands that 0 back through its out parameter
    /// unless something assigns size during the raise.
    /// </summary>
    public class DDTPickerEvents_FormatSizeEvent
    {
        public string callbackField;
        public short size;

        public DDTPickerEvents_FormatSizeEvent(string callbackField)
        {
            this.callbackField = callbackField;
        }
    }

    /// <summary>
    /// formattedString starts as null. Format returns null through its out parameter unless it is
    /// set during the raise.
    /// </summary>
    public class DDTPickerEvents_FormatEvent
    {
        public string callbackField;
        public string formattedString;

        public DDTPickerEvents_FormatEvent(string callbackField)
        {
            this.callbackField = callbackField;
        }
    }

    /// <summary>
    /// CallbackKeyDown returns only callbackDate. keyCode, shift and callbackField are inputs only.
    /// </summary>
    public class DDTPickerEvents_CallbackKeyDownEvent
    {
        public short keyCode;
        public short shift;
        public string callbackField;
        public DateTime callbackDate;

        public DDTPickerEvents_CallbackKeyDownEvent(short keyCode, short shift, string callbackField, System.DateTime callbackDate)
        {
            this.keyCode = keyCode;
            this.shift = shift;
            this.callbackField = callbackField;
            this.callbackDate = callbackDate;
        }
    }

    /// <summary>
    /// Implements DDTPickerEvents for one AxDTPicker that is fixed at construction. Each callback
    /// creates a fresh argument object, so no state survives between calls apart from the parent
    /// reference.
    /// </summary>
    public class AxDTPickerEventMulticaster : DDTPickerEvents
    {
        private AxDTPicker parent;

        public AxDTPickerEventMulticaster(AxDTPicker parent)
        {
            this.parent = parent;
        }

        /// <summary>
        /// For example, if effect arrives as 1 and e.effect is 0 when the raise returns, the
        /// caller's effect becomes 0. The other five parameters are reassigned the same way,
        /// whether or not they changed.
        /// </summary>
        public virtual void OLEDragDrop(ref Microsoft.PIA.MSComCtl2.DataObject data, ref int effect, ref short button, ref short shift, ref float x, ref float y)
        {
            DDTPickerEvents_OLEDragDropEvent e = new DDTPickerEvents_OLEDragDropEvent(data, effect, button, shift, x, y);
            this.parent.RaiseOnOLEDragDrop(this.parent, e);
            data = e.data;
            effect = e.effect;
            button = e.button;
            shift = e.shift;
            x = e.x;
            y = e.y;
        }

        /// <summary>
        /// Follows the same round trip as OLEDragDrop, with state as a seventh value copied back.
        /// </summary>
        public virtual void OLEDragOver(ref Microsoft.PIA.MSComCtl2.DataObject data, ref int effect, ref short button, ref short shift, ref float x, ref float y, ref short state)
        {
            DDTPickerEvents_OLEDragOverEvent e = new DDTPickerEvents_OLEDragOverEvent(data, effect, button, shift, x, y, state);
            this.parent.RaiseOnOLEDragOver(this.parent, e);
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
            DDTPickerEvents_OLECompleteDragEvent e = new DDTPickerEvents_OLECompleteDragEvent(effect);
            this.parent.RaiseOnOLECompleteDrag(this.parent, e);
            effect = e.effect;
        }

        public virtual void OLESetData(ref Microsoft.PIA.MSComCtl2.DataObject data, ref short dataFormat)
        {
            DDTPickerEvents_OLESetDataEvent e = new DDTPickerEvents_OLESetDataEvent(data, dataFormat);
            this.parent.RaiseOnOLESetData(this.parent, e);
            data = e.data;
            dataFormat = e.dataFormat;
        }

        public virtual void OLEGiveFeedback(ref int effect, ref bool defaultCursors)
        {
            DDTPickerEvents_OLEGiveFeedbackEvent e = new DDTPickerEvents_OLEGiveFeedbackEvent(effect, defaultCursors);
            this.parent.RaiseOnOLEGiveFeedback(this.parent, e);
            effect = e.effect;
            defaultCursors = e.defaultCursors;
        }

        public virtual void OLEStartDrag(ref Microsoft.PIA.MSComCtl2.DataObject data, ref int allowedEffects)
        {
            DDTPickerEvents_OLEStartDragEvent e = new DDTPickerEvents_OLEStartDragEvent(data, allowedEffects);
            this.parent.RaiseOnOLEStartDrag(this.parent, e);
            data = e.data;
            allowedEffects = e.allowedEffects;
        }

        /// <summary>
        /// Takes no ref parameters, so the raise can only observe the event. MouseMove and
        /// MouseDown behave the same way.
        /// </summary>
        public virtual void MouseUp(short button, short shift, int x, int y)
        {
            DDTPickerEvents_MouseUpEvent e = new DDTPickerEvents_MouseUpEvent(button, shift, x, y);
            this.parent.RaiseOnMouseUpEvent(this.parent, e);
        }

        public virtual void MouseMove(short button, short shift, int x, int y)
        {
            DDTPickerEvents_MouseMoveEvent e = new DDTPickerEvents_MouseMoveEvent(button, shift, x, y);
            this.parent.RaiseOnMouseMoveEvent(this.parent, e);
        }

        public virtual void MouseDown(short button, short shift, int x, int y)
        {
            DDTPickerEvents_MouseDownEvent e = new DDTPickerEvents_MouseDownEvent(button, shift, x, y);
            this.parent.RaiseOnMouseDownEvent(this.parent, e);
        }

        /// <summary>
        /// Whatever keyAscii holds after the raise becomes the caller's key value.
        /// </summary>
        public virtual void KeyPress(ref short keyAscii)
        {
            DDTPickerEvents_KeyPressEvent e = new DDTPickerEvents_KeyPressEvent(keyAscii);
            this.parent.RaiseOnKeyPressEvent(this.parent, e);
            keyAscii = e.keyAscii;
        }

        /// <summary>
        /// Only keyCode is a ref parameter, so only it is written back. KeyDown has the same shape.
        /// </summary>
        public virtual void KeyUp(ref short keyCode, short shift)
        {
            DDTPickerEvents_KeyUpEvent e = new DDTPickerEvents_KeyUpEvent(keyCode, shift);
            this.parent.RaiseOnKeyUpEvent(this.parent, e);
            keyCode = e.keyCode;
        }

        public virtual void KeyDown(ref short keyCode, short shift)
        {
            DDTPickerEvents_KeyDownEvent e = new DDTPickerEvents_KeyDownEvent(keyCode, shift);
            this.parent.RaiseOnKeyDownEvent(this.parent, e);
            keyCode = e.keyCode;
        }

        /// <summary>
        /// Events with no arguments get a new empty EventArgs. Click, DropDown, CloseUp and Change
        /// follow this too.
        /// </summary>
        public virtual void DblClick()
        {
            EventArgs e = new EventArgs();
            this.parent.RaiseOnDblClick(this.parent, e);
        }

        public virtual void Click()
        {
            EventArgs e = new EventArgs();
            this.parent.RaiseOnClickEvent(this.parent, e);
        }

        /// <summary>
        /// An out parameter must be assigned on every path, so size always receives e.size. That is
        /// 0 when the raise leaves it unset.
        /// </summary>
        public virtual void FormatSize(string callbackField, out short size)
        {
            DDTPickerEvents_FormatSizeEvent e = new DDTPickerEvents_FormatSizeEvent(callbackField);
            this.parent.RaiseOnFormatSize(this.parent, e);
            size = e.size;
        }

        /// <summary>
        /// formattedString receives e.formattedString, which is null when the raise leaves it
        /// unset.
        /// </summary>
        public virtual void Format(string callbackField, out string formattedString)
        {
            DDTPickerEvents_FormatEvent e = new DDTPickerEvents_FormatEvent(callbackField);
            this.parent.RaiseOnFormatEvent(this.parent, e);
            formattedString = e.formattedString;
        }

        public virtual void DropDown()
        {
            EventArgs e = new EventArgs();
            this.parent.RaiseOnDropDown(this.parent, e);
        }

        public virtual void CloseUp()
        {
            EventArgs e = new EventArgs();
            this.parent.RaiseOnCloseUp(this.parent, e);
        }

        public virtual void Change()
        {
            EventArgs e = new EventArgs();
            this.parent.RaiseOnChange(this.parent, e);
        }

        /// <summary>
        /// keyCode, shift and callbackField go in by value. Only callbackDate comes back through
        /// ref.
        /// </summary>
        public virtual void CallbackKeyDown(short keyCode, short shift, string callbackField, ref System.DateTime callbackDate)
        {
            DDTPickerEvents_CallbackKeyDownEvent e = new DDTPickerEvents_CallbackKeyDownEvent(keyCode, shift, callbackField, callbackDate);
            this.parent.RaiseOnCallbackKeyDown(this.parent, e);
            callbackDate = e.callbackDate;
        }
    }
}
