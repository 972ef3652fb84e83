/*
 * Carries a data object and a format number for a set-data request; both are copied back, so
 * handlers may replace the data or change the format.
 */
using System.Windows.Forms;
using System.ComponentModel;
using System.Security.Permissions;

namespace AxMicrosoft.PIA.MSComCtl2 {
    public class DMonthViewEvents_OLESetDataEvent {
        public Microsoft.PIA.MSComCtl2.DataObject data;
        public short dataFormat;

        public DMonthViewEvents_OLESetDataEvent(Microsoft.PIA.MSComCtl2.DataObject data, short dataFormat) {
            this.data = data;
            this.dataFormat = dataFormat;
        }
    }
}
