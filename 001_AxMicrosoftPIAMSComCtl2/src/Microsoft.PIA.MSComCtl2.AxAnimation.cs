/*
 * Wraps an ActiveX animation control as a Windows Forms control. Method calls and property access
 * are forwarded to the COM interface held in ocx, and the control's COM events are turned into
 * .NET events. AxHost calls AttachInterfaces to fill ocx and CreateSink to connect an
 * AxAnimationEventMulticaster through a connection-point cookie, and it calls DetachSink later to
 * disconnect it. Each COM event reaches a sink method on the multicaster, which packs the
 * arguments into an object and calls the matching internal RaiseOn method on the AxAnimation; for
 * by-reference arguments it then copies the handlers' changes back to the control. Until ocx is
 * set, the methods and most properties throw InvalidActiveXStateException, while Enabled and
 * BackColor fall back to the base Control values.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using Microsoft.PIA.MSComCtl2;

namespace AxMicrosoft.PIA.MSComCtl2
{
    /// <summary>
    /// The class id in this attribute is the same one the constructor passes to ManagedAxHost, so
    /// the two must be kept in step if either changes.
    /// </summary>
    [AxHost.ClsidAttribute("{b09de715-87c1-11d1-8be3-0000f8754da1}")]
    [DesignTimeVisibleAttribute(true)]
    public class AxAnimation : ManagedAxHost
    {
        /// <summary>
        /// Creates the host for the animation control, which ManagedAxHost creates at once from
        /// its ProgId.
        /// </summary>
        public AxAnimation()
            // class id for component
            : base("b09de715-87c1-11d1-8be3-0000f8754da1", "MSComCtl2.Animation.2")
        {
            // Registering AboutBox as the about-box delegate lets AxHost show the control's about
            // box; the delegate calls AboutBox below, which throws if no control is attached yet.
            SetAboutBoxDelegate(new AboutBoxDelegate(AboutBox));
        }

        #region Methods
        /// <summary>
        /// Every method in this region follows one pattern. It checks that the COM interface was
        /// obtained, throws InvalidActiveXStateException naming the member if it was not, and
        /// otherwise passes the call straight to the control with no other work.
        /// </summary>
        public virtual void OLEDrag()
        {
            if (ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("OLEDrag", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.OLEDrag();
        }
        public virtual void AboutBox()
        {
            if (ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("AboutBox", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.AboutBox();
        }
        public virtual void Stop()
        {
            if (ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("Stop", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.Stop();
        }
        /// <summary>
        /// Each argument is typed object so it can be left out. A C# caller that omits one passes
        /// Type.Missing, which goes to the control unchanged, so the control decides the repeat
        /// count and frame range in that case.
        /// </summary>
        public virtual void Play([Optional] object varRepeatCount, [Optional] object varStartFrame, [Optional] object varEndFrame)
        {
            if (ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("Play", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.Play(varRepeatCount, varStartFrame, varEndFrame);
        }
        /// <summary>
        /// The filename is handed to the control as is; nothing here checks it for null or for a
        /// missing file, so any failure comes from the COM call itself.
        /// </summary>
        public virtual void Open(string bstrFilename)
        {
            if (ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("Open", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.Open(bstrFilename);
        }
        public virtual void Close()
        {
            if (ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("Close", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.Close();
        }
        #endregion
        #region Properties
        /// <summary>
        /// AutoPlay and the other plain properties read and write the control directly and throw in
        /// both directions when ocx is null. DesignerSerializationVisibility.Hidden keeps the
        /// designer from writing them into form code, so their values are not stored there.
        /// </summary>
        [DispId(1)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool AutoPlay
        {
            get
            {
                if (ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AutoPlay", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AutoPlay;
            }
            set
            {
                if (ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AutoPlay", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AutoPlay = value;
            }
        }
        [DispId(2)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual Microsoft.PIA.MSComCtl2.BackStyleConstants BackStyle
        {
            get
            {
                if (ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BackStyle", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.BackStyle;
            }
            set
            {
                if (ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BackStyle", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BackStyle = value;
            }
        }
        [DispId(3)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool Center
        {
            get
            {
                if (ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Center", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Center;
            }
            set
            {
                if (ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Center", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Center = value;
            }
        }
        /// <summary>
        /// Enabled overrides the base Control property so that the control's own value is used once
        /// it exists.
        /// </summary>
        [DispId(-514)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(true)]
        public override bool Enabled
        {
            get
            {
                // The getter reads from the ActiveX control only when ocx is set and
                // base.PropsValid() reports that the hosted control's properties can be read.
                // Otherwise, for instance before the control is created, it returns the value
                // stored by Control.
                if (ocx != null && base.PropsValid())
                {
                    return this.ocx.Enabled;
                }
                else
                {
                    return base.Enabled;
                }
            }
            set
            {
                // The setter stores the value in the base class first, so the setting is kept even
                // with no control attached. The ActiveX control is updated only when ocx is set,
                // and no exception is thrown when it is not.
                base.Enabled = value;
                if (ocx != null)
                {
                    this.ocx.Enabled = value;
                }
            }
        }
        /// <summary>
        /// hWnd is read-only and is hidden from the property grid by Browsable(false). Like the
        /// other plain properties, it throws when no control is attached.
        /// </summary>
        [DispId(-515)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [ComAliasName("System.Int32")]
        [Browsable(false)]
        public virtual int hWnd
        {
            get
            {
                if (ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("hWnd", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.hWnd;
            }
        }
        [DispId(-501)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [ComAliasName("System.UInt32")]
        [Browsable(true)]
        public override Color BackColor
        {
            get
            {
                if (ocx != null && base.PropsValid())
                {
                    // The control keeps its color as an OLE color number. GetColorFromOleColor
                    // turns that into a Color here, and the setter uses GetOleColorFromColor for
                    // the reverse.
                    return AxHost.GetColorFromOleColor(this.ocx.BackColor);
                }
                else
                {
                    return base.BackColor;
                }
            }
            set
            {
                // As with Enabled, the base value is set first and the control is updated only
                // when present, so assigning BackColor never throws for a missing control.
                base.BackColor = value;
                if (ocx != null)
                {
                    this.ocx.BackColor = AxHost.GetOleColorFromColor(value);
                }
            }
        }
        /// <summary>
        /// OLEDropMode is a plain pass-through like AutoPlay, with the same null check on both
        /// accessors.
        /// </summary>
        [DispId(1551)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual Microsoft.PIA.MSComCtl2.OLEDropConstants OLEDropMode
        {
            get
            {
                if (ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("OLEDropMode", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.OLEDropMode;
            }
            set
            {
                if (ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("OLEDropMode", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.OLEDropMode = value;
            }
        }
        #endregion
        #region Events
        /// <summary>
        /// Each public event is backed by a private delegate field further down and is raised only
        /// by the matching internal RaiseOn method, which the multicaster calls. The Synchronized
        /// attribute makes add and remove lock on this instance, so handlers attached from more
        /// than one thread are not lost.
        /// </summary>
        public event DAnimationEvents_OLEDragDropEventHandler OLEDragDrop
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.OLEDragDropEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.OLEDragDropEvent -= value; }
        }
        public event DAnimationEvents_OLEDragOverEventHandler OLEDragOver
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.OLEDragOverEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.OLEDragOverEvent -= value; }
        }
        public event DAnimationEvents_OLECompleteDragEventHandler OLECompleteDrag
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.OLECompleteDragEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.OLECompleteDragEvent -= value; }
        }
        public event DAnimationEvents_OLESetDataEventHandler OLESetData
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.OLESetDataEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.OLESetDataEvent -= value; }
        }
        public event DAnimationEvents_OLEGiveFeedbackEventHandler OLEGiveFeedback
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.OLEGiveFeedbackEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.OLEGiveFeedbackEvent -= value; }
        }
        public event DAnimationEvents_OLEStartDragEventHandler OLEStartDrag
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.OLEStartDragEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.OLEStartDragEvent -= value; }
        }
        /// <summary>
        /// MouseUpEvent, MouseMoveEvent, MouseDownEvent and ClickEvent are separate from the
        /// MouseUp, MouseMove, MouseDown and Click events inherited from Control. The multicaster
        /// raises these events, not the inherited ones.
        /// </summary>
        public event DAnimationEvents_MouseUpEventHandler MouseUpEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.MouseUpEventEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.MouseUpEventEvent -= value; }
        }
        public event DAnimationEvents_MouseMoveEventHandler MouseMoveEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.MouseMoveEventEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.MouseMoveEventEvent -= value; }
        }
        public event DAnimationEvents_MouseDownEventHandler MouseDownEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.MouseDownEventEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.MouseDownEventEvent -= value; }
        }
        /// <summary>
        /// DblClick uses plain EventArgs because the sink's DblClick call carries no arguments.
        /// </summary>
        public event System.EventHandler DblClick
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.DblClickEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.DblClickEvent -= value; }
        }
        public event System.EventHandler ClickEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.ClickEventEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.ClickEventEvent -= value; }
        }
        #endregion
        /// <summary>
        /// AxHost calls this override to start receiving the control's events.
        /// </summary>
        protected override void CreateSink()
        {

            try
            {
                // The multicaster is given this host so that its sink methods can call the RaiseOn
                // methods below.
                this.eventMulticaster = new AxAnimationEventMulticaster(this);
                // The cookie connects the multicaster as the sink for the control's
                // DAnimationEvents connection point, and it is kept so DetachSink can disconnect
                // later. If either step throws, the exception is swallowed, no events are
                // delivered, and cookie may stay null.
                this.cookie = new AxHost.ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(DAnimationEvents));
            }
            catch (Exception )
            {

            }

        }

        protected override void DetachSink()
        {

            try
            {
                // Disconnect ends the event subscription. Any exception is caught and dropped,
                // including a NullReferenceException when CreateSink never set cookie.
                this.cookie.Disconnect();
            }
            catch (Exception )
            {

            }

        }

        protected override void AttachInterfaces()
        {

            try
            {
                // GetOcx returns the hosted control's object, which is cast to IAnimation. If the
                // call or the cast fails, ocx stays null, and the methods and plain properties
                // then throw InvalidActiveXStateException.
                this.ocx = ((IAnimation)(this.GetOcx()));
            }
            catch (Exception )
            {

            }
        }
        /// <summary>
        /// This field stays null until AttachInterfaces succeeds, and every forwarding member tests
        /// it before use.
        /// </summary>
        private IAnimation ocx;
        /// <summary>
        /// The sink object is held in a field so that this host keeps a reference to it while the
        /// connection is open.
        /// </summary>
        private AxAnimationEventMulticaster eventMulticaster;

        private AxHost.ConnectionPointCookie cookie;
        /// <summary>
        /// Each RaiseOn method calls its delegate field only when at least one handler is attached,
        /// and it passes on the sender and argument object it receives unchanged. The multicaster
        /// always passes this host as the sender.
        /// </summary>
        internal void RaiseOnOLEDragDrop(object sender, DAnimationEvents_OLEDragDropEvent e)
        {

            if ((this.OLEDragDropEvent != null))
            {
                this.OLEDragDropEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This backing field for OLEDragDrop is changed only through the synchronized add and
        /// remove accessors above.
        /// </summary>
        private DAnimationEvents_OLEDragDropEventHandler OLEDragDropEvent;
        
        internal void RaiseOnOLEDragOver(object sender, DAnimationEvents_OLEDragOverEvent e)
        {

            if ((this.OLEDragOverEvent != null))
            {
                this.OLEDragOverEvent(sender, e);
            }
        }
        
        private DAnimationEvents_OLEDragOverEventHandler OLEDragOverEvent;
        
        internal void RaiseOnOLECompleteDrag(object sender, DAnimationEvents_OLECompleteDragEvent e)
        {

            if ((this.OLECompleteDragEvent != null))
            {
                this.OLECompleteDragEvent(sender, e);
            }
        }
        
        private DAnimationEvents_OLECompleteDragEventHandler OLECompleteDragEvent;
        
        internal void RaiseOnOLESetData(object sender, DAnimationEvents_OLESetDataEvent e)
        {

            if ((this.OLESetDataEvent != null))
            {
                this.OLESetDataEvent(sender, e);
            }
        }
        
        private DAnimationEvents_OLESetDataEventHandler OLESetDataEvent;
        
        internal void RaiseOnOLEGiveFeedback(object sender, DAnimationEvents_OLEGiveFeedbackEvent e)
        {

            if ((this.OLEGiveFeedbackEvent != null))
            {
                this.OLEGiveFeedbackEvent(sender, e);
            }
        }
        
        private DAnimationEvents_OLEGiveFeedbackEventHandler OLEGiveFeedbackEvent;
        
        internal void RaiseOnOLEStartDrag(object sender, DAnimationEvents_OLEStartDragEvent e)
        {

            if ((this.OLEStartDragEvent != null))
            {
                this.OLEStartDragEvent(sender, e);
            }
        }
        
        private DAnimationEvents_OLEStartDragEventHandler OLEStartDragEvent;
        
        /// <summary>
        /// For the mouse events the argument object is only read by handlers; changes made to it do
        /// not reach the control.
        /// </summary>
        internal void RaiseOnMouseUpEvent(object sender, DAnimationEvents_MouseUpEvent e)
        {

            if ((this.MouseUpEventEvent != null))
            {
                this.MouseUpEventEvent(sender, e);
            }
        }
        
        private DAnimationEvents_MouseUpEventHandler MouseUpEventEvent;
        
        internal void RaiseOnMouseMoveEvent(object sender, DAnimationEvents_MouseMoveEvent e)
        {

            if ((this.MouseMoveEventEvent != null))
            {
                this.MouseMoveEventEvent(sender, e);
            }
        }
        
        private DAnimationEvents_MouseMoveEventHandler MouseMoveEventEvent;
        
        internal void RaiseOnMouseDownEvent(object sender, DAnimationEvents_MouseDownEvent e)
        {

            if ((this.MouseDownEventEvent != null))
            {
                this.MouseDownEventEvent(sender, e);
            }
        }
        
        private DAnimationEvents_MouseDownEventHandler MouseDownEventEvent;
        
        internal void RaiseOnDblClick(object sender, System.EventArgs e)
        {

            if ((this.DblClickEvent != null))
            {
                this.DblClickEvent(sender, e);
            }
        }
        
        private System.EventHandler DblClickEvent;
        
        internal void RaiseOnClickEvent(object sender, System.EventArgs e)
        {

            if ((this.ClickEventEvent != null))
            {
                this.ClickEventEvent(sender, e);
            }
        }
        
        private System.EventHandler ClickEventEvent;
    }
    /// <summary>
    ///This class contains the event parameters for the OLECompleteDrag event.
    /// </summary>
    public class DAnimationEvents_OLECompleteDragEvent
    {

        /// <summary>
        /// Handlers may overwrite effect, and the multicaster copies the new value back into the
        /// ref argument that the control passed.
        /// </summary>
        public int effect;

        public DAnimationEvents_OLECompleteDragEvent(int effect)
        {
            this.effect = effect;
        }
    }

    /// <summary>
    ///This class contains the event parameters for the OLESetData event.
    /// </summary>
    public class DAnimationEvents_OLESetDataEvent
    {

        /// <summary>
        /// Both fields are public and writable. After the OLESetData handlers return, the
        /// multicaster sends their current values back to the control, so a handler can replace
        /// data or change dataFormat.
        /// </summary>
        public Microsoft.PIA.MSComCtl2.DataObject data;

        public short dataFormat;

        public DAnimationEvents_OLESetDataEvent(Microsoft.PIA.MSComCtl2.DataObject data, short dataFormat)
        {
            this.data = data;
            this.dataFormat = dataFormat;
        }
    }

    /// <summary>
    ///This class contains the event parameters for the OLEGiveFeedback event.
    /// </summary>
    public class DAnimationEvents_OLEGiveFeedbackEvent
    {

        public int effect;

        /// <summary>
        /// Both effect and defaultCursors are copied back to the control after the handlers return.
        /// </summary>
        public bool defaultCursors;

        public DAnimationEvents_OLEGiveFeedbackEvent(int effect, bool defaultCursors)
        {
            this.effect = effect;
            this.defaultCursors = defaultCursors;
        }
    }

    /// <summary>
    ///This class contains the event parameters for the OLEStartDrag event.
    /// </summary>
    public class DAnimationEvents_OLEStartDragEvent
    {

        public Microsoft.PIA.MSComCtl2.DataObject data;

        /// <summary>
        /// A handler can change data or allowedEffects before the multicaster copies them back to
        /// the control's ref arguments.
        /// </summary>
        public int allowedEffects;

        public DAnimationEvents_OLEStartDragEvent(Microsoft.PIA.MSComCtl2.DataObject data, int allowedEffects)
        {
            this.data = data;
            this.allowedEffects = allowedEffects;
        }
    }
    /// <summary>
    ///This class implements the multicast event handler for the Animation ActiveX control.
    /// </summary>
    public class AxAnimationEventMulticaster : Microsoft.PIA.MSComCtl2.DAnimationEvents
    {

        /// <summary>
        /// This is the host whose RaiseOn methods receive every event. It is also passed as the
        /// sender, so handlers see the AxAnimation rather than this object.
        /// </summary>
        private AxAnimation parent;
        
        public AxAnimationEventMulticaster(AxAnimation parent)
        {
            this.parent = parent;
        }

        /// <summary>
        ///Multicast event for Microsoft.PIA.MSComCtl2.DAnimationEvents_Event.OLEDragDrop.
        /// </summary>
        public virtual void OLEDragDrop(ref Microsoft.PIA.MSComCtl2.DataObject data, ref int effect, ref short button, ref short shift, ref float x, ref float y)
        {

            // The by-reference arguments are copied into a mutable object because a standard event
            // handler cannot take them by ref; the copy-back below is what lets handlers change
            // the values the control sees.
            DAnimationEvents_OLEDragDropEvent e = new DAnimationEvents_OLEDragDropEvent(data, effect, button, shift, x, y);

            this.parent.RaiseOnOLEDragDrop(parent, e);

            // Every field is written back, even an unchanged one, so the control receives exactly
            // what the handlers left. With no handlers attached, the values go back as they came
            // in.
            data = e.data;
            effect = e.effect;
            button = e.button;
            shift = e.shift;
            x = e.x;
            y = e.y;
        }

        /// <summary>
        ///Multicast event for Microsoft.PIA.MSComCtl2.DAnimationEvents_Event.OLEDragOver.
        /// </summary>
        public virtual void OLEDragOver(ref Microsoft.PIA.MSComCtl2.DataObject data, ref int effect, ref short button, ref short shift, ref float x, ref float y, ref short state)
        {

            // The round trip is the same as for OLEDragDrop, with state added to both the copy-in
            // and the copy-back.
            DAnimationEvents_OLEDragOverEvent e = new DAnimationEvents_OLEDragOverEvent(data, effect, button, shift, x, y, state);

            this.parent.RaiseOnOLEDragOver(parent, e);

            data = e.data;
            effect = e.effect;
            button = e.button;
            shift = e.shift;
            x = e.x;
            y = e.y;
            state = e.state;
        }

        /// <summary>
        ///Multicast event for Microsoft.PIA.MSComCtl2.DAnimationEvents_Event.OLECompleteDrag.
        /// </summary>
        public virtual void OLECompleteDrag(ref int effect)
        {

            DAnimationEvents_OLECompleteDragEvent e = new DAnimationEvents_OLECompleteDragEvent(effect);

            // Suppose the control passes an effect of 1 and a handler sets e.effect to 0. The line
            // below then writes 0 into the ref argument, and the control reads 0 when this call
            // returns.
            this.parent.RaiseOnOLECompleteDrag(parent, e);

            effect = e.effect;
        }

        /// <summary>
        ///Multicast event for Microsoft.PIA.MSComCtl2.DAnimationEvents_Event.OLESetData.
        /// </summary>
        public virtual void OLESetData(ref Microsoft.PIA.MSComCtl2.DataObject data, ref short dataFormat)
        {

            DAnimationEvents_OLESetDataEvent e = new DAnimationEvents_OLESetDataEvent(data, dataFormat);

            this.parent.RaiseOnOLESetData(parent, e);

            data = e.data;
            dataFormat = e.dataFormat;
        }

        /// <summary>
        ///Multicast event for Microsoft.PIA.MSComCtl2.DAnimationEvents_Event.OLEGiveFeedback.
        /// </summary>
        public virtual void OLEGiveFeedback(ref int effect, ref bool defaultCursors)
        {

            DAnimationEvents_OLEGiveFeedbackEvent e = new DAnimationEvents_OLEGiveFeedbackEvent(effect, defaultCursors);

            // Handlers receive one object holding both values, and any edits they make are applied
            // below in the same order the values came in.
            this.parent.RaiseOnOLEGiveFeedback(parent, e);

            effect = e.effect;
            defaultCursors = e.defaultCursors;
        }

        /// <summary>
        ///Multicast event for Microsoft.PIA.MSComCtl2.DAnimationEvents_Event.OLEStartDrag.
        /// </summary>
        public virtual void OLEStartDrag(ref Microsoft.PIA.MSComCtl2.DataObject data, ref int allowedEffects)
        {

            DAnimationEvents_OLEStartDragEvent e = new DAnimationEvents_OLEStartDragEvent(data, allowedEffects);

            // The handlers run before data and allowedEffects are read back, so only their final
            // values reach the control.
            this.parent.RaiseOnOLEStartDrag(parent, e);

            data = e.data;
            allowedEffects = e.allowedEffects;
        }

        /// <summary>
        ///Multicast event for Microsoft.PIA.MSComCtl2.DAnimationEvents_Event.MouseUp.
        /// </summary>
        public virtual void MouseUp(short button, short shift, int x, int y)
        {

            // Mouse arguments arrive by value, so nothing is returned to the control, whatever the
            // handlers do to e.
            DAnimationEvents_MouseUpEvent e = new DAnimationEvents_MouseUpEvent(button, shift, x, y);

            this.parent.RaiseOnMouseUpEvent(parent, e);
        }

        /// <summary>
        ///Multicast event for Microsoft.PIA.MSComCtl2.DAnimationEvents_Event.MouseMove.
        /// </summary>
        public virtual void MouseMove(short button, short shift, int x, int y)
        {

            DAnimationEvents_MouseMoveEvent e = new DAnimationEvents_MouseMoveEvent(button, shift, x, y);

            this.parent.RaiseOnMouseMoveEvent(parent, e);
        }

        /// <summary>
        ///Multicast event for Microsoft.PIA.MSComCtl2.DAnimationEvents_Event.MouseDown.
        /// </summary>
        public virtual void MouseDown(short button, short shift, int x, int y)
        {

            DAnimationEvents_MouseDownEvent e = new DAnimationEvents_MouseDownEvent(button, shift, x, y);

            this.parent.RaiseOnMouseDownEvent(parent, e);
        }

        /// <summary>
        ///Multicast event for Microsoft.PIA.MSComCtl2.DAnimationEvents_Event.DblClick.
        /// </summary>
        public virtual void DblClick()
        {

            // A new EventArgs is created for each call; DblClick and Click carry no data for
            // handlers to read or change.
            System.EventArgs e = new System.EventArgs();

            this.parent.RaiseOnDblClick(parent, e);
        }

        /// <summary>
        ///Multicast event for Microsoft.PIA.MSComCtl2.DAnimationEvents_Event.Click.
        /// </summary>
        public virtual void Click()
        {

            System.EventArgs e = new System.EventArgs();

            this.parent.RaiseOnClickEvent(parent, e);
        }
    }
}
