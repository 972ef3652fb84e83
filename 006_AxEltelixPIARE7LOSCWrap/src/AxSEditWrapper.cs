namespace AxEltelix.PIA.RE7.LO_SCWrap {
    using Eltelix.PIA.RE7.LO_SCWrap;

    /// <summary>
    /// Purpose:  Provides event argument wrapper for ButtonClick event
    /// Parameters: lbutton - the button clicked: 1 the main button, 2 the secondary one
    /// </summary>
    public class __SEditWrapper_ButtonClickEvent {
        public int lbutton;
        public __SEditWrapper_ButtonClickEvent(int lbutton) {
            this.lbutton = lbutton;
        }
    } // __SEditWrapper_ButtonClickEvent

    /// <summary>
    /// Purpose:  Provides event argument wrapper for KeyDown event; keyCode and shift go back to
    /// the control.
    /// </summary>
    public class __SEditWrapper_KeyDownEvent {
        public short keyCode;
        public short shift;
        public __SEditWrapper_KeyDownEvent(short keyCode, short shift) {
            this.keyCode = keyCode;
            this.shift = shift;
        }
    } // __SEditWrapper_KeyDownEvent

    public delegate void __SEditWrapper_ButtonClickEventHandler(object sender, __SEditWrapper_ButtonClickEvent e);
    public delegate void __SEditWrapper_KeyDownEventHandler(object sender, __SEditWrapper_KeyDownEvent e);

    /// <summary>
    /// Wrapper of the edit control with buttons (coclass SEditWrapperClass) for Windows Forms,
    /// with the members and events the plug-in uses. The control is the managed stand-in made
    /// from the ProgId LO_SCWrap.SEditWrapper (see ManagedAxHost).
    /// </summary>
    [System.Windows.Forms.AxHost.Clsid("{dd02f1c2-c887-4b0c-83ac-211d3588516d}")]
    [System.ComponentModel.DesignTimeVisible(true)]
    public class AxSEditWrapper : ManagedAxHost {
        private SEditWrapper ocx;

        public AxSEditWrapper() : base("dd02f1c2-c887-4b0c-83ac-211d3588516d", "LO_SCWrap.SEditWrapper") {
        }

        public virtual object TextBoxObject { get { return ocx.TextBoxObject; } }
        public virtual bool CtlEnabled { get { return ocx.CtlEnabled; } set { ocx.CtlEnabled = value; } }
        public virtual bool Locked { get { return ocx.Locked; } set { ocx.Locked = value; } }
        public virtual bool ShowSecondaryButton { get { return ocx.ShowSecondaryButton; } set { ocx.ShowSecondaryButton = value; } }
        public virtual BitmapStyles style { get { return ocx.style; } set { ocx.style = value; } }
        public virtual BitmapStyles styleSecondary { get { return ocx.styleSecondary; } set { ocx.styleSecondary = value; } }

        public event __SEditWrapper_ButtonClickEventHandler ButtonClick;
        public event __SEditWrapper_KeyDownEventHandler KeyDownEvent;

        protected override void AttachInterfaces() {
            ocx = (SEditWrapper)GetOcx();
        }

        protected override void CreateSink() {
            ocx.add_ButtonClick(OnButtonClick);
            ocx.add_KeyDown(OnKeyDown);
        }

        protected override void DetachSink() {
            ocx.remove_ButtonClick(OnButtonClick);
            ocx.remove_KeyDown(OnKeyDown);
        }

        private void OnButtonClick(int lbutton) {
            ButtonClick?.Invoke(this, new __SEditWrapper_ButtonClickEvent(lbutton));
        }

        private void OnKeyDown(ref short keyCode, ref short shift) {
            __SEditWrapper_KeyDownEvent e = new __SEditWrapper_KeyDownEvent(keyCode, shift);
            KeyDownEvent?.Invoke(this, e);
            keyCode = e.keyCode;
            shift = e.shift;
        }
    }
}
