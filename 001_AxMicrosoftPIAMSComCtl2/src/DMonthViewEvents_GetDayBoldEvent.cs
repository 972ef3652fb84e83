/*
 * Carries a start date, a count and a bool array for the day-bold query; the multicaster returns
 * state, which handlers may fill or replace.
 */
using System.Windows.Forms;
using System.Security.Permissions;

namespace AxMicrosoft.PIA.MSComCtl2 {
    public class DMonthViewEvents_GetDayBoldEvent {
        public System.DateTime startDate;
        public short count;
        public bool[] state;

        public DMonthViewEvents_GetDayBoldEvent(System.DateTime startDate, short count, bool[] state) {
            this.startDate = startDate;
            this.count = count;
            this.state = state;
        }
    }
}
