/*
 * Carries the drag effect and the default-cursor flag; the multicaster returns both fields after
 * handlers run, so either can be changed.
 */
using System.Windows.Forms;
using System.Security.Permissions;

namespace AxMicrosoft.PIA.MSComCtl2 {
    public class DMonthViewEvents_OLEGiveFeedbackEvent {
        public int effect;
        public bool defaultCursors;

        public DMonthViewEvents_OLEGiveFeedbackEvent(int effect, bool defaultCursors) {
            this.effect = effect;
            this.defaultCursors = defaultCursors;
        }
    }
}
