/*
 * Layout info for the Vista calendar that marks as today the cell whose date equals the custom
 * today value, which is captured once before the base computes the day cells.
 */
using DevExpress.XtraEditors.Calendar;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.ViewInfo;
using System;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTDevxVistaDateEditInfoArgs : VistaDateEditInfoArgs
    {
        private DateTime fToday;

        public PTDevxVistaDateEditInfoArgs(DateEditCalendarBase calendar)
            : base(calendar)
        {

        }

        protected override void CalcDayNumberCells()
        {
            // The cast requires the calendar to be a PTDevxVistaDateEditCalendar.
            fToday = ((PTDevxVistaDateEditCalendar)(this.Calendar)).Properties.GetCustomToday();

            base.CalcDayNumberCells();
        }

        protected override void UpdateCellAppearance(DayNumberCellInfo cell)
        {
            cell.Today = fToday == cell.Date;

            base.UpdateCellAppearance(cell);
        }
    }
}
