/*
 * Carries the ActiveX up-down control's event calls into .NET events. AxUpDownEventMulticaster
 * implements the DUpDownEvents sink interface. For each call it packs the arguments into one of
 * the argument classes here and hands that to the matching RaiseOn… method of its parent AxUpDown.
 * For calls with ref parameters it then copies every field back, so handlers can change what the
 * control receives. Mouse and click calls take values only, so nothing flows back from them.
 */
namespace AxMicrosoft.PIA.MSComCtl2
{
    using System;
    using System.Windows.Forms;
    using System.ComponentModel;

    
    
    #region IUpDownEvents_Delegates
    
    /// <summary>
    /// Fields are public and writable so a handler can overwrite them; the multicaster reads all
    /// six back after the handlers run.
    /// </summary>
    public class DUpDownEvents_OLEDragDropEvent {
        public Microsoft.PIA.MSComCtl2.DataObject data;
        public int effect;
        public short button;
        public short shift;
        public float x;
        public float y;
        public DUpDownEvents_OLEDragDropEvent(Microsoft.PIA.MSComCtl2.DataObject data, int effect, short button, short shift, float x, float y) {
            this.data = data;
            this.effect = effect;
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }
    
    /// <summary>
    /// Same fields as the drag-drop arguments plus state, which is also copied back after the
    /// handlers.
    /// </summary>
    public class DUpDownEvents_OLEDragOverEvent {
        public Microsoft.PIA.MSComCtl2.DataObject data;
        public int effect;
        public short button;
        public short shift;
        public float x;
        public float y;
        public short state;
        public DUpDownEvents_OLEDragOverEvent(Microsoft.PIA.MSComCtl2.DataObject data, int effect, short button, short shift, float x, float y, short state) {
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
    /// Holds only effect, and a handler's change to it goes back to the control.
    /// </summary>
    public class DUpDownEvents_OLECompleteDragEvent {
        public int effect;
        public DUpDownEvents_OLECompleteDragEvent(int effect) {
            this.effect = effect;
        }
    }
    
    /// <summary>
    /// Both data and dataFormat are copied back, so a handler can replace the data object the
    /// control receives.
    /// </summary>
    public class DUpDownEvents_OLESetDataEvent {
        public Microsoft.PIA.MSComCtl2.DataObject data;
        public short dataFormat;
        public DUpDownEvents_OLESetDataEvent(Microsoft.PIA.MSComCtl2.DataObject data, short dataFormat) {
            this.data = data;
            this.dataFormat = dataFormat;
        }
    }
    
    /// <summary>
    /// A handler may change both effect and defaultCursors; both are written back.
    /// </summary>
    public class DUpDownEvents_OLEGiveFeedbackEvent {
        public int effect;
        public bool defaultCursors;
        public DUpDownEvents_OLEGiveFeedbackEvent(int effect, bool defaultCursors) {
            this.effect = effect;
            this.defaultCursors = defaultCursors;
        }
    }
    
    /// <summary>
    /// data and allowedEffects are both returned to the control after the handlers run.
    /// </summary>
    public class DUpDownEvents_OLEStartDragEvent {
        public Microsoft.PIA.MSComCtl2.DataObject data;
        public int allowedEffects;
        public DUpDownEvents_OLEStartDragEvent(Microsoft.PIA.MSComCtl2.DataObject data, int allowedEffects) {
            this.data = data;
            this.allowedEffects = allowedEffects;
        }
    }
    
    /// <summary>
    /// Coordinates are int here, unlike the float x and y of the OLE drag arguments. The fields are
    /// writable, but the multicaster never reads them back.
    /// </summary>
    public class DUpDownEvents_MouseUpEvent {
        public short button;
        public short shift;
        public int x;
        public int y;
        public DUpDownEvents_MouseUpEvent(short button, short shift, int x, int y) {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }
    
    public class DUpDownEvents_MouseMoveEvent {
        public short button;
        public short shift;
        public int x;
        public int y;
        public DUpDownEvents_MouseMoveEvent(short button, short shift, int x, int y) {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }
    
    public class DUpDownEvents_MouseDownEvent {
        public short button;
        public short shift;
        public int x;
        public int y;
        public DUpDownEvents_MouseDownEvent(short button, short shift, int x, int y) {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    #endregion // IUpDownEvents_Delegates
    
    #region AxUpDownEventMulticaster Class
    
    /// <summary>
    /// The instance passed to ConnectionPointCookie in AxUpDown.CreateSink, so the control calls
    /// these methods directly.
    /// </summary>
    public class AxUpDownEventMulticaster : Microsoft.PIA.MSComCtl2.DUpDownEvents {
        
        /// <summary>
        /// Set once in the constructor. It is the target of every RaiseOn… call and also the
        /// sender, so handlers see the AxUpDown rather than this sink.
        /// </summary>
        private AxUpDown parent;
        
        public AxUpDownEventMulticaster(AxUpDown parent) {
            this.parent = parent;
        }
        
        /// <summary>
        /// Example: the control calls with effect 3 and a handler sets e.effect to 0. After
        /// RaiseOnOLEDragDrop returns, the copy-back writes 0 into the ref effect, which the
        /// control then sees. With no handler attached, every field is written back with its
        /// original value.
        /// </summary>
        public virtual void OLEDragDrop(ref Microsoft.PIA.MSComCtl2.DataObject data, ref int effect, ref short button, ref short shift, ref float x, ref float y) {
            DUpDownEvents_OLEDragDropEvent e = new DUpDownEvents_OLEDragDropEvent(data, effect, button, shift, x, y);
            parent.RaiseOnOLEDragDrop(parent, e);
            // The copy-back has to follow the raise call; done earlier, it would return the
            // untouched inputs.
            data = e.data;
            effect = e.effect;
            button = e.button;
            shift = e.shift;
            x = e.x;
            y = e.y;
        }
        
        public virtual void OLEDragOver(ref Microsoft.PIA.MSComCtl2.DataObject data, ref int effect, ref short button, ref short shift, ref float x, ref float y, ref short state) {
            DUpDownEvents_OLEDragOverEvent e = new DUpDownEvents_OLEDragOverEvent(data, effect, button, shift, x, y, state);
            parent.RaiseOnOLEDragOver(parent, e);
            // Seven fields go back here, one more than for OLEDragDrop, because state is also a
            // ref parameter.
            data = e.data;
            effect = e.effect;
            button = e.button;
            shift = e.shift;
            x = e.x;
            y = e.y;
            state = e.state;
        }
        
        /// <summary>
        /// effect is the only ref parameter, so only it is returned.
        /// </summary>
        public virtual void OLECompleteDrag(ref int effect) {
            DUpDownEvents_OLECompleteDragEvent e = new DUpDownEvents_OLECompleteDragEvent(effect);
            parent.RaiseOnOLECompleteDrag(parent, e);
            effect = e.effect;
        }
        
        public virtual void OLESetData(ref Microsoft.PIA.MSComCtl2.DataObject data, ref short dataFormat) {
            DUpDownEvents_OLESetDataEvent e = new DUpDownEvents_OLESetDataEvent(data, dataFormat);
            parent.RaiseOnOLESetData(parent, e);
            data = e.data;
            dataFormat = e.dataFormat;
        }
        
        public virtual void OLEGiveFeedback(ref int effect, ref bool defaultCursors) {
            DUpDownEvents_OLEGiveFeedbackEvent e = new DUpDownEvents_OLEGiveFeedbackEvent(effect, defaultCursors);
            parent.RaiseOnOLEGiveFeedback(parent, e);
            effect = e.effect;
            defaultCursors = e.defaultCursors;
        }
        
        /// <summary>
        /// Both parameters are ref, so a handler can swap the data object or narrow allowedEffects
        /// before the control continues.
        /// </summary>
        public virtual void OLEStartDrag(ref Microsoft.PIA.MSComCtl2.DataObject data, ref int allowedEffects) {
            DUpDownEvents_OLEStartDragEvent e = new DUpDownEvents_OLEStartDragEvent(data, allowedEffects);
            parent.RaiseOnOLEStartDrag(parent, e);
            data = e.data;
            allowedEffects = e.allowedEffects;
        }
        
        /// <summary>
        /// Parameters are by value: each call gets a new argument object and nothing is copied
        /// back.
        /// </summary>
        public virtual void MouseUp(short button, short shift, int x, int y) {
            DUpDownEvents_MouseUpEvent e = new DUpDownEvents_MouseUpEvent(button, shift, x, y);
            parent.RaiseOnMouseUpEvent(parent, e);
        }
        
        public virtual void MouseMove(short button, short shift, int x, int y) {
            DUpDownEvents_MouseMoveEvent e = new DUpDownEvents_MouseMoveEvent(button, shift, x, y);
            parent.RaiseOnMouseMoveEvent(parent, e);
        }
        
        public virtual void MouseDown(short button, short shift, int x, int y) {
            DUpDownEvents_MouseDownEvent e = new DUpDownEvents_MouseDownEvent(button, shift, x, y);
            parent.RaiseOnMouseDownEvent(parent, e);
        }
        
        /// <summary>
        /// Each call gets a fresh EventArgs, because the control's call has no parameters to pass
        /// on.
        /// </summary>
        public virtual void UpClick() {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnUpClick(parent, e);
        }
        
        public virtual void DownClick() {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnDownClick(parent, e);
        }
        
        public virtual void Change() {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnChange(parent, e);
        }
    }

    #endregion // AxUpDownEventMulticaster Class
}
