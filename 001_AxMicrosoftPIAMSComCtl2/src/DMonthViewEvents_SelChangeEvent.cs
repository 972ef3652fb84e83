/*
 * Carries the new selection range and a cancel flag that the constructor leaves false; the
 * multicaster returns cancel as its out value.
 */
using System.Windows.Forms;
using System.Security.Permissions;

namespace AxMicrosoft.PIA.MSComCtl2 {
    public class DMonthViewEvents_SelChangeEvent {
        public System.DateTime startDate;
        public System.DateTime endDate;
        public bool cancel;

        public DMonthViewEvents_SelChangeEvent(System.DateTime startDate, System.DateTime endDate) {
            this.startDate = startDate;
            this.endDate = endDate;
        }
    }
}
