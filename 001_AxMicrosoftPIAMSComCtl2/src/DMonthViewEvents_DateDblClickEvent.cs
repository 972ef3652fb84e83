/*
 * Holds the double-clicked date for a double-click notification; the multicaster builds it and
 * never reads it back.
 */
using System.Windows.Forms;
using System.Security.Permissions;

namespace AxMicrosoft.PIA.MSComCtl2 {
    public class DMonthViewEvents_DateDblClickEvent {
        public System.DateTime dateDblClicked;

        public DMonthViewEvents_DateDblClickEvent(System.DateTime dateDblClicked) {
            this.dateDblClicked = dateDblClicked;
        }
    }
}
