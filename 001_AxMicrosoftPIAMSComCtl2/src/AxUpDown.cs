/*
 * Wraps an ActiveX up-down control in a Windows Forms AxHost so it can sit on a form and be used
 * through typed .NET members. AxHost drives the life cycle. AttachInterfaces casts the hosted
 * object to IUpDown and keeps it in ocx. CreateSink then connects an AxUpDownEventMulticaster to
 * the control's DUpDownEvents connection point, and DetachSink drops that connection. Each
 * forwarding property and method throws InvalidActiveXStateException while ocx is null. Events
 * from the control pass from the multicaster to an internal RaiseOn… method, and from there to the
 * delegate field kept by the matching public event's add and remove accessors.
 */
namespace AxMicrosoft.PIA.MSComCtl2
{
    using System;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;
    
    
    /// <summary>
    /// The ClsidAttribute and the string passed to the base constructor carry the same class ID, so
    /// keep them equal if either changes. DefaultEvent and DefaultProperty decide what the designer
    /// picks when the control is double-clicked or selected in the property grid.
    /// </summary>
    [DefaultEvent("Change")]
    [DefaultProperty("Value")]
    [System.Windows.Forms.AxHost.ClsidAttribute("{603c7e80-87c2-11d1-8be3-0000f8754da1}")]
    [DesignTimeVisible(true)]
    public class AxUpDown : System.Windows.Forms.AxHost {
        
        /// <summary>
        /// Typed interface to the hosted control, set by AttachInterfaces. It stays null before the
        /// control exists, or if the cast there fails. Every forwarding member checks it before
        /// touching the control.
        /// </summary>
        private Microsoft.PIA.MSComCtl2.IUpDown ocx;
        
        /// <summary>
        /// Sink object built in CreateSink. It holds a reference back to this control and calls the
        /// RaiseOn… methods below.
        /// </summary>
        private AxUpDownEventMulticaster eventMulticaster;
        
        /// <summary>
        /// Connection made in CreateSink and undone by DetachSink. It stays null if CreateSink
        /// failed before assigning it.
        /// </summary>
        private System.Windows.Forms.AxHost.ConnectionPointCookie cookie;
        
        /// <summary>
        /// Backing delegates for the public events below. Each is null while no handler is
        /// attached, and each RaiseOn… method checks for that before invoking.
        /// </summary>
        DUpDownEvents_OLEDragDropEventHandler oleDragDropHandler;
        
        DUpDownEvents_OLEDragOverEventHandler oleDragOverHandler;
        
        DUpDownEvents_OLECompleteDragEventHandler oleCompleteDragHandler;
        
        DUpDownEvents_OLESetDataEventHandler oleSetDataHandler;
        
        DUpDownEvents_OLEGiveFeedbackEventHandler oleGiveFeedbackHandler;
        
        DUpDownEvents_OLEStartDragEventHandler oleStartDragHandler;
        
        DUpDownEvents_MouseUpEventHandler mouseUpHandler;
        
        DUpDownEvents_MouseMoveEventHandler mouseMoveHandler;
        
        DUpDownEvents_MouseDownEventHandler mouseDownHandler;
        
        /// <summary>
        /// The two click events and Change use plain EventHandler because the control's UpClick,
        /// DownClick and Change calls carry no arguments.
        /// </summary>
        EventHandler upClickHandler;
        
        EventHandler downClickHandler;
        
        EventHandler changeHandler;
        
        /// <summary>
        /// Passes the class ID to AxHost, which creates the ActiveX control from it. It also
        /// registers AboutBox as the delegate AxHost uses when an about box is requested.
        /// </summary>
        public AxUpDown() : 
                base("603c7e80-87c2-11d1-8be3-0000f8754da1") {
            SetAboutBoxDelegate(new System.Windows.Forms.AxHost.AboutBoxDelegate(AboutBox));
        }
        
        /// <summary>
        /// Current position, read and written directly on the ActiveX object. Nothing here clamps
        /// it to Min and Max, so any range handling is the control's own. DispId(0) marks it as the
        /// default member. Hidden keeps the designer from writing it into form code, so the
        /// designer never persists it.
        /// </summary>
        [DispId(0)]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual int Value {
            get {
                // Before AttachInterfaces has set ocx, reading throws InvalidActiveXStateException
                // naming the property and PropertyGet. Every other forwarding property and method
                // repeats this guard.
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Value", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Value;
            }
            set {
                // Writes are reported as PropertySet, so the exception tells which direction of
                // access failed.
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Value", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Value = value;
            }
        }
        
        /// <summary>
        /// Browsable(false) hides this one from the property grid, unlike its neighbours. It can
        /// still be set from code once ocx exists.
        /// </summary>
        [Browsable(false)]
        [DispId(1)]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual short Acceleration {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Acceleration", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Acceleration;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Acceleration", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Acceleration = value;
            }
        }
        
        /// <summary>
        /// Enum type from the interop assembly, passed through unchanged for the control to
        /// interpret.
        /// </summary>
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [DispId(2)]
        public virtual Microsoft.PIA.MSComCtl2.AlignmentConstants Alignment {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Alignment", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Alignment;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Alignment", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Alignment = value;
            }
        }
        
        [DispId(3)]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual bool AutoBuddy {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoBuddy", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AutoBuddy;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoBuddy", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AutoBuddy = value;
            }
        }
        
        /// <summary>
        /// Typed as object, so the value goes to the COM property exactly as given. This wrapper
        /// does no type check, and a value the control rejects surfaces as a COM exception from the
        /// assignment.
        /// </summary>
        [DispId(4)]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual object BuddyControl {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("BuddyControl", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.BuddyControl;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("BuddyControl", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BuddyControl = value;
            }
        }
        
        /// <summary>
        /// Zero or negative steps are not rejected here and reach the control as given.
        /// </summary>
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [DispId(5)]
        public virtual int Increment {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Increment", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Increment;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Increment", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Increment = value;
            }
        }
        
        /// <summary>
        /// Min and Max are set independently with no cross-check, so this wrapper does not stop Max
        /// being set below Min.
        /// </summary>
        [DispId(6)]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual int Max {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Max", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Max;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Max", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Max = value;
            }
        }
        
        /// <summary>
        /// Neither the Min nor the Max setter reads the other, so the order in which code sets them
        /// does not matter to this wrapper.
        /// </summary>
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [DispId(7)]
        public virtual int Min {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Min", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Min;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Min", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Min = value;
            }
        }
        
        [DispId(8)]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual Microsoft.PIA.MSComCtl2.OrientationConstants Orientation {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Orientation", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Orientation;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Orientation", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Orientation = value;
            }
        }
        
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [DispId(9)]
        public virtual bool SyncBuddy {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SyncBuddy", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.SyncBuddy;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SyncBuddy", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.SyncBuddy = value;
            }
        }
        
        [DispId(10)]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual bool Wrap {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Wrap", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Wrap;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Wrap", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Wrap = value;
            }
        }
        
        /// <summary>
        /// Typed as object like BuddyControl, and forwarded without conversion.
        /// </summary>
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [DispId(11)]
        public virtual object BuddyProperty {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("BuddyProperty", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.BuddyProperty;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("BuddyProperty", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BuddyProperty = value;
            }
        }
        
        /// <summary>
        /// Overrides Control.Enabled so the Windows Forms side and the ActiveX side stay in step.
        /// The getter uses the control's own value only when ocx exists and AxHost.PropsValid
        /// reports true. Otherwise it falls back to base.Enabled, so reading never throws before
        /// the control is attached.
        /// </summary>
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [DispId(-514)]
        [Browsable(true)]
        public override bool Enabled {
            get {
                if (((this.ocx != null) 
                            && this.PropsValid())) {
                    return this.ocx.Enabled;
                }
                return base.Enabled;
            }
            set {
                // The base setter runs first, so the Windows Forms state changes even while ocx is
                // still null. The value then reaches the control only if it exists, and unlike the
                // other setters this one never throws.
                base.Enabled = value;
                if ((this.ocx != null)) {
                    this.ocx.Enabled = value;
                }
            }
        }
        
        /// <summary>
        /// Read-only handle reported by the control, typed as a 32-bit int. It is hidden from the
        /// grid and throws before ocx exists, like the other members.
        /// </summary>
        [DispId(-515)]
        [ComAliasName("System.Int32")]
        [Browsable(false)]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual int hWnd {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("hWnd", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.hWnd;
            }
        }
        
        /// <summary>
        /// Enum forwarded unchanged, guarded like the other properties.
        /// </summary>
        [DispId(1551)]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual Microsoft.PIA.MSComCtl2.OLEDropConstants OLEDropMode {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("OLEDropMode", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.OLEDropMode;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("OLEDropMode", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.OLEDropMode = value;
            }
        }
        
        /// <summary>
        /// Each event accessor only adds to or removes from its backing field. Synchronized locks
        /// on this instance, so concurrent subscriptions do not lose updates. Subscribing never
        /// touches the COM connection, which CreateSink makes once for all events.
        /// </summary>
        public event DUpDownEvents_OLEDragDropEventHandler OLEDragDrop {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                this.oleDragDropHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                this.oleDragDropHandler -= value;
            }
        }
        
        public event DUpDownEvents_OLEDragOverEventHandler OLEDragOver {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                this.oleDragOverHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                this.oleDragOverHandler -= value;
            }
        }
        
        public event DUpDownEvents_OLECompleteDragEventHandler OLECompleteDrag {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                this.oleCompleteDragHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                this.oleCompleteDragHandler -= value;
            }
        }
        
        public event DUpDownEvents_OLESetDataEventHandler OLESetData {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                this.oleSetDataHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                this.oleSetDataHandler -= value;
            }
        }
        
        public event DUpDownEvents_OLEGiveFeedbackEventHandler OLEGiveFeedback {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                this.oleGiveFeedbackHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                this.oleGiveFeedbackHandler -= value;
            }
        }
        
        public event DUpDownEvents_OLEStartDragEventHandler OLEStartDrag {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                this.oleStartDragHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                this.oleStartDragHandler -= value;
            }
        }
        
        /// <summary>
        /// Named with the Event suffix because Control already has MouseUp, MouseMove and MouseDown
        /// events with MouseEventArgs. These carry the control's own button, shift, x and y values
        /// instead.
        /// </summary>
        public event DUpDownEvents_MouseUpEventHandler MouseUpEvent {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                this.mouseUpHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                this.mouseUpHandler -= value;
            }
        }
        
        public event DUpDownEvents_MouseMoveEventHandler MouseMoveEvent {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                this.mouseMoveHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                this.mouseMoveHandler -= value;
            }
        }
        
        public event DUpDownEvents_MouseDownEventHandler MouseDownEvent {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                this.mouseDownHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                this.mouseDownHandler -= value;
            }
        }
        
        /// <summary>
        /// Raised when the multicaster receives the control's UpClick call; the EventArgs carry no
        /// data.
        /// </summary>
        public event EventHandler UpClick {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                this.upClickHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                this.upClickHandler -= value;
            }
        }
        
        public event EventHandler DownClick {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                this.downClickHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                this.downClickHandler -= value;
            }
        }
        
        /// <summary>
        /// Default event of the class, so a designer double-click on the control wires a handler
        /// here.
        /// </summary>
        public event EventHandler Change {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                this.changeHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                this.changeHandler -= value;
            }
        }
        
        /// <summary>
        /// Forwards straight to the control's OLEDrag and throws like the properties if ocx is
        /// null.
        /// </summary>
        public virtual void OLEDrag() {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("OLEDrag", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.OLEDrag();
        }
        
        /// <summary>
        /// Also the delegate registered in the constructor, so an about-box request from AxHost
        /// ends here. That request throws if the control is not yet attached.
        /// </summary>
        public virtual void AboutBox() {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AboutBox", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.AboutBox();
        }
        
        /// <summary>
        /// AxHost calls this to hook up events, and it relies on ocx already being set. The
        /// multicaster is built first because the cookie needs it as the sink object. Any exception
        /// is caught and dropped, which leaves the control without events. Properties still work,
        /// but no RaiseOn… method is ever called.
        /// </summary>
        protected override void CreateSink() {
            try {
                this.eventMulticaster = new AxUpDownEventMulticaster(this);
                this.cookie = new System.Windows.Forms.AxHost.ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(Microsoft.PIA.MSComCtl2.DUpDownEvents));
            }
            catch (System.Exception) {
            }
        }
        
        /// <summary>
        /// Undoes the connection made in CreateSink. If cookie is null because CreateSink failed,
        /// the resulting exception is caught, so detaching never throws.
        /// </summary>
        protected override void DetachSink() {
            try {
                this.cookie.Disconnect();
            }
            catch (System.Exception) {
            }
        }
        
        /// <summary>
        /// GetOcx returns the hosted ActiveX object, and the cast to IUpDown sets ocx for all
        /// forwarding members. If the cast throws, the exception is dropped and ocx stays null.
        /// Every member that checks ocx then throws InvalidActiveXStateException instead.
        /// </summary>
        protected override void AttachInterfaces() {
            try {
                this.ocx = ((Microsoft.PIA.MSComCtl2.IUpDown)(this.GetOcx()));
            }
            catch (System.Exception) {
            }
        }
        
        /// <summary>
        /// Called by AxUpDownEventMulticaster, which passes this control as sender. Handlers run
        /// synchronously, so the multicaster sees their changes to e when this returns and copies
        /// them back to the control.
        /// </summary>
        internal void RaiseOnOLEDragDrop(object sender, DUpDownEvents_OLEDragDropEvent e) {
            if ((this.oleDragDropHandler != null)) {
                this.oleDragDropHandler(sender, e);
            }
        }
        
        internal void RaiseOnOLEDragOver(object sender, DUpDownEvents_OLEDragOverEvent e) {
            if ((this.oleDragOverHandler != null)) {
                this.oleDragOverHandler(sender, e);
            }
        }
        
        internal void RaiseOnOLECompleteDrag(object sender, DUpDownEvents_OLECompleteDragEvent e) {
            if ((this.oleCompleteDragHandler != null)) {
                this.oleCompleteDragHandler(sender, e);
            }
        }
        
        internal void RaiseOnOLESetData(object sender, DUpDownEvents_OLESetDataEvent e) {
            if ((this.oleSetDataHandler != null)) {
                this.oleSetDataHandler(sender, e);
            }
        }
        
        internal void RaiseOnOLEGiveFeedback(object sender, DUpDownEvents_OLEGiveFeedbackEvent e) {
            if ((this.oleGiveFeedbackHandler != null)) {
                this.oleGiveFeedbackHandler(sender, e);
            }
        }
        
        internal void RaiseOnOLEStartDrag(object sender, DUpDownEvents_OLEStartDragEvent e) {
            if ((this.oleStartDragHandler != null)) {
                this.oleStartDragHandler(sender, e);
            }
        }
        
        /// <summary>
        /// Mouse arguments are never copied back after the handlers return, so editing e has no
        /// effect on the control.
        /// </summary>
        internal void RaiseOnMouseUpEvent(object sender, DUpDownEvents_MouseUpEvent e) {
            if ((this.mouseUpHandler != null)) {
                this.mouseUpHandler(sender, e);
            }
        }
        
        internal void RaiseOnMouseMoveEvent(object sender, DUpDownEvents_MouseMoveEvent e) {
            if ((this.mouseMoveHandler != null)) {
                this.mouseMoveHandler(sender, e);
            }
        }
        
        internal void RaiseOnMouseDownEvent(object sender, DUpDownEvents_MouseDownEvent e) {
            if ((this.mouseDownHandler != null)) {
                this.mouseDownHandler(sender, e);
            }
        }
        
        /// <summary>
        /// Internal, so only code in this assembly, such as the multicaster, can raise these
        /// events.
        /// </summary>
        internal void RaiseOnUpClick(object sender, System.EventArgs e) {
            if ((this.upClickHandler != null)) {
                this.upClickHandler(sender, e);
            }
        }
        
        internal void RaiseOnDownClick(object sender, System.EventArgs e) {
            if ((this.downClickHandler != null)) {
                this.downClickHandler(sender, e);
            }
        }
        
        /// <summary>
        /// With no Change handler attached the call does nothing.
        /// </summary>
        internal void RaiseOnChange(object sender, System.EventArgs e) {
            if ((this.changeHandler != null)) {
                this.changeHandler(sender, e);
            }
        }
    }
}
