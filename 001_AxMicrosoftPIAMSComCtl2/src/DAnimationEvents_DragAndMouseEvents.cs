/*
 * Holds the arguments of the animation control's OLE drag events and mouse events, with one class
 * per event. Each constructor copies its parameters into public fields of the same names without
 * checking or converting them, so code that builds these objects and the handlers that receive
 * them work on the fields directly.
 */
namespace AxMicrosoft.PIA.MSComCtl2 {
    // OLE drag and mouse arguments of the animation control. The drag fields are copied back to the
    // control's by-ref parameters after the handlers run; the mouse fields are input only.
    public class DAnimationEvents_OLEDragDropEvent {
        public Microsoft.PIA.MSComCtl2.DataObject data;
        /// <summary>
        /// effect is the one int among the drag fields; its value is stored as given, with no
        /// mapping or range check.
        /// </summary>
        public int effect;
        public short button;
        public short shift;
        public float x;
        public float y;

        /// <summary>
        /// data is stored without a null check, so handlers should not assume it is set.
        /// </summary>
        public DAnimationEvents_OLEDragDropEvent(Microsoft.PIA.MSComCtl2.DataObject data, int effect, short button, short shift, float x, float y) {
            this.data = data;
            this.effect = effect;
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    /// <summary>
    /// Same fields as OLEDragDrop plus state, which is kept as given and not interpreted here.
    /// </summary>
    public class DAnimationEvents_OLEDragOverEvent {
        public Microsoft.PIA.MSComCtl2.DataObject data;
        public int effect;
        public short button;
        public short shift;
        public float x;
        public float y;
        public short state;

        public DAnimationEvents_OLEDragOverEvent(Microsoft.PIA.MSComCtl2.DataObject data, int effect, short button, short shift, float x, float y, short state) {
            this.data = data;
            this.effect = effect;
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
            this.state = state;
        }
    }

    /// <summary>
    /// The three mouse classes share one shape. Their x and y are int, while the drag classes take
    /// float coordinates, so a value is not interchangeable between the two kinds without
    /// conversion.
    /// </summary>
    public class DAnimationEvents_MouseUpEvent {
        public short button;
        public short shift;
        public int x;
        public int y;

        public DAnimationEvents_MouseUpEvent(short button, short shift, int x, int y) {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    public class DAnimationEvents_MouseMoveEvent {
        public short button;
        public short shift;
        public int x;
        public int y;

        public DAnimationEvents_MouseMoveEvent(short button, short shift, int x, int y) {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    public class DAnimationEvents_MouseDownEvent {
        public short button;
        public short shift;
        public int x;
        public int y;

        public DAnimationEvents_MouseDownEvent(short button, short shift, int x, int y) {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }
}
