namespace AxMicrosoft.PIA.MSComCtl2 {
    using System;
    using System.Drawing;
    using System.Linq;
    using System.Reflection;
    using System.Reflection.Emit;
    using System.Windows.Forms;

    /// <summary>
    /// Base of AxAnimation where there is no ActiveX (Mono), as 006's ManagedAxHost: AxHost cannot
    /// create the control and throws in the members overridden below. The wrapper therefore hosts
    /// the managed stand-in of the control, made by CreateObject from its ProgId, as a docked
    /// child, and takes Control's own behaviour for those members. No event sink is connected:
    /// the stand-in has no connection points (Mono's ConnectionPointCookie throws, even when
    /// finalized).
    /// </summary>
    public abstract class ManagedAxHost : AxHost {
        private delegate void MessageCall(Control c, ref Message m);
        private delegate bool PreProcessCall(Control c, ref Message m);

        private static readonly Action<Control> createHandle = ControlCall<Action<Control>>("CreateHandle");
        private static readonly Action<Control, EventArgs> onHandleCreated = ControlCall<Action<Control, EventArgs>>("OnHandleCreated");
        private static readonly Action<Control, EventArgs> onLostFocus = ControlCall<Action<Control, EventArgs>>("OnLostFocus");
        private static readonly Action<Control, bool> setVisibleCore = ControlCall<Action<Control, bool>>("SetVisibleCore");
        private static readonly MessageCall wndProc = ControlCall<MessageCall>("WndProc");
        private static readonly PreProcessCall preProcessMessage = ControlCall<PreProcessCall>("PreProcessMessage");
        private static readonly Func<Control, char, bool> isInputChar = ControlCall<Func<Control, char, bool>>("IsInputChar");
        private static readonly Func<Control, char, bool> processMnemonic = ControlCall<Func<Control, char, bool>>("ProcessMnemonic");
        private static readonly Func<Control, Rectangle, SizeF, BoundsSpecified, Rectangle> getScaledBounds =
            ControlCall<Func<Control, Rectangle, SizeF, BoundsSpecified, Rectangle>>("GetScaledBounds");

        private readonly Control ocxControl;

        protected ManagedAxHost(string clsid, string progId) : base(clsid) {
            ocxControl = (Control)Microsoft.VisualBasic.Interaction.CreateObject(progId);
            ocxControl.Dock = DockStyle.Fill;
            Controls.Add(ocxControl);
            AttachInterfaces();
        }

        /// <summary>The hosted control (AxHost's own is never created).</summary>
        public new object GetOcx() {
            return ocxControl;
        }

        /// <summary>
        /// False: the host keeps Enabled and BackColor itself (their setters pass them on), as
        /// AxHost's colour conversions need COM.
        /// </summary>
        protected new bool PropsValid() {
            return false;
        }

        /// <summary>A delegate calling Control's own implementation of a virtual member, skipping AxHost's override.</summary>
        private static T ControlCall<T>(string name) where T : Delegate {
            MethodInfo invoke = typeof(T).GetMethod("Invoke");
            Type[] types = invoke.GetParameters().Select(p => p.ParameterType).ToArray();
            MethodInfo target = typeof(Control).GetMethod(name, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic,
                                                          null, types.Skip(1).ToArray(), null);
            DynamicMethod method = new DynamicMethod(name, invoke.ReturnType, types, typeof(Control), true);
            ILGenerator il = method.GetILGenerator();
            for (short i = 0; i < types.Length; i++) {
                il.Emit(OpCodes.Ldarg, i);
            }
            il.Emit(OpCodes.Call, target);
            il.Emit(OpCodes.Ret);
            return (T)method.CreateDelegate(typeof(T));
        }

        protected override void CreateHandle() { createHandle(this); }
        protected override void OnHandleCreated(EventArgs e) { onHandleCreated(this, e); }
        protected override void OnLostFocus(EventArgs e) { onLostFocus(this, e); }
        protected override void SetVisibleCore(bool value) { setVisibleCore(this, value); }
        protected override void WndProc(ref Message m) { wndProc(this, ref m); }
        public override bool PreProcessMessage(ref Message msg) { return preProcessMessage(this, ref msg); }
        protected override bool IsInputChar(char charCode) { return isInputChar(this, charCode); }
        protected override bool ProcessMnemonic(char charCode) { return processMnemonic(this, charCode); }
        protected override Rectangle GetScaledBounds(Rectangle bounds, SizeF factor, BoundsSpecified specified) {
            return getScaledBounds(this, bounds, factor, specified);
        }
    }
}
