// Stand-in for the DevExpress WinForms date calendar (DevExpress.XtraEditors Calendar/Controls/Drawing, not the vendor's code): a month grid whose info args and painter own classes override.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors.Calendar;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors.Calendar
{
    public class DayNumberCellInfo
    {
        public DayNumberCellInfo(DateTime date) { Date = date; }
        public DateTime Date { get; }
        public Rectangle Bounds { get; set; }
        public bool Today { get; set; }
        public bool Selected { get; set; }
        public bool Inactive { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public string Text => Date.Day.ToString(CultureInfo.CurrentCulture);
    }

    public class CustomDrawDayNumberCellEventArgs : EventArgs
    {
        public CustomDrawDayNumberCellEventArgs(GraphicsCache cache, DayNumberCellInfo cell) { Cache = cache; Cell = cell; Style = cell.Appearance; }
        public GraphicsCache Cache { get; }
        public DayNumberCellInfo Cell { get; }
        public Graphics Graphics => Cache.Graphics;
        public DateTime Date => Cell.Date;
        public Rectangle Bounds => Cell.Bounds;
        public bool Selected => Cell.Selected;
        public bool Inactive => Cell.Inactive;
        public AppearanceObject Style { get; }
        public bool Handled { get; set; }
    }
    public delegate void CustomDrawDayNumberCellEventHandler(object sender, CustomDrawDayNumberCellEventArgs e);

    public class CalendarObjectInfoArgs : ObjectInfoArgs
    {
        public CalendarObjectInfoArgs(DateEditCalendarBase calendar) { Calendar = calendar; }
        public DateEditCalendarBase Calendar { get; }
        public List<DayNumberCellInfo> DayCells { get; } = new List<DayNumberCellInfo>();
        public Rectangle HeaderBounds { get; set; }
    }

    /// <summary>Lays out the six weeks shown for the calendar's month.</summary>
    public class DateEditInfoArgs : CalendarObjectInfoArgs
    {
        public DateEditInfoArgs(DateEditCalendarBase calendar) : base(calendar) { }
        internal void Calc() { DayCells.Clear(); CalcDayNumberCells(); }
        protected virtual void CalcDayNumberCells()
        {
            var c = Calendar;
            int headerH = c.Font.Height + 8, rowH = Math.Max(1, (c.CellsBottom - headerH * 2) / 6), colW = Math.Max(1, c.ClientSize.Width / 7);
            HeaderBounds = new Rectangle(0, 0, c.ClientSize.Width, headerH);
            var first = new DateTime(c.ViewDate.Year, c.ViewDate.Month, 1);
            var start = first.AddDays(-(((int)first.DayOfWeek - (int)CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek + 7) % 7));
            for (int i = 0; i < 42; i++)
            {
                var cell = new DayNumberCellInfo(start.AddDays(i)) { Bounds = new Rectangle(i % 7 * colW, headerH * 2 + i / 7 * rowH, colW, rowH) };
                cell.Inactive = cell.Date.Month != first.Month;
                cell.Today = cell.Date == DateTime.Today;
                cell.Selected = cell.Date == c.SelectionStart.Date;
                UpdateCellAppearance(cell);
                DayCells.Add(cell);
            }
        }
        protected virtual void UpdateCellAppearance(DayNumberCellInfo cell)
        {
            cell.Appearance.ForeColor = cell.Inactive ? SystemColors.GrayText : SystemColors.ControlText;
            if (cell.Selected) cell.Appearance.BackColor = SystemColors.Highlight;
        }
    }

    public class VistaDateEditInfoArgs : DateEditInfoArgs
    {
        public VistaDateEditInfoArgs(DateEditCalendarBase calendar) : base(calendar) { }
    }

    /// <summary>Month grid with Today/Clear buttons; a chosen day is committed through OnDateTimeCommit.</summary>
    public class DateEditCalendarBase : Control
    {
        readonly FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 28, FlowDirection = FlowDirection.RightToLeft };
        DateEditPainter painter;
        DateEditInfoArgs info;
        public event EventHandler DateTimeCommit;

        public DateEditCalendarBase(RepositoryItemDateEdit item, object editDate)
        {
            Properties = item;
            EditValue = editDate;
            SelectionStart = editDate is DateTime d ? d : DateTime.Today;
            ViewDate = SelectionStart;
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
            BackColor = SystemColors.Window;
            var loc = DevExpress.XtraEditors.Controls.Localizer.Active;
            AddButton(loc.GetLocalizedString(DevExpress.XtraEditors.Controls.StringId.DateEditClear), OnClearButtonClick);
            AddButton(loc.GetLocalizedString(DevExpress.XtraEditors.Controls.StringId.DateEditToday), OnTodayButtonClick);
            Controls.Add(buttons);
        }

        void AddButton(string text, EventHandler click) { var b = new Button { Text = text, AutoSize = true }; b.Click += click; buttons.Controls.Add(b); }

        public RepositoryItemDateEdit Properties { get; }
        public object EditValue { get; protected set; }
        public DateTime SelectionStart { get; private set; }
        public DateTime ViewDate { get; set; }
        internal int CellsBottom => ClientSize.Height - buttons.Height;

        protected DateEditPainter Painter => painter ?? (painter = CreatePainter());
        protected virtual DateEditPainter CreatePainter() => new DateEditPainter(this);
        protected virtual DateEditInfoArgs CreateInfoArgs() => new DateEditInfoArgs(this);

        public void SetSelection(DateTime date) { SelectionStart = date; ViewDate = date; Invalidate(); }

        protected virtual void OnDateTimeCommit(object value, bool clearTime)
        {
            if (value is DateTime d && clearTime) value = d.Date;
            EditValue = value;
            DateTimeCommit?.Invoke(this, EventArgs.Empty);
        }

        protected virtual void OnTodayButtonClick(object sender, EventArgs e) { SetSelection(DateTime.Today); OnDateTimeCommit(DateTime.Today, false); }
        protected virtual void OnClearButtonClick(object sender, EventArgs e) => OnDateTimeCommit(null, false);

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            info = info ?? CreateInfoArgs();
            info.Cache = new GraphicsCache(e.Graphics);
            info.Bounds = ClientRectangle;
            info.Calc();
            Painter.DrawObject(info);
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if (info == null) return;
            var h = info.HeaderBounds;
            if (h.Contains(e.Location)) { ViewDate = ViewDate.AddMonths(e.X < h.Width / 3 ? -1 : e.X > h.Width * 2 / 3 ? 1 : 0); Invalidate(); return; }
            foreach (var cell in info.DayCells)
                if (cell.Bounds.Contains(e.Location)) { SetSelection(cell.Date); OnDateTimeCommit(cell.Date, true); return; }
        }

        protected override bool IsInputKey(Keys keyData) => (keyData & Keys.KeyCode) is Keys.Left or Keys.Right or Keys.Up or Keys.Down || base.IsInputKey(keyData);
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            int days = e.KeyCode == Keys.Left ? -1 : e.KeyCode == Keys.Right ? 1 : e.KeyCode == Keys.Up ? -7 : e.KeyCode == Keys.Down ? 7 : 0;
            if (days != 0) SetSelection(SelectionStart.AddDays(days));
            else if (e.KeyCode == Keys.Enter) OnDateTimeCommit(SelectionStart.Date, true);
        }
        protected override void OnMouseWheel(MouseEventArgs e) { base.OnMouseWheel(e); ViewDate = ViewDate.AddMonths(e.Delta > 0 ? -1 : 1); Invalidate(); }

        internal void RaiseCustomDraw(CustomDrawDayNumberCellEventArgs e) => (Properties.OwnerEdit as DateEdit)?.RaiseDrawItem(e);
    }
}

namespace DevExpress.XtraEditors.Controls
{
    public class DateEditCalendar : DateEditCalendarBase
    {
        public DateEditCalendar(RepositoryItemDateEdit item, object editDate) : base(item, editDate) { }
    }

    public class VistaDateEditCalendar : DateEditCalendar
    {
        public VistaDateEditCalendar(RepositoryItemDateEdit item, object editDate) : base(item, editDate) { }
        protected override DateEditPainter CreatePainter() => new VistaDateEditPainter(this);
        protected override DateEditInfoArgs CreateInfoArgs() => new VistaDateEditInfoArgs(this);
    }
}

namespace DevExpress.XtraEditors.Drawing
{
    /// <summary>Draws the calendar: month header, day names, then each day cell (DrawItem handlers may restyle or draw it).</summary>
    public class DateEditPainter : ButtonEditPainter
    {
        public DateEditPainter(DateEditCalendarBase calendar) { Calendar = calendar; }
        public DateEditCalendarBase Calendar { get; }

        public override void DrawObject(ObjectInfoArgs e)
        {
            var info = (CalendarObjectInfoArgs)e;
            var g = info.Graphics;
            var font = Calendar.Font;
            TextRenderer.DrawText(g, "<   " + Calendar.ViewDate.ToString("MMMM yyyy", CultureInfo.CurrentCulture) + "   >", new Font(font, FontStyle.Bold), info.HeaderBounds, SystemColors.ControlText, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            var names = CultureInfo.CurrentCulture.DateTimeFormat.AbbreviatedDayNames;
            for (int i = 0; i < 7 && i < info.DayCells.Count; i++)
            {
                var r = info.DayCells[i].Bounds;
                TextRenderer.DrawText(g, names[(int)info.DayCells[i].Date.DayOfWeek], font, new Rectangle(r.X, info.HeaderBounds.Bottom, r.Width, info.HeaderBounds.Height), SystemColors.GrayText, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            }
            DrawMonthNumbers(info);
        }

        protected virtual void DrawMonthNumbers(CalendarObjectInfoArgs info) { foreach (var cell in info.DayCells) DrawDayCell(info, cell); }

        protected virtual void DrawDayCell(CalendarObjectInfoArgs info, DayNumberCellInfo cell)
        {
            var e = new CustomDrawDayNumberCellEventArgs(info.Cache, cell);
            Calendar.RaiseCustomDraw(e);
            if (e.Handled) return;
            var a = cell.Appearance;
            if (!a.BackColor.IsEmpty) using (var b = new SolidBrush(a.BackColor)) info.Graphics.FillRectangle(b, cell.Bounds);
            TextRenderer.DrawText(info.Graphics, cell.Text, a.Options.UseFont ? a.Font : Calendar.Font, cell.Bounds, cell.Selected ? SystemColors.HighlightText : a.ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            if (cell.Today) using (var p = new Pen(Color.Red)) info.Graphics.DrawRectangle(p, cell.Bounds.X + 1, cell.Bounds.Y + 1, cell.Bounds.Width - 3, cell.Bounds.Height - 3);
        }
    }

    /// <summary>
    /// The Vista painter adds nothing to DateEditPainter, so the Vista calendar draws the same
    /// plain month grid as the classic one here, while DevExpress gives its Vista-style calendar a
    /// look of its own.
    /// </summary>
    public class VistaDateEditPainter : DateEditPainter
    {
        public VistaDateEditPainter(DateEditCalendarBase calendar) : base(calendar) { }
    }
}
