/*
 * Vista-style calendar that takes its Today button value from GetCustomToday and uses a custom
 * painter. It also creates PTDevxVistaDateEditInfoArgs so the highlighted today cell follows the
 * same custom value.
 */
using DevExpress.XtraEditors.Calendar;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.ViewInfo;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.UI.DevEx.Repositories;
using System;
using System.ComponentModel;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTDevxVistaDateEditCalendar : VistaDateEditCalendar
    {
        public PTDevxVistaDateEditCalendar(PTDevxRepositoryItemDateEdit item, object editDate)
            : base((DevExpress.XtraEditors.Repository.RepositoryItemDateEdit)item, editDate)
        {
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public PTDevxRepositoryItemDateEdit Properties
        {
            get
            {
                return (PTDevxRepositoryItemDateEdit)base.Properties;
            }
        }

        protected override void OnTodayButtonClick(object sender, EventArgs e)
        {
            // GetCustomToday raises the item's CustomToday event, so the value can come from a
            // handler such as the one that supplies server time.
            DateTime eDateTime = Properties.GetCustomToday();
            SetSelection(eDateTime);
            OnDateTimeCommit(eDateTime, false);
        }

        protected override DateEditPainter CreatePainter()
        {
            return new PTDevxVistaDateEditPainter(this);
        }

        protected override DateEditInfoArgs CreateInfoArgs()
        {
            // The info args cast their calendar back to this type to reach Properties.
            return new PTDevxVistaDateEditInfoArgs(this);
        }
    }
}
