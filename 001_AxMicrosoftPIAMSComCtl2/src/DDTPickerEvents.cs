/*
 * Declares the handler delegate types for the date picker's events, each taking a sender and the
 * matching argument class. Those argument classes are declared alongside
 * AxDTPickerEventMulticaster, which reads selected fields back after each raise. Handlers can
 * therefore change values such as the drop effect or the key code.
 */
namespace AxMicrosoft.PIA.MSComCtl2
{
    public delegate void DDTPickerEvents_OLEDragDropEventHandler(object sender, DDTPickerEvents_OLEDragDropEvent e);

    public delegate void DDTPickerEvents_OLEDragOverEventHandler(object sender, DDTPickerEvents_OLEDragOverEvent e);

    public delegate void DDTPickerEvents_OLECompleteDragEventHandler(object sender, DDTPickerEvents_OLECompleteDragEvent e);

    public delegate void DDTPickerEvents_OLESetDataEventHandler(object sender, DDTPickerEvents_OLESetDataEvent e);

    public delegate void DDTPickerEvents_OLEGiveFeedbackEventHandler(object sender, DDTPickerEvents_OLEGiveFeedbackEvent e);

    public delegate void DDTPickerEvents_OLEStartDragEventHandler(object sender, DDTPickerEvents_OLEStartDragEvent e);

    public delegate void DDTPickerEvents_MouseUpEventHandler(object sender, DDTPickerEvents_MouseUpEvent e);

    public delegate void DDTPickerEvents_MouseMoveEventHandler(object sender, DDTPickerEvents_MouseMoveEvent e);

    public delegate void DDTPickerEvents_MouseDownEventHandler(object sender, DDTPickerEvents_MouseDownEvent e);

    /// <summary>
    /// KeyPress, KeyUp and KeyDown handlers receive objects whose key field is returned to the
    /// control after the raise.
    /// </summary>
    public delegate void DDTPickerEvents_KeyPressEventHandler(object sender, DDTPickerEvents_KeyPressEvent e);

    public delegate void DDTPickerEvents_KeyUpEventHandler(object sender, DDTPickerEvents_KeyUpEvent e);

    public delegate void DDTPickerEvents_KeyDownEventHandler(object sender, DDTPickerEvents_KeyDownEvent e);

    /// <summary>
    /// FormatSize and Format handlers supply a result in the argument object: size, which defaults
    /// to 0, and formattedString, which defaults to null.
    /// </summary>
    public delegate void DDTPickerEvents_FormatSizeEventHandler(object sender, DDTPickerEvents_FormatSizeEvent e);

    public delegate void DDTPickerEvents_FormatEventHandler(object sender, DDTPickerEvents_FormatEvent e);

    public delegate void DDTPickerEvents_CallbackKeyDownEventHandler(object sender, DDTPickerEvents_CallbackKeyDownEvent e);
}
