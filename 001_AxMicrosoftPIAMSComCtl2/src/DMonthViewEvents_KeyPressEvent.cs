/*
 * Carries the key character code for a key-press notification; a handler may change keyAscii,
 * which the multicaster returns.
 */
using System.Windows.Forms;
using System.Security.Permissions;

namespace AxMicrosoft.PIA.MSComCtl2 {
    public class DMonthViewEvents_KeyPressEvent {
        public short keyAscii;

        public DMonthViewEvents_KeyPressEvent(short keyAscii) {
            this.keyAscii = keyAscii;
        }
    }
}
