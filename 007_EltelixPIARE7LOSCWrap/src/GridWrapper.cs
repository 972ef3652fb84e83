/*
 * Declares the managed view of the grid control's COM type. GridWrapper joins the default
 * interface _GridWrapper with __GridWrapper_Event, so one reference gives both the control's
 * members and its events, and its CoClass attribute lets new GridWrapper() create a
 * GridWrapperClass. __GridWrapper_Event lists the source interface's events as ordinary .NET
 * events, and its ComEventInterface attribute names __GridWrapper_EventProvider for the case where
 * a COM object stands behind the reference. The partial GridWrapperClass repeats the same 24
 * events, with the same handler types, as extern virtual events.
 */
namespace Eltelix.PIA.RE7.LO_SCWrap
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The grid control's coclass interface: its default interface and its events. New on this
    /// type creates GridWrapperClass.
    /// </summary>
    [ComImport, Guid("469AD627-1D60-4ACF-BD8F-FD623917F9DF"), CoClass(typeof(GridWrapperClass))]
    public interface GridWrapper : _GridWrapper, __GridWrapper_Event
    {
    }

    /// <summary>
    /// The .NET events of the source interface __GridWrapper. On a COM object they are joined to
    /// its connection point by __GridWrapper_EventProvider.
    /// </summary>
    [ComEventInterface(typeof(__GridWrapper), typeof(__GridWrapper_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden), ComVisible(false)]
    public interface __GridWrapper_Event
    {
        /// <summary>
        /// Any class that implements GridWrapper must supply each event here with exactly this name
        /// and delegate type, and GridWrapperClass below repeats them the same way.
        /// </summary>
        event __GridWrapper_AfterDeletionEventHandler AfterDeletion;
        event __GridWrapper_AfterSortEventHandler AfterSort;
        event __GridWrapper_BeforeSortEventHandler BeforeSort;
        event __GridWrapper_CellClickEventHandler CellClick;
        event __GridWrapper_CellGotFocusEventHandler CellGotFocus;
        event __GridWrapper_CellLostFocusEventHandler CellLostFocus;
        event __GridWrapper_CellSelChangedEventHandler CellSelChanged;
        event __GridWrapper_CheckBoxClickEventHandler CheckBoxClick;
        /// <summary>
        /// A class that implements GridWrapper and also derives from a Windows Forms Control
        /// already has Click, DoubleClick, KeyDown, KeyUp, MouseDown, MouseEnter and MouseUp events
        /// of other delegate types, so it has to hide those with new, as GridWrapperControl does;
        /// MouseExit has no such clash.
        /// </summary>
        event __GridWrapper_ClickEventHandler Click;
        event __GridWrapper_DoubleClickEventHandler DoubleClick;
        event __GridWrapper_EditKeyDownEventHandler EditKeyDown;
        event __GridWrapper_EditKeyPressEventHandler EditKeyPress;
        event __GridWrapper_EditKeyUpEventHandler EditKeyUp;
        event __GridWrapper_HeaderClickEventHandler HeaderClick;
        event __GridWrapper_KeyDownEventHandler KeyDown;
        event __GridWrapper_KeyUpEventHandler KeyUp;
        event __GridWrapper_MouseDownEventHandler MouseDown;
        event __GridWrapper_MouseEnterEventHandler MouseEnter;
        event __GridWrapper_MouseExitEventHandler MouseExit;
        event __GridWrapper_MouseUpEventHandler MouseUp;
        event __GridWrapper_PreDeleteRowsEventHandler PreDeleteRows;
        event __GridWrapper_RowSelectorClickEventHandler RowSelectorClick;
        event __GridWrapper_SelChangedEventHandler SelChanged;
        /// <summary>
        /// The name is spelled SEButonClick, and handlers and implementers must use it as it
        /// stands.
        /// </summary>
        event __GridWrapper_SEButonClickEventHandler SEButonClick;
    }

    /// <summary>
    /// The events of the coclass; like its methods they are supplied by the runtime for the COM
    /// object.
    /// </summary>
    public partial class GridWrapperClass
    {
        /// <summary>
        /// Declared on the class as well, so code holding a GridWrapperClass reference can
        /// subscribe without casting to GridWrapper or __GridWrapper_Event; being extern, they have
        /// no body in this source.
        /// </summary>
        public virtual extern event __GridWrapper_AfterDeletionEventHandler AfterDeletion;
        public virtual extern event __GridWrapper_AfterSortEventHandler AfterSort;
        public virtual extern event __GridWrapper_BeforeSortEventHandler BeforeSort;
        public virtual extern event __GridWrapper_CellClickEventHandler CellClick;
        public virtual extern event __GridWrapper_CellGotFocusEventHandler CellGotFocus;
        public virtual extern event __GridWrapper_CellLostFocusEventHandler CellLostFocus;
        public virtual extern event __GridWrapper_CellSelChangedEventHandler CellSelChanged;
        public virtual extern event __GridWrapper_CheckBoxClickEventHandler CheckBoxClick;
        public virtual extern event __GridWrapper_ClickEventHandler Click;
        public virtual extern event __GridWrapper_DoubleClickEventHandler DoubleClick;
        public virtual extern event __GridWrapper_EditKeyDownEventHandler EditKeyDown;
        public virtual extern event __GridWrapper_EditKeyPressEventHandler EditKeyPress;
        public virtual extern event __GridWrapper_EditKeyUpEventHandler EditKeyUp;
        public virtual extern event __GridWrapper_HeaderClickEventHandler HeaderClick;
        public virtual extern event __GridWrapper_KeyDownEventHandler KeyDown;
        public virtual extern event __GridWrapper_KeyUpEventHandler KeyUp;
        public virtual extern event __GridWrapper_MouseDownEventHandler MouseDown;
        public virtual extern event __GridWrapper_MouseEnterEventHandler MouseEnter;
        public virtual extern event __GridWrapper_MouseExitEventHandler MouseExit;
        public virtual extern event __GridWrapper_MouseUpEventHandler MouseUp;
        public virtual extern event __GridWrapper_PreDeleteRowsEventHandler PreDeleteRows;
        public virtual extern event __GridWrapper_RowSelectorClickEventHandler RowSelectorClick;
        public virtual extern event __GridWrapper_SelChangedEventHandler SelChanged;
        public virtual extern event __GridWrapper_SEButonClickEventHandler SEButonClick;
    }
}
