/*
 * Declares sixteen handler delegate types for the month view control's events, each taking a
 * sender and that event's argument object. The first twelve cover OLE drag-and-drop, mouse and key
 * events, the same set used for the date picker.
 */
namespace AxMicrosoft.PIA.MSComCtl2
{
    public delegate void DMonthViewEvents_OLEDragDropEventHandler(object sender, DMonthViewEvents_OLEDragDropEvent e);

    public delegate void DMonthViewEvents_OLEDragOverEventHandler(object sender, DMonthViewEvents_OLEDragOverEvent e);

    public delegate void DMonthViewEvents_OLECompleteDragEventHandler(object sender, DMonthViewEvents_OLECompleteDragEvent e);

    public delegate void DMonthViewEvents_OLESetDataEventHandler(object sender, DMonthViewEvents_OLESetDataEvent e);

    public delegate void DMonthViewEvents_OLEGiveFeedbackEventHandler(object sender, DMonthViewEvents_OLEGiveFeedbackEvent e);

    public delegate void DMonthViewEvents_OLEStartDragEventHandler(object sender, DMonthViewEvents_OLEStartDragEvent e);

    public delegate void DMonthViewEvents_MouseUpEventHandler(object sender, DMonthViewEvents_MouseUpEvent e);

    public delegate void DMonthViewEvents_MouseMoveEventHandler(object sender, DMonthViewEvents_MouseMoveEvent e);

    public delegate void DMonthViewEvents_MouseDownEventHandler(object sender, DMonthViewEvents_MouseDownEvent e);

    public delegate void DMonthViewEvents_KeyPressEventHandler(object sender, DMonthViewEvents_KeyPressEvent e);

    public delegate void DMonthViewEvents_KeyUpEventHandler(object sender, DMonthViewEvents_KeyUpEvent e);

    public delegate void DMonthViewEvents_KeyDownEventHandler(object sender, DMonthViewEvents_KeyDownEvent e);

    /// <summary>
    /// The last four delegates, for DateDblClick, DateClick, GetDayBold and SelChange, appear only
    /// in this file.
    /// </summary>
    public delegate void DMonthViewEvents_DateDblClickEventHandler(object sender, DMonthViewEvents_DateDblClickEvent e);

    public delegate void DMonthViewEvents_DateClickEventHandler(object sender, DMonthViewEvents_DateClickEvent e);

    public delegate void DMonthViewEvents_GetDayBoldEventHandler(object sender, DMonthViewEvents_GetDayBoldEvent e);

    public delegate void DMonthViewEvents_SelChangeEventHandler(object sender, DMonthViewEvents_SelChangeEvent e);
}
