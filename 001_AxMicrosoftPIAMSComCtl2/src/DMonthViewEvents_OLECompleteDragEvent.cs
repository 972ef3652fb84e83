/*
 * Carries the final drag effect; a handler may change effect, which the multicaster copies back to
 * the caller.
 */
using System.Windows.Forms;
using System.Security.Permissions;

namespace AxMicrosoft.PIA.MSComCtl2 {
    public class DMonthViewEvents_OLECompleteDragEvent {
        public int effect;

        public DMonthViewEvents_OLECompleteDragEvent(int effect) {
            this.effect = effect;
        }
    }
}
