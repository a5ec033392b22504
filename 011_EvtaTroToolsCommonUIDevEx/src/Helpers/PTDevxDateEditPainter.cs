/*
 * Two calendar painters, one for the standard date-edit style and one for the Vista style, that
 * highlight a custom "today" instead of the system date. Each caches the date from its calendar's
 * GetCustomToday when month numbers are drawn. It then marks a day cell as today only when the
 * cell's date is exactly equal to that cached value.
 */
using System;
using DevExpress.Utils;
using DevExpress.XtraEditors.Calendar;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using EvtaTro.Tools.Common.UI.DevEx.Controls;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    public class PTDevxDateEditPainter : DateEditPainter
    {
        private DateTime fToday;

        public PTDevxDateEditPainter(DateEditCalendarBase calendar)
            : base(calendar)
        {
        }

        protected override void DrawDayCell(CalendarObjectInfoArgs info, DayNumberCellInfo cell)
        {
            cell.Today = cell.Date == fToday;
            base.DrawDayCell(info, cell);
        }

        protected override void DrawMonthNumbers(CalendarObjectInfoArgs info)
        {
            // The cast requires the calendar to be a PTDevxDateEditCalendar. The cached date has
            // to be set before the base call draws the day cells.
            fToday = ((PTDevxDateEditCalendar) Calendar).Properties.GetCustomToday();
            base.DrawMonthNumbers(info);
        }
    }

    public class PTDevxVistaDateEditPainter : VistaDateEditPainter
    {
        private DateTime fToday;

        public PTDevxVistaDateEditPainter(DateEditCalendarBase calendar)
            : base(calendar)
        {
        }

        protected override void DrawDayCell(CalendarObjectInfoArgs info, DayNumberCellInfo cell)
        {
            cell.Today = cell.Date == fToday;
            base.DrawDayCell(info, cell);
        }

        protected override void DrawMonthNumbers(CalendarObjectInfoArgs info)
        {
            fToday = ((PTDevxVistaDateEditCalendar) Calendar).Properties.GetCustomToday();
            base.DrawMonthNumbers(info);
        }
    }
}
