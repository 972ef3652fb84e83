/*
 * Wraps the month view ActiveX control for Windows Forms and re-raises the control's events as
 * .NET events. The fields ocx, eventMulticaster and cookie are shared by three AxHost hooks.
 * AttachInterfaces fills ocx, CreateSink needs ocx to connect, and DetachSink needs the cookie
 * that CreateSink saved. Once connected, the control's calls reach the internal RaiseOn methods,
 * each of which hands them to one public event.
 */
namespace AxMicrosoft.PIA.MSComCtl2 {
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;

    /// <summary>
    /// Hosts the month view ActiveX control. Its events come in through AxMonthViewEventMulticaster, which
    /// CreateSink connects to the control's DMonthViewEvents connection point.
    /// </summary>
    [DefaultEvent("SelChange")]
    [AxHost.ClsidAttribute("{232e456a-87c3-11d1-8be3-0000f8754da1}")]
    [DesignTimeVisible(true)]
    public class AxMonthView : AxHost {

        /// <summary>
        /// Control object from GetOcx; CreateSink reads it, and it remains null if AttachInterfaces
        /// caught an exception.
        /// </summary>
        private object ocx;

        /// <summary>
        /// Kept in a field so the sink object remains referenced while the host lives.
        /// </summary>
        private AxMonthViewEventMulticaster eventMulticaster;

        /// <summary>
        /// Connection handle saved by CreateSink for DetachSink; null when the connection was never
        /// made.
        /// </summary>
        private AxHost.ConnectionPointCookie cookie;

        /// <summary>
        /// Same class id as the ClsidAttribute, without braces; change both together.
        /// </summary>
        public AxMonthView() : base("232e456a-87c3-11d1-8be3-0000f8754da1") {
        }

        public event DMonthViewEvents_OLEDragDropEventHandler OLEDragDrop;
        public event DMonthViewEvents_OLEDragOverEventHandler OLEDragOver;
        public event DMonthViewEvents_OLECompleteDragEventHandler OLECompleteDrag;
        public event DMonthViewEvents_OLESetDataEventHandler OLESetData;
        public event DMonthViewEvents_OLEGiveFeedbackEventHandler OLEGiveFeedback;
        public event DMonthViewEvents_OLEStartDragEventHandler OLEStartDrag;
        /// <summary>
        /// MouseUpEvent, MouseMoveEvent, MouseDownEvent, KeyPressEvent, KeyUpEvent, KeyDownEvent
        /// and ClickEvent carry the suffix because Control, which AxHost derives from, already has
        /// events named without it.
        /// </summary>
        public event DMonthViewEvents_MouseUpEventHandler MouseUpEvent;
        public event DMonthViewEvents_MouseMoveEventHandler MouseMoveEvent;
        public event DMonthViewEvents_MouseDownEventHandler MouseDownEvent;
        public event DMonthViewEvents_KeyPressEventHandler KeyPressEvent;
        public event DMonthViewEvents_KeyUpEventHandler KeyUpEvent;
        public event DMonthViewEvents_KeyDownEventHandler KeyDownEvent;
        public event EventHandler DblClick;
        public event EventHandler ClickEvent;
        /// <summary>
        /// SelChange is the event named in DefaultEvent, so the designer wires it on double-click.
        /// </summary>
        public event DMonthViewEvents_SelChangeEventHandler SelChange;
        public event DMonthViewEvents_GetDayBoldEventHandler GetDayBold;
        public event DMonthViewEvents_DateDblClickEventHandler DateDblClick;
        public event DMonthViewEvents_DateClickEventHandler DateClick;

        protected override void CreateSink() {
            try {
                // A fresh multicaster bound to this host, whose RaiseOn methods it forwards to.
                this.eventMulticaster = new AxMonthViewEventMulticaster(this);
                // Connects through ocx for DMonthViewEvents; any exception is swallowed, leaving
                // the host without events and cookie null.
                this.cookie = new AxHost.ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(Microsoft.PIA.MSComCtl2.DMonthViewEvents));
            }
            catch (Exception) {
            }
        }

        protected override void DetachSink() {
            try {
                // A null cookie after a failed CreateSink makes this throw, and the empty catch
                // absorbs it.
                this.cookie.Disconnect();
            }
            catch (Exception) {
            }
        }

        protected override void AttachInterfaces() {
            try {
                // If GetOcx throws, the exception is swallowed and ocx stays null.
                this.ocx = this.GetOcx();
            }
            catch (Exception) {
            }
        }

        /// <summary>
        /// Each RaiseOn method does nothing when no handler is attached, and otherwise invokes all
        /// handlers in the order they were added with the same sender and argument.
        /// </summary>
        internal void RaiseOnOLEDragDrop(object sender, DMonthViewEvents_OLEDragDropEvent e) {
            if (this.OLEDragDrop != null) {
                this.OLEDragDrop(sender, e);
            }
        }

        internal void RaiseOnOLEDragOver(object sender, DMonthViewEvents_OLEDragOverEvent e) {
            if (this.OLEDragOver != null) {
                this.OLEDragOver(sender, e);
            }
        }

        internal void RaiseOnOLECompleteDrag(object sender, DMonthViewEvents_OLECompleteDragEvent e) {
            if (this.OLECompleteDrag != null) {
                this.OLECompleteDrag(sender, e);
            }
        }

        internal void RaiseOnOLESetData(object sender, DMonthViewEvents_OLESetDataEvent e) {
            if (this.OLESetData != null) {
                this.OLESetData(sender, e);
            }
        }

        internal void RaiseOnOLEGiveFeedback(object sender, DMonthViewEvents_OLEGiveFeedbackEvent e) {
            if (this.OLEGiveFeedback != null) {
                this.OLEGiveFeedback(sender, e);
            }
        }

        internal void RaiseOnOLEStartDrag(object sender, DMonthViewEvents_OLEStartDragEvent e) {
            if (this.OLEStartDrag != null) {
                this.OLEStartDrag(sender, e);
            }
        }

        internal void RaiseOnMouseUpEvent(object sender, DMonthViewEvents_MouseUpEvent e) {
            if (this.MouseUpEvent != null) {
                this.MouseUpEvent(sender, e);
            }
        }

        internal void RaiseOnMouseMoveEvent(object sender, DMonthViewEvents_MouseMoveEvent e) {
            if (this.MouseMoveEvent != null) {
                this.MouseMoveEvent(sender, e);
            }
        }

        internal void RaiseOnMouseDownEvent(object sender, DMonthViewEvents_MouseDownEvent e) {
            if (this.MouseDownEvent != null) {
                this.MouseDownEvent(sender, e);
            }
        }

        internal void RaiseOnKeyPressEvent(object sender, DMonthViewEvents_KeyPressEvent e) {
            if (this.KeyPressEvent != null) {
                this.KeyPressEvent(sender, e);
            }
        }

        internal void RaiseOnKeyUpEvent(object sender, DMonthViewEvents_KeyUpEvent e) {
            if (this.KeyUpEvent != null) {
                this.KeyUpEvent(sender, e);
            }
        }

        internal void RaiseOnKeyDownEvent(object sender, DMonthViewEvents_KeyDownEvent e) {
            if (this.KeyDownEvent != null) {
                this.KeyDownEvent(sender, e);
            }
        }

        /// <summary>
        /// DblClick and ClickEvent carry no data, so plain EventArgs is passed through.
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
        /// SelChange, the default event, is raised here with the argument object the multicaster
        /// supplied.
        /// </summary>
        internal void RaiseOnSelChange(object sender, DMonthViewEvents_SelChangeEvent e) {
            if (this.SelChange != null) {
                this.SelChange(sender, e);
            }
        }

        /// <summary>
        /// GetDayBold's argument goes to handlers unaltered; this method neither reads nor changes
        /// its fields.
        /// </summary>
        internal void RaiseOnGetDayBold(object sender, DMonthViewEvents_GetDayBoldEvent e) {
            if (this.GetDayBold != null) {
                this.GetDayBold(sender, e);
            }
        }

        internal void RaiseOnDateDblClick(object sender, DMonthViewEvents_DateDblClickEvent e) {
            if (this.DateDblClick != null) {
                this.DateDblClick(sender, e);
            }
        }

        /// <summary>
        /// DateClick and DateDblClick follow the same pattern as every other event.
        /// </summary>
        internal void RaiseOnDateClick(object sender, DMonthViewEvents_DateClickEvent e) {
            if (this.DateClick != null) {
                this.DateClick(sender, e);
            }
        }
    }
}
