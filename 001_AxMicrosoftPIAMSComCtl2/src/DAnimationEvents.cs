/*
 * Declares handler delegate types for the animation control's events. Each delegate receives a
 * sender and the argument object for one event: six OLE drag-and-drop events and three mouse
 * events.
 */
namespace AxMicrosoft.PIA.MSComCtl2
{
    /// <summary>
    /// OLEDragOver, OLECompleteDrag, OLESetData, OLEGiveFeedback and OLEStartDrag follow with the
    /// same sender-plus-argument shape.
    /// </summary>
    public delegate void DAnimationEvents_OLEDragDropEventHandler(object sender, DAnimationEvents_OLEDragDropEvent e);

    public delegate void DAnimationEvents_OLEDragOverEventHandler(object sender, DAnimationEvents_OLEDragOverEvent e);

    public delegate void DAnimationEvents_OLECompleteDragEventHandler(object sender, DAnimationEvents_OLECompleteDragEvent e);

    public delegate void DAnimationEvents_OLESetDataEventHandler(object sender, DAnimationEvents_OLESetDataEvent e);

    public delegate void DAnimationEvents_OLEGiveFeedbackEventHandler(object sender, DAnimationEvents_OLEGiveFeedbackEvent e);

    public delegate void DAnimationEvents_OLEStartDragEventHandler(object sender, DAnimationEvents_OLEStartDragEvent e);

    public delegate void DAnimationEvents_MouseUpEventHandler(object sender, DAnimationEvents_MouseUpEvent e);

    public delegate void DAnimationEvents_MouseMoveEventHandler(object sender, DAnimationEvents_MouseMoveEvent e);

    public delegate void DAnimationEvents_MouseDownEventHandler(object sender, DAnimationEvents_MouseDownEvent e);
}
