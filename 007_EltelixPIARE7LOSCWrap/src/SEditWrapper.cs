/*
 * Declares the managed view of the edit control's COM type. SEditWrapper joins the default
 * interface _SEditWrapper with __SEditWrapper_Event, and its CoClass attribute lets new
 * SEditWrapper() create an SEditWrapperClass. Unlike the grid's event interface,
 * __SEditWrapper_Event gives each of its 13 events as a pair of add_ and remove_ methods instead
 * of a C# event, so callers subscribe by calling them rather than with +=. SEditWrapperClass
 * declares the same pairs, plus six properties, as extern members marked InternalCall.
 * AxSEditWrapper casts the hosted control to SEditWrapper and forwards its properties and its
 * ButtonClick and KeyDown events through this interface.
 */
namespace Eltelix.PIA.RE7.LO_SCWrap
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The edit control's coclass interface: its default interface and its events. New on this
    /// type creates SEditWrapperClass.
    /// </summary>
    [ComImport, Guid("57186C3F-5ADC-4F72-B72E-6938A3678E3B"), CoClass(typeof(SEditWrapperClass))]
    public interface SEditWrapper : _SEditWrapper, __SEditWrapper_Event
    {
    }

    /// <summary>
    /// The events of the source interface __SEditWrapper as add_/remove_ pairs, as
    /// __SEditWrapper_EventProvider implements them for a COM object.
    /// </summary>
    [ComEventInterface(typeof(__SEditWrapper), typeof(__SEditWrapper_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden), ComVisible(false)]
    public interface __SEditWrapper_Event
    {
        /// <summary>
        /// AxSEditWrapper calls add_ButtonClick and add_KeyDown in CreateSink and the matching
        /// remove_ calls in DetachSink, which its Dispose runs, so the handlers are detached when
        /// the wrapper is disposed; any further subscription made in CreateSink needs its remove_
        /// in DetachSink too.
        /// </summary>
        void add_ButtonClick(__SEditWrapper_ButtonClickEventHandler handler);
        void remove_ButtonClick(__SEditWrapper_ButtonClickEventHandler handler);
        void add_Change(__SEditWrapper_ChangeEventHandler handler);
        void remove_Change(__SEditWrapper_ChangeEventHandler handler);
        /// <summary>
        /// The KeyDown handler takes keyCode and shift by reference: AxSEditWrapper copies back
        /// whatever its own KeyDownEvent handlers assign, so changed values return to the code that
        /// raised the event.
        /// </summary>
        void add_KeyDown(__SEditWrapper_KeyDownEventHandler handler);
        void remove_KeyDown(__SEditWrapper_KeyDownEventHandler handler);
        void add_KeyPress(__SEditWrapper_KeyPressEventHandler handler);
        void remove_KeyPress(__SEditWrapper_KeyPressEventHandler handler);
        void add_KeyUp(__SEditWrapper_KeyUpEventHandler handler);
        void remove_KeyUp(__SEditWrapper_KeyUpEventHandler handler);
        void add_InitCalculatorProps(__SEditWrapper_InitCalculatorPropsEventHandler handler);
        void remove_InitCalculatorProps(__SEditWrapper_InitCalculatorPropsEventHandler handler);
        void add_CalculatorCloseUp(__SEditWrapper_CalculatorCloseUpEventHandler handler);
        void remove_CalculatorCloseUp(__SEditWrapper_CalculatorCloseUpEventHandler handler);
        void add_InitCalendarProps(__SEditWrapper_InitCalendarPropsEventHandler handler);
        void remove_InitCalendarProps(__SEditWrapper_InitCalendarPropsEventHandler handler);
        void add_CalendarCloseUp(__SEditWrapper_CalendarCloseUpEventHandler handler);
        void remove_CalendarCloseUp(__SEditWrapper_CalendarCloseUpEventHandler handler);
        void add_ButtonMouseDown(__SEditWrapper_ButtonMouseDownEventHandler handler);
        void remove_ButtonMouseDown(__SEditWrapper_ButtonMouseDownEventHandler handler);
        void add_ButtonMouseUp(__SEditWrapper_ButtonMouseUpEventHandler handler);
        void remove_ButtonMouseUp(__SEditWrapper_ButtonMouseUpEventHandler handler);
        void add_ctlLostFocus(__SEditWrapper_ctlLostFocusEventHandler handler);
        void remove_ctlLostFocus(__SEditWrapper_ctlLostFocusEventHandler handler);
        void add_ctlGotFocus(__SEditWrapper_ctlGotFocusEventHandler handler);
        void remove_ctlGotFocus(__SEditWrapper_ctlGotFocusEventHandler handler);
    }

    /// <summary>
    /// The event accessors of the coclass and the members added to _SEditWrapper, supplied by
    /// the runtime for the COM object.
    /// </summary>
    public partial class SEditWrapperClass
    {
        /// <summary>
        /// TextBoxObject is read-only and typed as object, and AxSEditWrapper exposes it unchanged,
        /// also read-only.
        /// </summary>
        public virtual extern object TextBoxObject { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// These read-write properties back AxSEditWrapper's properties of the same names. Each
        /// accessor is a separate InternalCall, so there is no managed body to step into.
        /// </summary>
        public virtual extern bool CtlEnabled { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        public virtual extern bool Locked { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        public virtual extern bool ShowSecondaryButton { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        public virtual extern BitmapStyles style { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        public virtual extern BitmapStyles styleSecondary { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// Each add_ and remove_ here repeats a method of __SEditWrapper_Event with the same
        /// handler type; InternalCall marks its body as supplied by the runtime, so no code in this
        /// source runs when it is called.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_ButtonClick(__SEditWrapper_ButtonClickEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_ButtonClick(__SEditWrapper_ButtonClickEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_Change(__SEditWrapper_ChangeEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_Change(__SEditWrapper_ChangeEventHandler handler);
        /// <summary>
        /// AxSEditWrapper passes its private OnKeyDown method group here. The conversion to
        /// __SEditWrapper_KeyDownEventHandler compiles only because OnKeyDown takes ref short
        /// keyCode and ref short shift, so a change to either signature has to be made in both.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_KeyDown(__SEditWrapper_KeyDownEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_KeyDown(__SEditWrapper_KeyDownEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_KeyPress(__SEditWrapper_KeyPressEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_KeyPress(__SEditWrapper_KeyPressEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_KeyUp(__SEditWrapper_KeyUpEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_KeyUp(__SEditWrapper_KeyUpEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_InitCalculatorProps(__SEditWrapper_InitCalculatorPropsEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_InitCalculatorProps(__SEditWrapper_InitCalculatorPropsEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_CalculatorCloseUp(__SEditWrapper_CalculatorCloseUpEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_CalculatorCloseUp(__SEditWrapper_CalculatorCloseUpEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_InitCalendarProps(__SEditWrapper_InitCalendarPropsEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_InitCalendarProps(__SEditWrapper_InitCalendarPropsEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_CalendarCloseUp(__SEditWrapper_CalendarCloseUpEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_CalendarCloseUp(__SEditWrapper_CalendarCloseUpEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_ButtonMouseDown(__SEditWrapper_ButtonMouseDownEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_ButtonMouseDown(__SEditWrapper_ButtonMouseDownEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_ButtonMouseUp(__SEditWrapper_ButtonMouseUpEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_ButtonMouseUp(__SEditWrapper_ButtonMouseUpEventHandler handler);
        /// <summary>
        /// The ctlLostFocus and ctlGotFocus names are separate from Control's LostFocus and
        /// GotFocus, and must be used as they stand.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_ctlLostFocus(__SEditWrapper_ctlLostFocusEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_ctlLostFocus(__SEditWrapper_ctlLostFocusEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_ctlGotFocus(__SEditWrapper_ctlGotFocusEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_ctlGotFocus(__SEditWrapper_ctlGotFocusEventHandler handler);
    }
}
