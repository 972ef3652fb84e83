/*
 * Receives calls on the __SEditWrapper interface and forwards each one to a matching delegate
 * field. The event provider creates one instance per subscription and sets exactly one delegate
 * field plus the cookie returned by Advise. Later it finds the instance again by comparing that
 * field with the handler. Every method whose field is null simply returns.
 */
namespace Eltelix.PIA.RE7.LO_SCWrap {
    using System.Runtime.InteropServices;
    
    /// <summary>
    /// Hidden from type-library browsers, and no class interface is generated. COM clients
    /// therefore reach this object only through the interfaces it implements, such as
    /// __SEditWrapper.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class __SEditWrapper_SinkHelper : __SEditWrapper {
        
        public __SEditWrapper_ButtonClickEventHandler m_ButtonClickDelegate;
        
        public __SEditWrapper_ChangeEventHandler m_ChangeDelegate;
        
        public __SEditWrapper_KeyDownEventHandler m_KeyDownDelegate;
        
        public __SEditWrapper_KeyPressEventHandler m_KeyPressDelegate;
        
        public __SEditWrapper_KeyUpEventHandler m_KeyUpDelegate;
        
        public __SEditWrapper_InitCalculatorPropsEventHandler m_InitCalculatorPropsDelegate;
        
        public __SEditWrapper_CalculatorCloseUpEventHandler m_CalculatorCloseUpDelegate;
        
        public __SEditWrapper_InitCalendarPropsEventHandler m_InitCalendarPropsDelegate;
        
        public __SEditWrapper_CalendarCloseUpEventHandler m_CalendarCloseUpDelegate;
        
        public __SEditWrapper_ButtonMouseDownEventHandler m_ButtonMouseDownDelegate;
        
        public __SEditWrapper_ButtonMouseUpEventHandler m_ButtonMouseUpDelegate;
        
        public __SEditWrapper_ctlLostFocusEventHandler m_ctlLostFocusDelegate;
        
        public __SEditWrapper_ctlGotFocusEventHandler m_ctlGotFocusDelegate;
        
        /// <summary>
        /// Advise cookie, written by the provider right after Advise succeeds and passed to
        /// Unadvise on removal; it is 0 until then.
        /// </summary>
        public int m_dwCookie;
        
        public void ButtonClick(int index) {
            if ((this.m_ButtonClickDelegate != null)) {
                this.m_ButtonClickDelegate(index);
            }
        }
        
        public void Change() {
            if ((this.m_ChangeDelegate != null)) {
                this.m_ChangeDelegate();
            }
        }
        
        /// <summary>
        /// The ref parameters are passed straight through, so any change the handler makes to
        /// keyCode or shift is visible to the caller when this method returns.
        /// </summary>
        public void KeyDown(ref short keyCode, ref short shift) {
            if ((this.m_KeyDownDelegate != null)) {
                this.m_KeyDownDelegate(ref keyCode, ref shift);
            }
        }
        
        public void KeyPress(ref short keyAscii) {
            if ((this.m_KeyPressDelegate != null)) {
                this.m_KeyPressDelegate(ref keyAscii);
            }
        }
        
        public void KeyUp(ref short keyCode, ref short shift) {
            if ((this.m_KeyUpDelegate != null)) {
                this.m_KeyUpDelegate(ref keyCode, ref shift);
            }
        }
        
        /// <summary>
        /// value is passed by reference, so a handler can replace the string and the caller sees
        /// the new value after the call.
        /// </summary>
        public void InitCalculatorProps(ref string value) {
            if ((this.m_InitCalculatorPropsDelegate != null)) {
                this.m_InitCalculatorPropsDelegate(ref value);
            }
        }
        
        public void CalculatorCloseUp(bool accepted, string value) {
            if ((this.m_CalculatorCloseUpDelegate != null)) {
                this.m_CalculatorCloseUpDelegate(accepted, value);
            }
        }
        
        /// <summary>
        /// All four ref values go to the handler, and any changes it makes come back to the caller;
        /// with no handler they return unchanged.
        /// </summary>
        public void InitCalendarProps(ref bool flag, ref int year, ref int month, ref int day) {
            if ((this.m_InitCalendarPropsDelegate != null)) {
                this.m_InitCalendarPropsDelegate(ref flag, ref year, ref month, ref day);
            }
        }
        
        public void CalendarCloseUp(bool accepted, int year, int month, int day) {
            if ((this.m_CalendarCloseUpDelegate != null)) {
                this.m_CalendarCloseUpDelegate(accepted, year, month, day);
            }
        }
        
        /// <summary>
        /// index is passed by value, while button, shift and the coordinates are ref and may be
        /// changed by the handler.
        /// </summary>
        public void ButtonMouseDown(int index, ref short button, ref short shift, ref float x, ref float y) {
            if ((this.m_ButtonMouseDownDelegate != null)) {
                this.m_ButtonMouseDownDelegate(index, ref button, ref shift, ref x, ref y);
            }
        }
        
        public void ButtonMouseUp(int index, ref short button, ref short shift, ref float x, ref float y) {
            if ((this.m_ButtonMouseUpDelegate != null)) {
                this.m_ButtonMouseUpDelegate(index, ref button, ref shift, ref x, ref y);
            }
        }
        
        public void ctlLostFocus() {
            if ((this.m_ctlLostFocusDelegate != null)) {
                this.m_ctlLostFocusDelegate();
            }
        }
        
        public void ctlGotFocus() {
            if ((this.m_ctlGotFocusDelegate != null)) {
                this.m_ctlGotFocusDelegate();
            }
        }
        
        /// <summary>
        /// Internal, so only this assembly can create sinks. Every delegate starts null, so a new
        /// sink ignores every event until the provider sets one field.
        /// </summary>
        internal __SEditWrapper_SinkHelper() {
            this.m_dwCookie = 0;
            this.m_ButtonClickDelegate = null;
            this.m_ChangeDelegate = null;
            this.m_KeyDownDelegate = null;
            this.m_KeyPressDelegate = null;
            this.m_KeyUpDelegate = null;
            this.m_InitCalculatorPropsDelegate = null;
            this.m_CalculatorCloseUpDelegate = null;
            this.m_InitCalendarPropsDelegate = null;
            this.m_CalendarCloseUpDelegate = null;
            this.m_ButtonMouseDownDelegate = null;
            this.m_ButtonMouseUpDelegate = null;
            this.m_ctlLostFocusDelegate = null;
            this.m_ctlGotFocusDelegate = null;
        }
    }
}
