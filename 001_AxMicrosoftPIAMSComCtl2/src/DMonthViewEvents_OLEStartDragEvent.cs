/*
 * Carries the data object and allowed effects when a drag starts; the multicaster copies both
 * back, so handlers may supply data or change the effects.
 */
using System.Windows.Forms;
using System.ComponentModel;
using System.Security.Permissions;

namespace AxMicrosoft.PIA.MSComCtl2 {
    public class DMonthViewEvents_OLEStartDragEvent {
        public Microsoft.PIA.MSComCtl2.DataObject data;
        public int allowedEffects;

        public DMonthViewEvents_OLEStartDragEvent(Microsoft.PIA.MSComCtl2.DataObject data, int allowedEffects) {
            this.data = data;
            this.allowedEffects = allowedEffects;
        }
    }
}
