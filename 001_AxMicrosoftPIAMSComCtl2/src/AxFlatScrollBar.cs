/*
 * Wraps an ActiveX flat scroll bar, identified by its class id, as a Windows Forms AxHost control.
 * AttachInterfaces casts the hosted object to IFlatSB and stores it in ocx. CreateSink then
 * connects an AxFlatScrollBarEventMulticaster to the control's DFlatSBEvents connection point, and
 * DetachSink disconnects it again. Properties and methods forward to ocx and throw
 * InvalidActiveXStateException while it is null; Enabled is the exception and falls back to the
 * base control. Scroll and Change callbacks travel from the multicaster through RaiseOnScroll and
 * RaiseOnChange to handlers stored in two delegate fields.
 */
namespace AxMicrosoft.PIA.MSComCtl2
{
    using System.ComponentModel;
    using System.Drawing;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;
    using Microsoft.PIA.MSComCtl2;
    using System;

    /// <summary>
    /// The class id in ClsidAttribute matches the string passed to the base constructor.
    /// DefaultProperty names _Value, which carries dispatch id 0.
    /// </summary>
    [DefaultEvent("Change"), DefaultProperty("_Value"), AxHost.ClsidAttribute("{fe38753a-44a3-11d1-b5b7-0000c09000c4}"), DesignTimeVisible(true)]
    public class AxFlatScrollBar : AxHost
    {
        /// <summary>
        /// Stays null until AttachInterfaces succeeds. Every forwarding member checks it before
        /// use.
        /// </summary>
        private IFlatSB ocx;
        /// <summary>
        /// Created in CreateSink and handed to the connection point together with ocx.
        /// </summary>
        private AxFlatScrollBarEventMulticaster eventMulticaster;
        /// <summary>
        /// Set only when the connection in CreateSink succeeds. DetachSink uses it to disconnect.
        /// </summary>
        private AxHost.ConnectionPointCookie cookie;
        /// <summary>
        /// Holds the combined Scroll handlers, or null when none are attached. Change uses the
        /// field below in the same way.
        /// </summary>
        private EventHandler onScrollEvent;
        private EventHandler onChangeEvent;

        /// <summary>
        /// Registers AboutBox as the about-box delegate, so a request for the about box ends in
        /// ocx.AboutBox().
        /// </summary>
        public AxFlatScrollBar() : base("fe38753a-44a3-11d1-b5b7-0000c09000c4")
        {
            base.SetAboutBoxDelegate(new AboutBoxDelegate(this.AboutBox));
        }

        [Browsable(true), DispId(1), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual FlatScrollBarAppearanceConstants Appearance
        {
            get
            {
                // Every wrapped property and method except Enabled uses this guard. With no
                // interface yet, it throws an exception naming the member and the kind of access,
                // rather than a NullReferenceException.
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Appearance", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Appearance;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Appearance", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Appearance = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(true), DispId(2)]
        public virtual ArrowsConstants Arrows
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Arrows", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Arrows;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Arrows", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Arrows = value;
            }
        }

        /// <summary>
        /// Unlike the other properties, Enabled never throws for a missing control, because it also
        /// has the base Control.Enabled to fall back on.
        /// </summary>
        [Browsable(true), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(-514)]
        public override bool Enabled
        {
            get
            {
                // Reads from the ActiveX control only when it exists and base.PropsValid() holds.
                // Otherwise the getter returns the inherited Windows Forms value.
                if ((this.ocx != null) && base.PropsValid())
                {
                    return this.ocx.Enabled;
                }
                return base.Enabled;
            }
            set
            {
                // The base value is set first and unconditionally, so the value is kept even
                // before ocx exists. The control receives it only if it is already attached.
                base.Enabled = value;
                if (this.ocx != null)
                {
                    this.ocx.Enabled = value;
                }
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(-515), Browsable(false), ComAliasName("System.Int32")]
        public virtual int hWnd
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("hWnd", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.hWnd;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("hWnd", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.hWnd = value;
            }
        }

        /// <summary>
        /// LargeChange, SmallChange, Min, Max and Value are shorts, so each is limited to -32768
        /// through 32767. Range checks between them are left to the ActiveX control.
        /// </summary>
        [Browsable(true), DispId(3), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual short LargeChange
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("LargeChange", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.LargeChange;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("LargeChange", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.LargeChange = value;
            }
        }

        [Browsable(true), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(4)]
        public virtual short Min
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Min", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Min;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Min", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Min = value;
            }
        }

        [Browsable(true), DispId(5), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual short Max
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Max", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Max;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Max", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Max = value;
            }
        }

        [DispId(6), Browsable(true), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), ComAliasName("stdole.IPictureDisp")]
        public virtual Image MouseIcon
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("MouseIcon", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // Converts the control's picture object into an Image on each read, so each get
                // produces a separate conversion.
                return AxHost.GetPictureFromIPicture(this.ocx.MouseIcon);
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("MouseIcon", AxHost.ActiveXInvokeKind.PropertySet);
                }
                // Converts the Image into an OLE picture and casts it to IPictureDisp before
                // passing it to the control.
                this.ocx.MouseIcon = (stdole.IPictureDisp) AxHost.GetIPictureFromPicture(value);
            }
        }

        [Browsable(true), DispId(7), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual MousePointerConstants MousePointer
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("MousePointer", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.MousePointer;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("MousePointer", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.MousePointer = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(true), DispId(8)]
        public virtual OrientationConstants Orientation
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Orientation", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Orientation;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Orientation", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Orientation = value;
            }
        }

        [Browsable(true), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(9)]
        public virtual short SmallChange
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("SmallChange", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.SmallChange;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("SmallChange", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.SmallChange = value;
            }
        }

        /// <summary>
        /// Value uses dispatch id 10, while _Value below uses id 0. Both forward to their own
        /// IFlatSB members.
        /// </summary>
        [Browsable(true), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(10)]
        public virtual short Value
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Value", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Value;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Value", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Value = value;
            }
        }

        /// <summary>
        /// Dispatch id 0 marks the control's value member, and this property is also the class's
        /// DefaultProperty. It is hidden from the property browser.
        /// </summary>
        [DispId(0), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual short _Value
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("_Value", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx._Value;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("_Value", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx._Value = value;
            }
        }

        // Events
        public event EventHandler Scroll
        {
            // Synchronized makes the add and remove accessors lock on this instance, so concurrent
            // subscribers do not lose each other's handlers.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                // Combine with a null field returns value itself, and Remove returns null once the
                // last handler is gone. That null is what the Raise methods test for.
                this.onScrollEvent = (EventHandler) Delegate.Combine(this.onScrollEvent, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.onScrollEvent = (EventHandler) Delegate.Remove(this.onScrollEvent, value);
            }
        }

        public event EventHandler Change
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this.onChangeEvent = (EventHandler) Delegate.Combine(this.onChangeEvent, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.onChangeEvent = (EventHandler) Delegate.Remove(this.onChangeEvent, value);
            }
        }

        /// <summary>
        /// Calls the ActiveX control's own Refresh. Control.Refresh, inherited by this class, stays
        /// a separate method.
        /// </summary>
        public virtual void CtlRefresh()
        {
            if (this.ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("CtlRefresh", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.Refresh();
        }

        /// <summary>
        /// Reached directly or through the about-box delegate registered in the constructor. It
        /// throws if the control has not been attached.
        /// </summary>
        public virtual void AboutBox()
        {
            if (this.ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("AboutBox", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.AboutBox();
        }

        /// <summary>
        /// Passes this.ocx to the connection point, so it needs AttachInterfaces to have set ocx
        /// first. Any failure is swallowed, which leaves cookie unset and the events unconnected.
        /// </summary>
        protected override void CreateSink()
        {
            try
            {
                this.eventMulticaster = new AxFlatScrollBarEventMulticaster(this);
                // Connects the multicaster to the control's DFlatSBEvents connection point.
                // Afterwards the control's Scroll and Change callbacks arrive at the multicaster.
                this.cookie = new AxHost.ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(DFlatSBEvents));
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Every exception from Disconnect is caught and ignored, including the one raised when
        /// CreateSink never set cookie.
        /// </summary>
        protected override void DetachSink()
        {
            try
            {
                this.cookie.Disconnect();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// If GetOcx fails or the object does not implement IFlatSB, the exception is swallowed.
        /// ocx then stays null and the guarded members throw.
        /// </summary>
        protected override void AttachInterfaces()
        {
            try
            {
                this.ocx = (IFlatSB) this.GetOcx();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Called by the multicaster with the wrapper as sender. It does nothing when no Scroll
        /// handler is attached, and RaiseOnChange does the same for Change.
        /// </summary>
        internal void RaiseOnScroll(object sender, EventArgs e)
        {
            if (this.onScrollEvent != null)
            {
                this.onScrollEvent(sender, e);
            }
        }

        internal void RaiseOnChange(object sender, EventArgs e)
        {
            if (this.onChangeEvent != null)
            {
                this.onChangeEvent(sender, e);
            }
        }
    }

    /// <summary>
    /// Implements DFlatSBEvents for one AxFlatScrollBar. Both callbacks carry no data, so each one
    /// passes a new empty EventArgs and reads nothing back.
    /// </summary>
    public class AxFlatScrollBarEventMulticaster : DFlatSBEvents
    {
        private AxFlatScrollBar parent;

        public AxFlatScrollBarEventMulticaster(AxFlatScrollBar parent)
        {
            this.parent = parent;
        }

        /// <summary>
        /// The control calls this through the connection point set up in CreateSink. It forwards to
        /// RaiseOnScroll, and Change forwards to RaiseOnChange the same way.
        /// </summary>
        public virtual void Scroll()
        {
            EventArgs e = new EventArgs();
            this.parent.RaiseOnScroll(this.parent, e);
        }

        public virtual void Change()
        {
            EventArgs e = new EventArgs();
            this.parent.RaiseOnChange(this.parent, e);
        }
    }
}
