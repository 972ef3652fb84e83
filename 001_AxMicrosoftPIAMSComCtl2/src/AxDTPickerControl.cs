/*
 * Wraps the date picker ActiveX control for Windows Forms and re-raises the control's events as
 * .NET events. Three AxHost hooks share the fields ocx, eventMulticaster and cookie.
 * AttachInterfaces stores the control object, CreateSink uses it to connect a sink, and DetachSink
 * uses the saved cookie to undo that. So CreateSink depends on AttachInterfaces having run, and
 * DetachSink depends on CreateSink. After connection, calls arrive at the internal RaiseOn
 * methods, and each forwards to its public event.
 */
namespace AxMicrosoft.PIA.MSComCtl2 {
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;

    /// <summary>
    /// Hosts the date picker ActiveX control. Its events come in through AxDTPickerEventMulticaster, which
    /// CreateSink connects to the control's DDTPickerEvents connection point.
    /// </summary>
    [DefaultEvent("Change")]
    [AxHost.ClsidAttribute("{20dd1b9e-87c4-11d1-8be3-0000f8754da1}")]
    [DesignTimeVisible(true)]
    public class AxDTPicker : AxHost {

        /// <summary>
        /// The control object returned by GetOcx, kept so CreateSink can pass it as the connection
        /// source; it stays null if GetOcx throws.
        /// </summary>
        private object ocx;

        /// <summary>
        /// Held in a field so the sink stays referenced for as long as this host does.
        /// </summary>
        private AxDTPickerEventMulticaster eventMulticaster;

        /// <summary>
        /// Handle of the connection made in CreateSink, which DetachSink needs to disconnect; it
        /// stays null when CreateSink fails.
        /// </summary>
        private AxHost.ConnectionPointCookie cookie;

        /// <summary>
        /// The base constructor receives the same class id as the ClsidAttribute above, written
        /// without braces, so the two must change together.
        /// </summary>
        public AxDTPicker() : base("20dd1b9e-87c4-11d1-8be3-0000f8754da1") {
        }

        public event DDTPickerEvents_OLEDragDropEventHandler OLEDragDrop;
        public event DDTPickerEvents_OLEDragOverEventHandler OLEDragOver;
        public event DDTPickerEvents_OLECompleteDragEventHandler OLECompleteDrag;
        public event DDTPickerEvents_OLESetDataEventHandler OLESetData;
        public event DDTPickerEvents_OLEGiveFeedbackEventHandler OLEGiveFeedback;
        public event DDTPickerEvents_OLEStartDragEventHandler OLEStartDrag;
        /// <summary>
        /// The Event suffix on these mouse and key names, and on ClickEvent, keeps them apart from
        /// the MouseUp, MouseMove, MouseDown, KeyPress, KeyUp, KeyDown and Click events that AxHost
        /// inherits from Control.
        /// </summary>
        public event DDTPickerEvents_MouseUpEventHandler MouseUpEvent;
        public event DDTPickerEvents_MouseMoveEventHandler MouseMoveEvent;
        public event DDTPickerEvents_MouseDownEventHandler MouseDownEvent;
        public event DDTPickerEvents_KeyPressEventHandler KeyPressEvent;
        public event DDTPickerEvents_KeyUpEventHandler KeyUpEvent;
        public event DDTPickerEvents_KeyDownEventHandler KeyDownEvent;
        public event EventHandler DblClick;
        public event EventHandler ClickEvent;
        public event DDTPickerEvents_FormatSizeEventHandler FormatSize;
        public event DDTPickerEvents_FormatEventHandler FormatEvent;
        public event EventHandler DropDown;
        public event EventHandler CloseUp;
        /// <summary>
        /// Change is named by DefaultEvent above, so the Windows Forms designer creates a handler
        /// for it when the control is double-clicked.
        /// </summary>
        public event EventHandler Change;
        public event DDTPickerEvents_CallbackKeyDownEventHandler CallbackKeyDown;

        protected override void CreateSink() {
            try {
                // The multicaster is given this host, the object whose RaiseOn methods receive the
                // control's events.
                this.eventMulticaster = new AxDTPickerEventMulticaster(this);
                // Connects the multicaster through ocx for the DDTPickerEvents interface. Any
                // exception, including one caused by ocx being null, is caught and ignored, which
                // leaves the host without events and cookie null.
                this.cookie = new AxHost.ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(Microsoft.PIA.MSComCtl2.DDTPickerEvents));
            }
            catch (Exception) {
            }
        }

        protected override void DetachSink() {
            try {
                // When CreateSink failed, cookie is null and this call throws; the catch absorbs
                // that, so detaching does not throw from here.
                this.cookie.Disconnect();
            }
            catch (Exception) {
            }
        }

        protected override void AttachInterfaces() {
            try {
                // A failure here is swallowed and leaves ocx null, which CreateSink then passes to
                // the connection.
                this.ocx = this.GetOcx();
            }
            catch (Exception) {
            }
        }

        /// <summary>
        /// Every RaiseOn method follows this pattern: with no handler attached nothing happens;
        /// otherwise each attached handler runs in subscription order with the sender and argument
        /// object passed on unchanged.
        /// </summary>
        internal void RaiseOnOLEDragDrop(object sender, DDTPickerEvents_OLEDragDropEvent e) {
            if (this.OLEDragDrop != null) {
                this.OLEDragDrop(sender, e);
            }
        }

        internal void RaiseOnOLEDragOver(object sender, DDTPickerEvents_OLEDragOverEvent e) {
            if (this.OLEDragOver != null) {
                this.OLEDragOver(sender, e);
            }
        }

        internal void RaiseOnOLECompleteDrag(object sender, DDTPickerEvents_OLECompleteDragEvent e) {
            if (this.OLECompleteDrag != null) {
                this.OLECompleteDrag(sender, e);
            }
        }

        internal void RaiseOnOLESetData(object sender, DDTPickerEvents_OLESetDataEvent e) {
            if (this.OLESetData != null) {
                this.OLESetData(sender, e);
            }
        }

        internal void RaiseOnOLEGiveFeedback(object sender, DDTPickerEvents_OLEGiveFeedbackEvent e) {
            if (this.OLEGiveFeedback != null) {
                this.OLEGiveFeedback(sender, e);
            }
        }

        internal void RaiseOnOLEStartDrag(object sender, DDTPickerEvents_OLEStartDragEvent e) {
            if (this.OLEStartDrag != null) {
                this.OLEStartDrag(sender, e);
            }
        }

        internal void RaiseOnMouseUpEvent(object sender, DDTPickerEvents_MouseUpEvent e) {
            if (this.MouseUpEvent != null) {
                this.MouseUpEvent(sender, e);
            }
        }

        internal void RaiseOnMouseMoveEvent(object sender, DDTPickerEvents_MouseMoveEvent e) {
            if (this.MouseMoveEvent != null) {
                this.MouseMoveEvent(sender, e);
            }
        }

        internal void RaiseOnMouseDownEvent(object sender, DDTPickerEvents_MouseDownEvent e) {
            if (this.MouseDownEvent != null) {
                this.MouseDownEvent(sender, e);
            }
        }

        internal void RaiseOnKeyPressEvent(object sender, DDTPickerEvents_KeyPressEvent e) {
            if (this.KeyPressEvent != null) {
                this.KeyPressEvent(sender, e);
            }
        }

        internal void RaiseOnKeyUpEvent(object sender, DDTPickerEvents_KeyUpEvent e) {
            if (this.KeyUpEvent != null) {
                this.KeyUpEvent(sender, e);
            }
        }

        internal void RaiseOnKeyDownEvent(object sender, DDTPickerEvents_KeyDownEvent e) {
            if (this.KeyDownEvent != null) {
                this.KeyDownEvent(sender, e);
            }
        }

        /// <summary>
        /// DblClick, ClickEvent, DropDown, CloseUp and Change carry no data of their own, so they
        /// use plain EventArgs.
        /// </summary>
        internal void RaiseOnDblClick(object sender, System.EventArgs e) {
            if (this.DblClick != null) {
                this.DblClick(sender, e);
            }
        }

        internal void RaiseOnClickEvent(object sender, System.EventArgs e) {
            if (this.ClickEvent != null) {
                this.ClickEvent(sender, e);
            }
        }

        /// <summary>
        /// FormatSize and FormatEvent arguments are handed to handlers exactly as the multicaster
        /// built them; nothing here reads or alters their fields.
        /// </summary>
        internal void RaiseOnFormatSize(object sender, DDTPickerEvents_FormatSizeEvent e) {
            if (this.FormatSize != null) {
                this.FormatSize(sender, e);
            }
        }

        internal void RaiseOnFormatEvent(object sender, DDTPickerEvents_FormatEvent e) {
            if (this.FormatEvent != null) {
                this.FormatEvent(sender, e);
            }
        }

        internal void RaiseOnDropDown(object sender, System.EventArgs e) {
            if (this.DropDown != null) {
                this.DropDown(sender, e);
            }
        }

        internal void RaiseOnCloseUp(object sender, System.EventArgs e) {
            if (this.CloseUp != null) {
                this.CloseUp(sender, e);
            }
        }

        /// <summary>
        /// Change, the default event, reaches its handlers only through this method.
        /// </summary>
        internal void RaiseOnChange(object sender, System.EventArgs e) {
            if (this.Change != null) {
                this.Change(sender, e);
            }
        }

        internal void RaiseOnCallbackKeyDown(object sender, DDTPickerEvents_CallbackKeyDownEvent e) {
            if (this.CallbackKeyDown != null) {
                this.CallbackKeyDown(sender, e);
            }
        }
    }
}
