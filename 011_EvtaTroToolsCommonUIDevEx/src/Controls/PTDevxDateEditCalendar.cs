/*
 * Calendar for the custom date editor whose Today button selects and commits the value from the
 * repository item's GetCustomToday instead of the system clock, and whose drawing uses
 * PTDevxDateEditPainter.
 */
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.UI.DevEx.Repositories;
using System;
using System.ComponentModel;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTDevxDateEditCalendar : DateEditCalendar
    {
        /// <summary>
        /// The item must be a PTDevxRepositoryItemDateEdit, because Properties casts the base
        /// properties back to that type.
        /// </summary>
        public PTDevxDateEditCalendar(PTDevxRepositoryItemDateEdit item, object editDate)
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
            DateTime eDateTime = Properties.GetCustomToday();
            SetSelection(eDateTime);
            OnDateTimeCommit(eDateTime, false);
        }

        protected override DateEditPainter CreatePainter()
        {
            return new PTDevxDateEditPainter(this);
        }
    }
}
