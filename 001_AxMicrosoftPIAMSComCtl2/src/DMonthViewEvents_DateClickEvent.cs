/*
 * Holds the clicked date for a date-click notification; the multicaster builds it and reads
 * nothing back.
 */
using System.Windows.Forms;
using System.Security.Permissions;

namespace AxMicrosoft.PIA.MSComCtl2 {
    public class DMonthViewEvents_DateClickEvent {
        public System.DateTime dateClicked;

        public DMonthViewEvents_DateClickEvent(System.DateTime dateClicked) {
            this.dateClicked = dateClicked;
        }
    }
}
