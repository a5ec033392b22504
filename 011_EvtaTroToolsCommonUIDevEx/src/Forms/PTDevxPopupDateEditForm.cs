using System;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Popup;
using EvtaTro.Tools.Common.UI.DevEx.Controls;

namespace EvtaTro.Tools.Common.UI.DevEx.Forms
{
    /// <summary>
    /// Calendar drop-down of PTDevxDateEdit. It shows the PTDevx calendar, whose today is the
    /// custom today, and keeps the editor's value when validateDateTime refuses the chosen day.
    /// </summary>
    public class PTDevxPopupDateEditForm : PopupDateEditForm
    {
        public ValidateDateSelectedDelegate validateDateTime;

        public PTDevxPopupDateEditForm(PTDevxDateEdit ownerEdit)
            : base(ownerEdit)
        {
        }

        protected override DateEditCalendar CreateCalendar()
        {
            var edit = (PTDevxDateEdit)OwnerEdit;
            return new PTDevxVistaDateEditCalendar(edit.Properties, edit.EditValue);
        }

        public override object ResultValue
        {
            get
            {
                var value = base.ResultValue;
                return value is DateTime date && validateDateTime != null && !validateDateTime(date) ? OwnerEdit.EditValue : value;
            }
        }
    }
}
