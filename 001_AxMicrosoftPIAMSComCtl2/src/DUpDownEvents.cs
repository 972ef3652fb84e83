/*
 * Declares handler delegate types for the up-down control's events. Each takes a sender and one
 * event's argument object, covering six OLE drag-and-drop events and three mouse events.
 */
namespace AxMicrosoft.PIA.MSComCtl2
{
    public delegate void DUpDownEvents_OLEDragDropEventHandler(object sender, DUpDownEvents_OLEDragDropEvent e);

    public delegate void DUpDownEvents_OLEDragOverEventHandler(object sender, DUpDownEvents_OLEDragOverEvent e);

    public delegate void DUpDownEvents_OLECompleteDragEventHandler(object sender, DUpDownEvents_OLECompleteDragEvent e);

    public delegate void DUpDownEvents_OLESetDataEventHandler(object sender, DUpDownEvents_OLESetDataEvent e);

    public delegate void DUpDownEvents_OLEGiveFeedbackEventHandler(object sender, DUpDownEvents_OLEGiveFeedbackEvent e);

    public delegate void DUpDownEvents_OLEStartDragEventHandler(object sender, DUpDownEvents_OLEStartDragEvent e);

    /// <summary>
    /// The mouse delegates are listed in the same up, move and down order used in the other
    /// controls' delegate files.
    /// </summary>
    public delegate void DUpDownEvents_MouseUpEventHandler(object sender, DUpDownEvents_MouseUpEvent e);

    public delegate void DUpDownEvents_MouseMoveEventHandler(object sender, DUpDownEvents_MouseMoveEvent e);

    public delegate void DUpDownEvents_MouseDownEventHandler(object sender, DUpDownEvents_MouseDownEvent e);
}
