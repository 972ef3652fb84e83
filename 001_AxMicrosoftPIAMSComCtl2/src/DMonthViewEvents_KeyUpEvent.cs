/*
 * Carries the key code and shift for a key-up notification; only keyCode is copied back, so edits
 * to shift are lost.
 */
using System.Windows.Forms;
using System.Security.Permissions;

namespace AxMicrosoft.PIA.MSComCtl2 {
    public class DMonthViewEvents_KeyUpEvent {
        public short keyCode;
        public short shift;

        public DMonthViewEvents_KeyUpEvent(short keyCode, short shift) {
            this.keyCode = keyCode;
            this.shift = shift;
        }
    }
}
