// Stands in for the DevExpress XtraGrid vendor library (GridView with its options, appearances, hit info and events).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;

namespace DevExpress.XtraGrid.Views.Base
{
    public class ViewBaseOptions : DevExpress.Utils.Controls.BaseOptions
    {
        Dictionary<string, object> values = new Dictionary<string, object>();
        protected T Get<T>(T defaultValue, [CallerMemberName] string name = null) => values.TryGetValue(name, out var v) ? (T)v : defaultValue;
        protected void Set<T>(T value, [CallerMemberName] string name = null)
        {
            values.TryGetValue(name, out var old);
            if (Equals(old, value) && values.ContainsKey(name)) return;
            values[name] = value;
            OnChanged(new DevExpress.Utils.Controls.BaseOptionChangedEventArgs(name, old, value));
        }
        public override void Assign(DevExpress.Utils.Controls.BaseOptions options)
        {
            base.Assign(options);
            if (options is ViewBaseOptions o && o != this) { foreach (var kv in o.values) values[kv.Key] = kv.Value; OnChanged(new DevExpress.Utils.Controls.BaseOptionChangedEventArgs("", null, null)); }
        }
    }

    public class ColumnViewOptionsView : ViewBaseOptions
    {
        public bool ShowColumnHeaders { get => Get<bool>(true); set => Set(value); }
        public bool ShowIndicator { get => Get<bool>(true); set => Set(value); }
        public bool ShowHorzLines { get => Get<bool>(true); set => Set(value); }
        public bool ShowVertLines { get => Get<bool>(true); set => Set(value); }
        public bool ShowGroupPanel { get => Get<bool>(true); set => Set(value); }
        public bool ShowFooter { get => Get<bool>(default); set => Set(value); }
        public bool ColumnAutoWidth { get => Get<bool>(true); set => Set(value); }
        public bool EnableAppearanceEvenRow { get => Get<bool>(default); set => Set(value); }
        public bool EnableAppearanceOddRow { get => Get<bool>(default); set => Set(value); }
        public bool RowAutoHeight { get => Get<bool>(default); set => Set(value); }
        public bool AllowHtmlDrawHeaders { get => Get<bool>(default); set => Set(value); }
        public ShowButtonModeEnum ShowButtonMode { get => Get<ShowButtonModeEnum>(default); set => Set(value); }
    }

    public class ColumnViewOptionsBehavior : ViewBaseOptions
    {
        public bool Editable { get => Get<bool>(true); set => Set(value); }
        public bool ReadOnly { get => Get<bool>(default); set => Set(value); }
        public EditorShowMode EditorShowMode { get => Get<EditorShowMode>(default); set => Set(value); }
    }

    public class ColumnViewOptionsSelection : ViewBaseOptions
    {
        public bool EnableAppearanceFocusedCell { get => Get<bool>(true); set => Set(value); }
        public bool EnableAppearanceFocusedRow { get => Get<bool>(true); set => Set(value); }
        public bool EnableAppearanceHideSelection { get => Get<bool>(true); set => Set(value); }
        public bool UseIndicatorForSelection { get => Get<bool>(true); set => Set(value); }
    }

    public class ColumnViewOptionsFilter : ViewBaseOptions
    {
        public bool AllowFilterEditor { get => Get<bool>(true); set => Set(value); }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum DrawFocusRectStyle { None, CellFocus, RowFocus }
    public enum DetailExpandButtonMode { Default, AlwaysEnabled, CheckAllDetails }
    [Flags] public enum GridRowCellState { Default = 0, Focused = 2, Even = 16, Odd = 32 }

    public class GridOptionsView : ColumnViewOptionsView { }

    public class GridOptionsCustomization : ViewBaseOptions
    {
        public bool AllowSort { get => Get<bool>(true); set => Set(value); }
        public bool AllowFilter { get => Get<bool>(true); set => Set(value); }
        public bool AllowGroup { get => Get<bool>(true); set => Set(value); }
        public bool AllowQuickHideColumns { get => Get<bool>(true); set => Set(value); }
        public bool AllowColumnMoving { get => Get<bool>(true); set => Set(value); }
        public bool AllowColumnResizing { get => Get<bool>(true); set => Set(value); }
        public bool AllowChangeColumnParent { get => Get<bool>(default); set => Set(value); }
        public bool AllowChangeBandParent { get => Get<bool>(default); set => Set(value); }
    }

    public class GridOptionsDetail : ViewBaseOptions
    {
        public bool ShowDetailTabs { get => Get<bool>(true); set => Set(value); }
        public DetailExpandButtonMode SmartDetailExpandButtonMode { get => Get<DetailExpandButtonMode>(default); set => Set(value); }
    }

    public class GridViewAppearances
    {
        public AppearanceObject Row { get; } = new AppearanceObject();
        public AppearanceObject EvenRow { get; } = new AppearanceObject();
        public AppearanceObject OddRow { get; } = new AppearanceObject();
        public AppearanceObject FocusedRow { get; } = new AppearanceObject();
        public AppearanceObject HeaderPanel { get; } = new AppearanceObject();
        public AppearanceObject BandPanel { get; } = new AppearanceObject();
        public AppearanceObject FooterPanel { get; } = new AppearanceObject();
        public AppearanceObject HorzLine { get; } = new AppearanceObject();
        public AppearanceObject VertLine { get; } = new AppearanceObject();
        public AppearanceObject Empty { get; } = new AppearanceObject();
        public AppearanceObject Preview { get; } = new AppearanceObject();
    }

    public delegate void RowCellStyleEventHandler(object sender, RowCellStyleEventArgs e);
    public delegate void GridMenuEventHandler(object sender, GridMenuEventArgs e);
    public delegate void MasterRowEmptyEventHandler(object sender, MasterRowEmptyEventArgs e);
    public delegate void MasterRowGetChildListEventHandler(object sender, MasterRowGetChildListEventArgs e);
    public delegate void MasterRowGetRelationCountEventHandler(object sender, MasterRowGetRelationCountEventArgs e);
    public delegate void MasterRowGetRelationNameEventHandler(object sender, MasterRowGetRelationNameEventArgs e);
    public delegate void MasterRowGetLevelDefaultViewEventHandler(object sender, MasterRowGetLevelDefaultViewEventArgs e);

    public delegate void CustomRowCellEditEventHandler(object sender, CustomRowCellEditEventArgs e);

    public class CustomRowCellEditEventArgs : EventArgs
    {
        public CustomRowCellEditEventArgs(int rowHandle, GridColumn column, DevExpress.XtraEditors.Repository.RepositoryItem repositoryItem) { RowHandle = rowHandle; Column = column; RepositoryItem = repositoryItem; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public DevExpress.XtraEditors.Repository.RepositoryItem RepositoryItem { get; set; }
    }

    public class RowCellStyleEventArgs : EventArgs
    {
        public RowCellStyleEventArgs(int rowHandle, GridColumn column, GridRowCellState state, AppearanceObject appearance) { RowHandle = rowHandle; Column = column; State = state; Appearance = appearance; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public GridRowCellState State { get; }
        public AppearanceObject Appearance { get; }
    }

    public class GridMenuEventArgs : EventArgs
    {
        public GridMenuEventArgs(GridHitInfo hitInfo, Point point) { HitInfo = hitInfo; Point = point; }
        public GridHitInfo HitInfo { get; }
        public Point Point { get; }
    }

    public class MasterRowEventArgs : EventArgs
    {
        /// <summary>
        /// This stub drops relationIndex, so these args have no RelationIndex. DevExpress's
        /// master-row event args expose the relation index they were raised for.
        /// </summary>
        public MasterRowEventArgs(int rowHandle, int relationIndex) { RowHandle = rowHandle; }
        public int RowHandle { get; }
    }
    public class MasterRowEmptyEventArgs : MasterRowEventArgs { public MasterRowEmptyEventArgs(int r, int i) : base(r, i) { } public bool IsEmpty { get; set; } }
    public class MasterRowGetChildListEventArgs : MasterRowEventArgs { public MasterRowGetChildListEventArgs(int r, int i) : base(r, i) { } public System.Collections.IList ChildList { get; set; } }
    public class MasterRowGetRelationCountEventArgs : EventArgs { public MasterRowGetRelationCountEventArgs(int r) { RowHandle = r; } public int RowHandle { get; } public int RelationCount { get; set; } }
    public class MasterRowGetRelationNameEventArgs : MasterRowEventArgs { public MasterRowGetRelationNameEventArgs(int r, int i) : base(r, i) { } public string RelationName { get; set; } }
    public class MasterRowGetLevelDefaultViewEventArgs : MasterRowEventArgs { public MasterRowGetLevelDefaultViewEventArgs(int r, int i) : base(r, i) { } public BaseView DefaultView { get; set; } }

    public class DragObjectDropEventArgs : EventArgs { }

    public class GridView : ColumnView
    {
        int leftCoord;
        public GridView() { OptionsCustomization.Changed += OnOptionsChanged; }
        public GridView(GridControl grid) : base(grid) { OptionsCustomization.Changed += OnOptionsChanged; }

        protected override string ViewName => "GridView";
        public override void Assign(BaseView v, bool copyEvents)
        {
            base.Assign(v, copyEvents);
            if (!(v is GridView g)) return;
            OptionsCustomization.Assign(g.OptionsCustomization);
            OptionsDetail.Assign(g.OptionsDetail);
            FocusRectStyle = g.FocusRectStyle;
            foreach (var p in typeof(GridViewAppearances).GetProperties()) ((AppearanceObject)p.GetValue(Appearance)).Assign((AppearanceObject)p.GetValue(g.Appearance));
        }
        public new GridOptionsView OptionsView => (GridOptionsView)base.OptionsView;
        protected override ColumnViewOptionsView CreateOptionsView() => new GridOptionsView();
        public GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
        public GridOptionsDetail OptionsDetail { get; } = new GridOptionsDetail();
        public GridViewAppearances Appearance { get; } = new GridViewAppearances();
        public DrawFocusRectStyle FocusRectStyle { get; set; } = DrawFocusRectStyle.CellFocus;
        public ScrollVisibility HorzScrollVisibility { get; set; } = ScrollVisibility.Auto;
        public int RowHeight { get; set; } = -1;
        public int ColumnPanelRowHeight { get; set; } = -1;
        public int FooterPanelHeight { get; set; } = -1;
        public object Images { get; set; }
        /// <summary>
        /// In this stub UpdateTotalSummary only repaints the view. DevExpress recalculates the
        /// total summaries first.
        /// </summary>
        public void UpdateTotalSummary() => Invalidate();
        public int BestFitMaxRowCount { get; set; } = -1;
        public event CustomRowCellEditEventHandler CustomRowCellEditForEditing { add => Events.AddHandler(nameof(CustomRowCellEditForEditing), value); remove => Events.RemoveHandler(nameof(CustomRowCellEditForEditing), value); }
        public int LevelIndent { get; set; } = -1;

        public int LeftCoord
        {
            get => leftCoord;
            set
            {
                if (leftCoord == value) return;
                leftCoord = value;
                if (Shows) GridControl.Table.HorizontalScrollingOffset = Math.Max(0, value);
                DoLeftCoordChanged();
            }
        }
        protected virtual void DoLeftCoordChanged() { }

        public event RowCellStyleEventHandler RowCellStyle { add => Events.AddHandler(nameof(RowCellStyle), value); remove => Events.RemoveHandler(nameof(RowCellStyle), value); }
        public event GridMenuEventHandler ShowGridMenu { add => Events.AddHandler(nameof(ShowGridMenu), value); remove => Events.RemoveHandler(nameof(ShowGridMenu), value); }
        public event EventHandler TopRowChanged { add => Events.AddHandler(nameof(TopRowChanged), value); remove => Events.RemoveHandler(nameof(TopRowChanged), value); }
        public event MasterRowEmptyEventHandler MasterRowEmpty { add => Events.AddHandler(nameof(MasterRowEmpty), value); remove => Events.RemoveHandler(nameof(MasterRowEmpty), value); }
        public event MasterRowGetChildListEventHandler MasterRowGetChildList { add => Events.AddHandler(nameof(MasterRowGetChildList), value); remove => Events.RemoveHandler(nameof(MasterRowGetChildList), value); }
        public event MasterRowGetRelationCountEventHandler MasterRowGetRelationCount { add => Events.AddHandler(nameof(MasterRowGetRelationCount), value); remove => Events.RemoveHandler(nameof(MasterRowGetRelationCount), value); }
        public event MasterRowGetRelationNameEventHandler MasterRowGetRelationName { add => Events.AddHandler(nameof(MasterRowGetRelationName), value); remove => Events.RemoveHandler(nameof(MasterRowGetRelationName), value); }
        public event MasterRowGetLevelDefaultViewEventHandler MasterRowGetLevelDefaultView { add => Events.AddHandler(nameof(MasterRowGetLevelDefaultView), value); remove => Events.RemoveHandler(nameof(MasterRowGetLevelDefaultView), value); }

        protected virtual AppearanceObject RaiseGetRowCellStyle(int rowHandle, GridColumn column, GridRowCellState state, AppearanceObject appearance)
        {
            (Events[nameof(RowCellStyle)] as RowCellStyleEventHandler)?.Invoke(this, new RowCellStyleEventArgs(rowHandle, column, state, appearance));
            return appearance;
        }
        protected virtual void RaiseShowGridMenu(GridMenuEventArgs e) => (Events[nameof(ShowGridMenu)] as GridMenuEventHandler)?.Invoke(this, e);
        /// <summary>
        /// This stub leaves the hook empty and defines no MasterRowExpanded event. DevExpress
        /// raises MasterRowExpanded once a master row has been expanded.
        /// </summary>
        protected virtual void RaiseMasterRowExpanded(int rowHandle, int relationIndex) { }
        protected virtual void RaiseDragObjectDrop(DragObjectDropEventArgs e) { }
        protected virtual void OnColumnWidthChanged(GridColumn column) { }
        internal override void OnColumnWidthChangedCore(GridColumn column) => OnColumnWidthChanged(column);

        public GridHitInfo CalcHitInfo(Point pt) => CalcHitInfoCore(pt);
        internal virtual GridHitInfo CalcHitInfoCore(Point pt) => FillHitInfo(new GridHitInfo(), pt);
        public GridHitInfo CalcHitInfo(int x, int y) => CalcHitInfo(new Point(x, y));

        /// <summary>
        /// This stub only ever reports Column, RowCell or RowIndicator hits; any other point gives
        /// None. DevExpress also reports areas such as the group panel, filter panel and footer.
        /// </summary>
        internal T FillHitInfo<T>(T hi, Point pt) where T : GridHitInfo
        {
            if (!Shows) return hi;
            var h = GridControl.Table.HitTest(pt.X, pt.Y);
            hi.Column = ShownColumn(h.ColumnIndex);
            int row = h.RowIndex < 0 ? -1 : HandleAt(h.RowIndex, out var v) is int r && v == this ? r : -2;
            if (row == -2) return hi;
            if (h.Type == DataGridViewHitTestType.Cell) { hi.HitTest = GridHitTest.RowCell; hi.RowHandle = row; }
            else if (h.Type == DataGridViewHitTestType.ColumnHeader) hi.HitTest = GridHitTest.Column;
            else if (h.Type == DataGridViewHitTestType.RowHeader) { hi.HitTest = GridHitTest.RowIndicator; hi.RowHandle = row; }
            return hi;
        }

        public int GetRelationCount(int rowHandle)
        {
            var e = new MasterRowGetRelationCountEventArgs(rowHandle);
            (Events[nameof(MasterRowGetRelationCount)] as MasterRowGetRelationCountEventHandler)?.Invoke(this, e);
            return e.RelationCount;
        }
        public string GetRelationName(int rowHandle, int relationIndex)
        {
            var e = new MasterRowGetRelationNameEventArgs(rowHandle, relationIndex);
            (Events[nameof(MasterRowGetRelationName)] as MasterRowGetRelationNameEventHandler)?.Invoke(this, e);
            return e.RelationName;
        }
        public bool IsMasterRowEmpty(int rowHandle) => IsMasterRowEmptyEx(rowHandle, 0);
        public bool IsMasterRowEmptyEx(int rowHandle, int relationIndex)
        {
            var e = new MasterRowEmptyEventArgs(rowHandle, relationIndex) { IsEmpty = Events[nameof(MasterRowGetChildList)] == null };
            (Events[nameof(MasterRowEmpty)] as MasterRowEmptyEventHandler)?.Invoke(this, e);
            return e.IsEmpty;
        }
        readonly Dictionary<int, ColumnView> details = new Dictionary<int, ColumnView>();
        int[] mapMaster, mapHandle;
        ColumnView[] mapView;

        public bool GetMasterRowExpanded(int rowHandle) => details.ContainsKey(rowHandle);
        public void ExpandMasterRow(int rowHandle) => ExpandMasterRow(rowHandle, 0);
        public void ExpandMasterRow(int rowHandle, int relationIndex)
        {
            if (!IsValidRowHandle(rowHandle) || IsMasterRowEmptyEx(rowHandle, relationIndex)) return;
            var d = new MasterRowGetLevelDefaultViewEventArgs(rowHandle, relationIndex);
            (Events[nameof(MasterRowGetLevelDefaultView)] as MasterRowGetLevelDefaultViewEventHandler)?.Invoke(this, d);
            if (!(d.DefaultView is ColumnView view)) return;
            view.ParentView = this;
            GetRelationName(rowHandle, relationIndex);
            details[rowHandle] = view;
            LoadDetail(rowHandle, view);
            RaiseMasterRowExpanded(rowHandle, relationIndex);
            if (Shows && LockCount == 0) RebuildTable();
        }
        void LoadDetail(int rowHandle, ColumnView view)
        {
            // This stub always asks for the child list of relation 0, whatever relation was
            // expanded. DevExpress passes the expanded relation's index.
            var c = new MasterRowGetChildListEventArgs(rowHandle, 0);
            (Events[nameof(MasterRowGetChildList)] as MasterRowGetChildListEventHandler)?.Invoke(this, c);
            view.SetData(c.ChildList);
        }
        public void SetMasterRowExpanded(int rowHandle, bool expand)
        {
            if (expand) ExpandMasterRow(rowHandle);
            else CollapseMasterRow(rowHandle);
        }
        public void CollapseMasterRow(int rowHandle)
        {
            if (details.Remove(rowHandle) && Shows && LockCount == 0) RebuildTable();
        }
        /// <summary>
        /// This stub ignores relationIndex, since each master row keeps at most one detail.
        /// DevExpress returns the detail view for the given relation.
        /// </summary>
        public BaseView GetDetailView(int rowHandle, int relationIndex) => details.TryGetValue(rowHandle, out var v) ? v : null;

        public override void RefreshData()
        {
            base.RefreshData();
            if (details.Count == 0 || LockCount > 0) return;
            foreach (var h in details.Keys.ToList())
                if (IsValidRowHandle(h)) LoadDetail(h, details[h]); else details.Remove(h);
            if (Shows) RebuildTable();
        }

        internal override int HandleAt(int index, out ColumnView view)
        {
            if (mapView == null || index < 0 || index >= mapView.Length) return base.HandleAt(index, out view);
            view = mapView[index];
            return mapHandle[index];
        }
        internal override int RowIndexOf(int rowHandle) => mapMaster == null ? rowHandle : Array.IndexOf(mapMaster, rowHandle) is int i && i >= 0 && mapView[i] == this ? i : -1;

        public void MakeColumnVisible(GridColumn column) { if (Shows && ShownIndex(column) is int i && i >= 0) GridControl.Table.FirstDisplayedScrollingColumnIndex = i; }

        /// <summary>
        /// This stub splices each expanded detail's rows into the one table right after its master
        /// row, and draws them as indented rows. DevExpress draws each detail as a nested view of
        /// its own, with tabs when ShowDetailTabs is set.
        /// </summary>
        internal override void RebuildTable()
        {
            base.RebuildTable();
            var t = GridControl.Table;
            mapMaster = mapHandle = null;
            mapView = null;
            if (details.Count > 0)
            {
                var m = new List<int>(); var hs = new List<int>(); var vs = new List<ColumnView>();
                for (int h = 0; h < RowCount; h++)
                {
                    m.Add(h); hs.Add(h); vs.Add(this);
                    if (details.TryGetValue(h, out var d))
                        for (int i = 0; i < d.RowCount; i++) { m.Add(h); hs.Add(i); vs.Add(d); }
                }
                mapMaster = m.ToArray(); mapHandle = hs.ToArray(); mapView = vs.ToArray();
                t.RowCount = t.ColumnCount == 0 ? 0 : mapView.Length;
            }
            t.CellBorderStyle = OptionsView.ShowHorzLines && OptionsView.ShowVertLines ? DataGridViewCellBorderStyle.Single
                : OptionsView.ShowHorzLines ? DataGridViewCellBorderStyle.SingleHorizontal
                : OptionsView.ShowVertLines ? DataGridViewCellBorderStyle.SingleVertical : DataGridViewCellBorderStyle.None;
            int height = RowHeight > 0 ? RowHeight : (GetViewInfo() as GridViewInfo)?.MinRowHeight ?? t.RowTemplate.Height;
            if (t.RowTemplate.Height != height) { int n = t.RowCount; t.RowCount = 0; t.RowTemplate.Height = height; t.RowCount = n; }
            if (ColumnPanelRowHeight > 0) { t.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing; t.ColumnHeadersHeight = ColumnPanelRowHeight; }
        }

        internal override void OnCellFormatting(DataGridViewCellFormattingEventArgs e)
        {
            var column = ShownColumn(e.ColumnIndex);
            if (column == null || e.RowIndex < 0) return;
            int h = HandleAt(e.RowIndex, out var v);
            if (v != this)
            {
                e.CellStyle.Padding = new Padding(e.ColumnIndex == 0 ? 14 : 0, 0, 0, 0);
                if (v is GridView g && g.Columns[column.FieldName] is GridColumn dc) g.StyleCell(h, dc, e.CellStyle);
                return;
            }
            if (e.ColumnIndex == 0 && details.Count + (Events[nameof(MasterRowGetRelationCount)] == null ? 0 : 1) > 0) e.CellStyle.Padding = new Padding(14, 0, 0, 0);
            StyleCell(h, column, e.CellStyle);
        }

        internal void StyleCell(int rowHandle, GridColumn column, DataGridViewCellStyle style)
        {
            var a = new AppearanceObject();
            Combine(a, Appearance.Row);
            bool even = rowHandle % 2 == 0;
            if (even && OptionsView.EnableAppearanceEvenRow) Combine(a, Appearance.EvenRow);
            if (!even && OptionsView.EnableAppearanceOddRow) Combine(a, Appearance.OddRow);
            Combine(a, column.AppearanceCell);
            var state = even ? GridRowCellState.Even : GridRowCellState.Odd;
            if (rowHandle == FocusedRowHandle) state |= GridRowCellState.Focused;
            a = RaiseGetRowCellStyle(rowHandle, column, state, a) ?? a;
            if (!a.BackColor.IsEmpty) style.BackColor = a.BackColor;
            if (!a.ForeColor.IsEmpty) style.ForeColor = a.ForeColor;
            if (a.Font != null) style.Font = a.Font;
            if (OptionsSelection.EnableAppearanceFocusedRow && !Appearance.FocusedRow.BackColor.IsEmpty) style.SelectionBackColor = Appearance.FocusedRow.BackColor;
            else if (!OptionsSelection.EnableAppearanceFocusedRow) { style.SelectionBackColor = style.BackColor; style.SelectionForeColor = style.ForeColor; }
        }

        static void Combine(AppearanceObject to, AppearanceObject from)
        {
            if (!from.BackColor.IsEmpty) to.BackColor = from.BackColor;
            if (!from.ForeColor.IsEmpty) to.ForeColor = from.ForeColor;
            if (from.Options.UseFont && from.Font != null) to.Font = from.Font;
        }

        internal override void OnCellPainting(DataGridViewCellPaintingEventArgs e)
        {
            var column = ShownColumn(e.ColumnIndex);
            if (column == null || e.RowIndex < 0) return;
            int h = HandleAt(e.RowIndex, out var v);
            if (v != this) { if (v is GridView g && g.Columns[column.FieldName] is GridColumn dc) g.DrawCell(e, h, dc, false); return; }
            DrawCell(e, h, column, e.ColumnIndex == 0 && GetRelationCount(h) > 0);
        }

        internal void DrawCell(DataGridViewCellPaintingEventArgs e, int rowHandle, GridColumn column, bool button)
        {
            var a = new AppearanceObject { BackColor = e.CellStyle.BackColor, ForeColor = e.CellStyle.ForeColor, Font = e.CellStyle.Font };
            var cell = new GridCellInfo(column, rowHandle, e.CellBounds) { CellButtonRect = button ? new Rectangle(e.CellBounds.X + 2, e.CellBounds.Y + (e.CellBounds.Height - 9) / 2, 9, 9) : Rectangle.Empty };
            var args = new RowCellCustomDrawEventArgs(new GraphicsCache(e.Graphics), rowHandle, column, cell, a, e.CellBounds,
                GetRowCellValue(rowHandle, column), Convert.ToString(e.FormattedValue));
            RaiseCustomDrawCell(args);
            if (args.Handled) { e.Handled = true; return; }
            e.CellStyle.BackColor = a.BackColor;
            e.CellStyle.ForeColor = a.ForeColor;
            if (a.Font != null) e.CellStyle.Font = a.Font;
            var r = cell.CellButtonRect;
            if (r.IsEmpty) return;
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All);
            e.Graphics.FillRectangle(Brushes.White, r);
            e.Graphics.DrawRectangle(Pens.Gray, r);
            e.Graphics.DrawLine(Pens.Black, r.X + 2, r.Y + 4, r.Right - 2, r.Y + 4);
            if (!GetMasterRowExpanded(rowHandle)) e.Graphics.DrawLine(Pens.Black, r.X + 4, r.Y + 2, r.X + 4, r.Bottom - 2);
            e.Handled = true;
        }

        internal override void OnRowPostPaint(DataGridViewRowPostPaintEventArgs e)
        {
            int h = HandleAt(e.RowIndex, out var v);
            if (v != this || !(PainterInternal is Drawing.GridPainter p) || !p.PaintsRows || !(GetViewInfo() is GridViewInfo vi)) return;
            var ri = new GridDataRowInfo(vi, h, e.RowBounds);
            var t = GridControl.Table;
            for (int i = 0; i < t.ColumnCount; i++)
                ri.Cells.Add(new GridCellInfo(ShownColumn(i), h, t.GetCellDisplayRectangle(i, e.RowIndex, false)));
            p.DrawRow(new Drawing.GridViewDrawArgs(new GraphicsCache(e.Graphics), vi, e.ClipBounds), ri);
        }

        internal override void OnScroll(ScrollEventArgs e)
        {
            // This stub raises TopRowChanged on every vertical scroll event, even when the top row
            // stays the same. DevExpress raises it only when the top visible row actually changes.
            if (e.ScrollOrientation == ScrollOrientation.VerticalScroll) (Events[nameof(TopRowChanged)] as EventHandler)?.Invoke(this, EventArgs.Empty);
            else LeftCoord = e.NewValue;
        }

        internal override DevExpress.XtraEditors.Repository.RepositoryItem OnEditorShowing(int rowHandle, GridColumn column)
        {
            var e = new CustomRowCellEditEventArgs(rowHandle, column, column?.ColumnEdit);
            (Events[nameof(CustomRowCellEditForEditing)] as CustomRowCellEditEventHandler)?.Invoke(this, e);
            return e.RepositoryItem;
        }

        /// <summary>
        /// In this stub each header click clears any other sorting and sorts by this column alone,
        /// toggling between ascending and descending. DevExpress also lets Shift-click add a column
        /// to an existing multi-column sort.
        /// </summary>
        internal override void OnHeaderClick(int columnIndex)
        {
            var c = ShownColumn(columnIndex);
            if (c == null || !OptionsCustomization.AllowSort || c.OptionsColumn.AllowSort == DefaultBoolean.False) return;
            var order = c.SortOrder == ColumnSortOrder.Ascending ? ColumnSortOrder.Descending : ColumnSortOrder.Ascending;
            BeginUpdate();
            ClearSorting();
            c.SortOrder = order;
            EndUpdate();
        }

        internal override void OnTableMouse(MouseEventArgs e, int kind)
        {
            var h = Handler;
            var dx = new DXMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta);
            var hit = GridControl.Table.HitTest(e.X, e.Y);
            if (kind == 0 && hit.Type == DataGridViewHitTestType.Cell && hit.ColumnIndex == 0 && HandleAt(hit.RowIndex, out var hv) is int mh && hv == this
                && e.X - GridControl.Table.GetCellDisplayRectangle(0, hit.RowIndex, false).X < 13 && GetRelationCount(mh) > 0)
                SetMasterRowExpanded(mh, !GetMasterRowExpanded(mh));
            switch (kind)
            {
                case 0: h?.OnMouseDown(dx); break;
                case 1:
                    h?.OnMouseUp(dx);
                    if (e.Button == MouseButtons.Right) RaiseShowGridMenu(new GridMenuEventArgs(CalcHitInfoCore(e.Location), e.Location));
                    break;
                case 2: h?.OnMouseMove(dx); break;
                case 3: h?.OnClick(dx); break;
                case 4: h?.OnDoubleClick(dx); break;
            }
            if (!dx.Handled) base.OnTableMouse(e, kind);
        }

        internal void OnTableMouseLeave(EventArgs e) => Handler?.OnMouseLeave(e);
    }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public enum GridHitTest { None, Column, RowCell, RowIndicator, GroupPanel, ColumnPanel, FilterPanel }

    public class GridHitInfo
    {
        public GridHitTest HitTest { get; set; }
        public int RowHandle { get; set; } = GridControl.InvalidRowHandle;
        public GridColumn Column { get; set; }
        public bool IsValid => HitTest != GridHitTest.None;
        public bool InRow => HitTest == GridHitTest.RowCell || HitTest == GridHitTest.RowIndicator;
        public bool InRowCell => HitTest == GridHitTest.RowCell;
                public bool InColumnPanel => HitTest == GridHitTest.Column || HitTest == GridHitTest.ColumnPanel;
        public bool InGroupPanel => HitTest == GridHitTest.GroupPanel;
        public bool InFilterPanel => HitTest == GridHitTest.FilterPanel;
    }

    public class GridCellInfo
    {
        public GridCellInfo(GridColumn column, int rowHandle, Rectangle bounds) { Column = column; RowHandle = rowHandle; Bounds = bounds; }
        public GridColumn Column { get; }
        public int RowHandle { get; }
        public Rectangle Bounds { get; set; }
        public Rectangle CellButtonRect { get; set; }
        public object CellValue { get; set; }
    }
}
