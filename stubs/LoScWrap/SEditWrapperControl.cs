// Stand-in for the host's edit ActiveX control with buttons (LO_SCWrap.SEditWrapper, coclass
// SEditWrapperClass), which cannot run here: a text box with a main and a secondary button,
// raising the control's events through __SEditWrapper_Event (ButtonClick with 1 for the main
// button and 2 for the secondary one; the keys typed in the box).
namespace LoScWrap
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using Eltelix.PIA.RE7.LO_SCWrap;

    [ProgId("LO_SCWrap.SEditWrapper"), ComVisible(true), ClassInterface(ClassInterfaceType.None)]
    public class SEditWrapperControl : UserControl, SEditWrapper
    {
        private readonly TextBox box = new TextBox { Dock = DockStyle.Fill };
        private readonly Button button = new Button { Dock = DockStyle.Right, Width = 24 };
        private readonly Button secondary = new Button { Dock = DockStyle.Right, Width = 24, Visible = false };
        private readonly TextBoxObject textBoxObject;
        private readonly Dictionary<string, Delegate> handlers = new Dictionary<string, Delegate>();
        private BitmapStyles primaryStyle, secondaryStyle;
        private bool ctlEnabled = true;

        public SEditWrapperControl()
        {
            textBoxObject = new TextBoxObject(box);
            Height = box.PreferredHeight;
            Controls.Add(box);
            Controls.Add(secondary);
            Controls.Add(button);
            style = BitmapStyles.styEllipses;
            styleSecondary = BitmapStyles.styEllipses;
            button.Click += (s, e) => Raise<__SEditWrapper_ButtonClickEventHandler>("ButtonClick")?.Invoke(1);
            secondary.Click += (s, e) => Raise<__SEditWrapper_ButtonClickEventHandler>("ButtonClick")?.Invoke(2);
            box.TextChanged += (s, e) => Raise<__SEditWrapper_ChangeEventHandler>("Change")?.Invoke();
            box.KeyDown += (s, e) => e.Handled = RaiseKey("KeyDown", e);
            box.KeyUp += (s, e) => e.Handled = RaiseKey("KeyUp", e);
            box.KeyPress += (s, e) =>
            {
                short ascii = (short)e.KeyChar;
                Raise<__SEditWrapper_KeyPressEventHandler>("KeyPress")?.Invoke(ref ascii);
                e.KeyChar = (char)ascii;
                e.Handled = ascii == 0;
            };
            box.GotFocus += (s, e) => Raise<__SEditWrapper_ctlGotFocusEventHandler>("ctlGotFocus")?.Invoke();
            box.LostFocus += (s, e) => Raise<__SEditWrapper_ctlLostFocusEventHandler>("ctlLostFocus")?.Invoke();
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            box.Focus();
        }

        public object TextBoxObject => textBoxObject;

        /// <summary>A disabled control greys its text box and buttons.</summary>
        public bool CtlEnabled
        {
            get => ctlEnabled;
            set => ctlEnabled = box.Enabled = button.Enabled = secondary.Enabled = value;
        }

        public bool Locked
        {
            get => textBoxObject.Locked;
            set => textBoxObject.Locked = value;
        }

        public bool ShowSecondaryButton
        {
            get => secondary.Visible;
            set => secondary.Visible = value;
        }

        public BitmapStyles style
        {
            get => primaryStyle;
            set => button.Text = Glyph(primaryStyle = value);
        }

        public BitmapStyles styleSecondary
        {
            get => secondaryStyle;
            set => secondary.Text = Glyph(secondaryStyle = value);
        }

        public bool get_ShowCalendar() => throw new NotSupportedException("The stand-in edit control has no calendar; the plug-in does not use it.");
        public void set_ShowCalendar(ref bool p0) => throw new NotSupportedException("The stand-in edit control has no calendar; the plug-in does not use it.");
        public string get_Text() => box.Text;
        public void set_Text(ref string p0) => box.Text = p0;

        public void add_ButtonClick(__SEditWrapper_ButtonClickEventHandler handler) => Add("ButtonClick", handler);
        public void remove_ButtonClick(__SEditWrapper_ButtonClickEventHandler handler) => Remove("ButtonClick", handler);
        public void add_Change(__SEditWrapper_ChangeEventHandler handler) => Add("Change", handler);
        public void remove_Change(__SEditWrapper_ChangeEventHandler handler) => Remove("Change", handler);
        public void add_KeyDown(__SEditWrapper_KeyDownEventHandler handler) => Add("KeyDown", handler);
        public void remove_KeyDown(__SEditWrapper_KeyDownEventHandler handler) => Remove("KeyDown", handler);
        public void add_KeyPress(__SEditWrapper_KeyPressEventHandler handler) => Add("KeyPress", handler);
        public void remove_KeyPress(__SEditWrapper_KeyPressEventHandler handler) => Remove("KeyPress", handler);
        public void add_KeyUp(__SEditWrapper_KeyUpEventHandler handler) => Add("KeyUp", handler);
        public void remove_KeyUp(__SEditWrapper_KeyUpEventHandler handler) => Remove("KeyUp", handler);
        public void add_ctlLostFocus(__SEditWrapper_ctlLostFocusEventHandler handler) => Add("ctlLostFocus", handler);
        public void remove_ctlLostFocus(__SEditWrapper_ctlLostFocusEventHandler handler) => Remove("ctlLostFocus", handler);
        public void add_ctlGotFocus(__SEditWrapper_ctlGotFocusEventHandler handler) => Add("ctlGotFocus", handler);
        public void remove_ctlGotFocus(__SEditWrapper_ctlGotFocusEventHandler handler) => Remove("ctlGotFocus", handler);

        // The calculator, calendar and button mouse events are never raised: the stand-in has
        // neither a calculator nor a calendar, and the plug-in handles none of them.
        public void add_InitCalculatorProps(__SEditWrapper_InitCalculatorPropsEventHandler handler) => Add("InitCalculatorProps", handler);
        public void remove_InitCalculatorProps(__SEditWrapper_InitCalculatorPropsEventHandler handler) => Remove("InitCalculatorProps", handler);
        public void add_CalculatorCloseUp(__SEditWrapper_CalculatorCloseUpEventHandler handler) => Add("CalculatorCloseUp", handler);
        public void remove_CalculatorCloseUp(__SEditWrapper_CalculatorCloseUpEventHandler handler) => Remove("CalculatorCloseUp", handler);
        public void add_InitCalendarProps(__SEditWrapper_InitCalendarPropsEventHandler handler) => Add("InitCalendarProps", handler);
        public void remove_InitCalendarProps(__SEditWrapper_InitCalendarPropsEventHandler handler) => Remove("InitCalendarProps", handler);
        public void add_CalendarCloseUp(__SEditWrapper_CalendarCloseUpEventHandler handler) => Add("CalendarCloseUp", handler);
        public void remove_CalendarCloseUp(__SEditWrapper_CalendarCloseUpEventHandler handler) => Remove("CalendarCloseUp", handler);
        public void add_ButtonMouseDown(__SEditWrapper_ButtonMouseDownEventHandler handler) => Add("ButtonMouseDown", handler);
        public void remove_ButtonMouseDown(__SEditWrapper_ButtonMouseDownEventHandler handler) => Remove("ButtonMouseDown", handler);
        public void add_ButtonMouseUp(__SEditWrapper_ButtonMouseUpEventHandler handler) => Add("ButtonMouseUp", handler);
        public void remove_ButtonMouseUp(__SEditWrapper_ButtonMouseUpEventHandler handler) => Remove("ButtonMouseUp", handler);

        private void Add(string name, Delegate handler)
        {
            handlers.TryGetValue(name, out Delegate current);
            handlers[name] = Delegate.Combine(current, handler);
        }

        private void Remove(string name, Delegate handler)
        {
            if (handlers.TryGetValue(name, out Delegate current)) handlers[name] = Delegate.Remove(current, handler);
        }

        private T Raise<T>(string name) where T : Delegate => handlers.TryGetValue(name, out Delegate d) ? (T)d : null;

        private bool RaiseKey(string name, KeyEventArgs e)
        {
            short keyCode = (short)e.KeyCode;
            short shift = (short)(((e.Modifiers & Keys.Shift) != 0 ? 1 : 0) | ((e.Modifiers & Keys.Control) != 0 ? 2 : 0) | ((e.Modifiers & Keys.Alt) != 0 ? 4 : 0));
            if (name == "KeyDown") Raise<__SEditWrapper_KeyDownEventHandler>(name)?.Invoke(ref keyCode, ref shift);
            else Raise<__SEditWrapper_KeyUpEventHandler>(name)?.Invoke(ref keyCode, ref shift);
            return keyCode == 0;
        }

        /// <summary>The button face for a bitmap style: an arrow for a drop-down list, otherwise an ellipsis.</summary>
        private static string Glyph(BitmapStyles value) => value == BitmapStyles.styDropDown ? "\u25BC" : "...";
    }
}
