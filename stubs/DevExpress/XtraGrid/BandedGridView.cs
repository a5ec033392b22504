// Stands in for the DevExpress XtraGrid vendor library (banded grid view, bands and banded columns).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.BandedGrid.ViewInfo;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using DevExpress.XtraGrid.Drawing;

namespace DevExpress.XtraGrid.Views.BandedGrid
{
    public class BandedGridColumn : GridColumn
    {
        public GridBand OwnerBand { get; internal set; }
        public int RowIndex { get; set; }
        /// <summary>
        /// RowIndex only orders a band's columns here, and AutoFillDown and RowCount are stored
        /// without effect, so every column stays in one header row; the library stacks banded
        /// columns into rows by these values.
        /// </summary>
        public bool AutoFillDown { get; set; }
        public int RowCount { get; set; } = 1;
    }

    public class GridBand : Component
    {
        public GridBand() { Columns = new GridBandColumnCollection(this); Children = new GridBandCollection(null, this); }
        public string Name { get; set; } = "";
        string caption = "";
        bool visible = true;
        public string Caption { get => caption; set { caption = value ?? ""; View?.BandChanged(this); } }
        public object Tag { get; set; }
        public bool Visible { get => visible; set { visible = value; View?.BandChanged(this); } }
        public int VisibleIndex { get; set; }
        /// <summary>
        /// Width, RowCount, ImageIndex and Fixed are stored but never read for layout in this stub;
        /// in the library they size the band, stack its rows, show its image and keep it in place
        /// while scrolling.
        /// </summary>
        public int Width { get; set; } = 75;
        public int MinWidth { get; set; } = 20;
        public int RowCount { get; set; } = 1;
        public int ImageIndex { get; set; } = -1;
        public StringAlignment ImageAlignment { get; set; }
        public GridBandCollection Collection => ParentBand?.Children ?? (View != null && View.Bands.Contains(this) ? View.Bands : null);
        public DevExpress.XtraGrid.Columns.FixedStyle Fixed { get; set; }
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();
        public GridBandColumnCollection Columns { get; }
        public GridBandCollection Children { get; }
        public GridBand ParentBand { get; internal set; }
        public BandedGridView View { get; internal set; }
        public bool HasChildren => Children.Count > 0;
        public int BandLevel => ParentBand == null ? 0 : ParentBand.BandLevel + 1;
        public int Index => (ParentBand?.Children ?? View?.Bands)?.IndexOf(this) ?? -1;
        public override string ToString() => Caption;
    }

    public class GridBandColumnCollection : CollectionBase, IEnumerable<BandedGridColumn>
    {
        public GridBandColumnCollection(GridBand band) { Band = band; }
        public GridBand Band { get; }
        public BandedGridColumn this[int index] => (BandedGridColumn)List[index];
        public int Add(BandedGridColumn column) => List.Add(column);
        public void AddRange(BandedGridColumn[] columns) { foreach (var c in columns) Add(c); }
        public void Remove(BandedGridColumn column) => List.Remove(column);
        public int IndexOf(BandedGridColumn column) => List.IndexOf(column);
        public bool Contains(BandedGridColumn column) => List.Contains(column);
        protected override void OnInsertComplete(int index, object value)
        {
            var c = (BandedGridColumn)value;
            c.OwnerBand?.Columns.InnerList.Remove(c);
            c.OwnerBand = Band;
            if (Band.View != null && !Band.View.Columns.Contains(c)) Band.View.Columns.Add(c);
        }
        protected override void OnRemoveComplete(int index, object value) { if (((BandedGridColumn)value).OwnerBand == Band) ((BandedGridColumn)value).OwnerBand = null; }
        public new IEnumerator<BandedGridColumn> GetEnumerator() => InnerList.Cast<BandedGridColumn>().GetEnumerator();
        IEnumerator<BandedGridColumn> IEnumerable<BandedGridColumn>.GetEnumerator() => GetEnumerator();
    }

    public class GridBandCollection : CollectionBase, IEnumerable<GridBand>
    {
        public GridBandCollection(BandedGridView view, GridBand owner) { View = view; Owner = owner; }
        public BandedGridView View { get; }
        public GridBand Owner { get; }
        public GridBand this[int index] => (GridBand)List[index];
        public GridBand this[string name] => this.FirstOrDefault(b => b.Name == name) ?? this.Select(b => b.Children[name]).FirstOrDefault(b => b != null);
        public int Add(GridBand band) => List.Add(band);
        public void AddRange(GridBand[] bands) { foreach (var b in bands) Add(b); }
        public void Remove(GridBand band) => List.Remove(band);
        public int IndexOf(GridBand band) => List.IndexOf(band);
        public bool Contains(GridBand band) => List.Contains(band);
        public int VisibleBandCount => this.Count(b => b.Visible);
        internal IEnumerable<GridBand> All => this.SelectMany(b => new[] { b }.Concat(b.Children.All));
        protected override void OnInsertComplete(int index, object value)
        {
            var b = (GridBand)value;
            b.ParentBand = Owner;
            Attach(b, View ?? Owner?.View);
        }
        internal static void Attach(GridBand b, BandedGridView view)
        {
            b.View = view;
            if (view != null) foreach (var c in b.Columns) if (!view.Columns.Contains(c)) view.Columns.Add(c);
            foreach (var child in b.Children) Attach(child, view);
        }
        public new IEnumerator<GridBand> GetEnumerator() => InnerList.Cast<GridBand>().GetEnumerator();
        IEnumerator<GridBand> IEnumerable<GridBand>.GetEnumerator() => GetEnumerator();
    }

    public class BandedGridOptionsView : GridOptionsView
    {
        public bool ShowBands { get => Get<bool>(true); set => Set(value); }
    }

    public class BandHeaderCustomDrawEventArgs : CustomDrawEventArgs
    {
        public BandHeaderCustomDrawEventArgs(GraphicsCache cache, GridBand band, Rectangle bounds, AppearanceObject appearance, ObjectPainter painter, GridBandInfoArgs info)
            : base(cache, bounds, appearance) { Band = band; Painter = painter; Info = info; }
        public GridBand Band { get; }
        public ObjectPainter Painter { get; }
        public GridBandInfoArgs Info { get; }
    }

    public delegate void BandHeaderCustomDrawEventHandler(object sender, BandHeaderCustomDrawEventArgs e);

    public class BandedGridView : GridView
    {
        public BandedGridView() { Bands = new GridBandCollection(this, null); }
        public BandedGridView(GridControl grid) : base(grid) { Bands = new GridBandCollection(this, null); }

        protected override string ViewName => "BandedGridView";
        internal override void CopyColumns(ColumnView source)
        {
            Bands.Clear();
            if (!(source is BandedGridView b)) { base.CopyColumns(source); return; }
            foreach (var band in b.Bands) Bands.Add(CloneBand(band));
            foreach (var c in b.Columns) if (!(c is BandedGridColumn bc && bc.OwnerBand != null)) Columns.Add(c.Clone());
        }
        static GridBand CloneBand(GridBand b)
        {
            var n = new GridBand { Name = b.Name, Caption = b.Caption, Tag = b.Tag, Visible = b.Visible, Width = b.Width, MinWidth = b.MinWidth, ImageIndex = b.ImageIndex, ImageAlignment = b.ImageAlignment };
            n.AppearanceHeader.Assign(b.AppearanceHeader);
            foreach (var c in b.Columns) n.Columns.Add((BandedGridColumn)c.Clone());
            foreach (var child in b.Children) n.Children.Add(CloneBand(child));
            return n;
        }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GridBandCollection Bands { get; }
        public new BandedGridOptionsView OptionsView => (BandedGridOptionsView)base.OptionsView;
        protected override ColumnViewOptionsView CreateOptionsView() => new BandedGridOptionsView();
        public event BandHeaderCustomDrawEventHandler CustomDrawBandHeader { add => Events.AddHandler(nameof(CustomDrawBandHeader), value); remove => Events.RemoveHandler(nameof(CustomDrawBandHeader), value); }
        protected virtual void RaiseCustomDrawBandHeader(EventArgs e) => (Events[nameof(CustomDrawBandHeader)] as BandHeaderCustomDrawEventHandler)?.Invoke(this, (BandHeaderCustomDrawEventArgs)e);
        protected virtual void OnBandWidthChanged(GridBand band) { }
        protected virtual void OnBandChanged(GridBand band) => OnOptionsChanged(this, EventArgs.Empty);
        internal void BandChanged(GridBand band) => OnBandChanged(band);
        /// <summary>
        /// Stored but never read here; the library uses it for the height of band header rows.
        /// </summary>
        public int BandPanelRowHeight { get; set; } = -1;

        // ColumnPanelRowHeight sizes the column row alone; the band rows above it add to the header.
        internal override void RebuildTable()
        {
            base.RebuildTable();
            var lines = ColumnsToShow().Select(c => HeaderText(c).Split('\n').Length).DefaultIfEmpty(1).Max();
            if (ColumnPanelRowHeight > 0 && lines > 1) GridControl.Table.ColumnHeadersHeight = ColumnPanelRowHeight * lines;
        }

        internal override IEnumerable<GridColumn> ColumnsToShow() =>
            Bands.Count == 0 ? base.ColumnsToShow() : Leaves(Bands).SelectMany(b => b.Columns.Where(c => c.Visible).OrderBy(c => c.RowIndex));

        static IEnumerable<GridBand> Leaves(GridBandCollection bands) =>
            bands.Where(b => b.Visible).SelectMany(b => b.HasChildren ? Leaves(b.Children) : new[] { b });

        /// <summary>
        /// Band captions become lines of each column's own header cell, so a band caption repeats
        /// over every column of the band; the library draws one band header spanning its columns.
        /// </summary>
        internal override string HeaderText(GridColumn c)
        {
            var parts = new List<string>();
            if (OptionsView.ShowBands)
                for (var b = (c as BandedGridColumn)?.OwnerBand; b != null; b = b.ParentBand) parts.Insert(0, b.Caption);
            var cap = c.GetTextCaption();
            if ((OptionsView.ShowColumnHeaders || parts.Count == 0) && (parts.Count == 0 || parts[parts.Count - 1] != cap)) parts.Add(cap);
            return string.Join("\n", parts);
        }

        /// <summary>
        /// CustomDrawBandHeader fires once for each column header cell of a band, with that cell's
        /// bounds, not once per band with the band header's bounds as in the library.
        /// </summary>
        internal override void OnCellPainting(DataGridViewCellPaintingEventArgs e)
        {
            var band = (ShownColumn(e.ColumnIndex) as BandedGridColumn)?.OwnerBand;
            if (e.RowIndex >= 0 || band == null || !OptionsView.ShowBands) { base.OnCellPainting(e); return; }
            var a = band.AppearanceHeader;
            var info = new GridBandInfoArgs(band) { Bounds = e.CellBounds, Cache = new GraphicsCache(e.Graphics) };
            var painter = new HeaderCellPainter(() => { if (a.Options.UseFont) e.CellStyle.Font = a.Font; e.Paint(e.ClipBounds, DataGridViewPaintParts.All); });
            var args = new BandHeaderCustomDrawEventArgs(info.Cache, band, e.CellBounds, a, painter, info);
            RaiseCustomDrawBandHeader(args);
            if (!args.Handled) painter.DrawObject(info);
            e.Handled = true;
        }

        class HeaderCellPainter : ObjectPainter
        {
            readonly Action paint;
            public HeaderCellPainter(Action paint) { this.paint = paint; }
            public override void DrawObject(ObjectInfoArgs e) => paint();
        }

        internal override bool HeadersVisible => OptionsView.ShowBands || OptionsView.ShowColumnHeaders;

        public new BandedGridHitInfo CalcHitInfo(Point pt) => (BandedGridHitInfo)CalcHitInfoCore(pt);
        /// <summary>
        /// A point in the upper half of a banded column header counts as its topmost band; the
        /// library tests each band header's own bounds and can report a nested band.
        /// </summary>
        internal override GridHitInfo CalcHitInfoCore(Point pt)
        {
            var hi = FillHitInfo(new BandedGridHitInfo(), pt);
            var band = (hi.Column as BandedGridColumn)?.OwnerBand;
            if (hi.HitTest == BandedGridHitTest.Column && band != null && OptionsView.ShowBands)
            {
                var t = GridControl.Table;
                int headerTop = t.GetColumnDisplayRectangle(ShownIndex(hi.Column), false).Top;
                if (pt.Y - headerTop < t.ColumnHeadersHeight / 2)
                {
                    while (band.ParentBand != null) band = band.ParentBand;
                    hi.HitTest = BandedGridHitTest.Band;
                }
            }
            if (hi.Column != null) hi.Band = band;
            return hi;
        }
    }
}
