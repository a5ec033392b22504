// Stands in for the DevExpress XtraGrid vendor library (view registrators, view infos, painters and handlers that own classes subclass).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Drawing;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Base.Handler;
using DevExpress.XtraGrid.Views.Base.ViewInfo;
using DevExpress.XtraGrid.Views.BandedGrid;
using DevExpress.XtraGrid.Views.BandedGrid.Handler;
using DevExpress.XtraGrid.Views.BandedGrid.ViewInfo;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.Drawing;
using DevExpress.XtraGrid.Views.Grid.Handler;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;

namespace DevExpress.XtraGrid.Registrator
{
    public abstract class BaseViewInfoRegistrator
    {
        public abstract string ViewName { get; }
        public abstract BaseView CreateView(GridControl grid);
        public virtual BaseViewInfo CreateViewInfo(BaseView view) => new BaseViewInfo(view);
        public virtual BaseViewPainter CreatePainter(BaseView view) => new BaseViewPainter(view);
        public virtual BaseViewHandler CreateHandler(BaseView view) => new BaseViewHandler(view);
    }

    public class GridInfoRegistrator : BaseViewInfoRegistrator
    {
        public override string ViewName => "GridView";
        public override BaseView CreateView(GridControl grid) => new GridView(grid);
        public override BaseViewInfo CreateViewInfo(BaseView view) => new GridViewInfo((GridView)view);
        public override BaseViewPainter CreatePainter(BaseView view) => new GridPainter((GridView)view);
        public override BaseViewHandler CreateHandler(BaseView view) => new GridHandler((GridView)view);
    }

    public class BandedGridInfoRegistrator : GridInfoRegistrator
    {
        public override string ViewName => "BandedGridView";
        public override BaseView CreateView(GridControl grid) => new BandedGridView(grid);
        public override BaseViewInfo CreateViewInfo(BaseView view) => new BandedGridViewInfo((BandedGridView)view);
        public override BaseViewHandler CreateHandler(BaseView view) => new BandedGridHandler((BandedGridView)view);
    }

    public class InfoCollection : CollectionBase
    {
        public BaseViewInfoRegistrator this[int index] => (BaseViewInfoRegistrator)List[index];
        public BaseViewInfoRegistrator this[string viewName] => InnerList.Cast<BaseViewInfoRegistrator>().LastOrDefault(r => r.ViewName == viewName);
        public int Add(BaseViewInfoRegistrator registrator) => List.Add(registrator);
    }
}

namespace DevExpress.XtraGrid.Drawing
{
    public enum GridColumnInfoType { Column, EmptyColumn, BehindColumn }

    public class GridColumnInfoArgs : ObjectInfoArgs
    {
        public GridColumnInfoArgs(GridColumn column) { Column = column; }
        public GridColumn Column { get; }
        public GridColumnInfoType Type { get; set; }
    }

    public class GridBandInfoArgs : GridColumnInfoArgs
    {
        public GridBandInfoArgs(GridBand band) : base(null) { Band = band; }
        public GridBand Band { get; }
        public Rectangle CaptionRect { get; set; }
    }

    public class HeaderObjectPainter : ObjectPainter
    {
        public virtual Rectangle CalcObjectBounds(ObjectInfoArgs e) => e.Bounds;
    }

    public class GridElementsPainter
    {
        public HeaderObjectPainter Column { get; } = new HeaderObjectPainter();
        public HeaderObjectPainter Band { get; } = new HeaderObjectPainter();
    }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public class GridViewInfo : BaseViewInfo
    {
        public GridViewInfo(GridView view) : base(view) { }
        public new GridView View => (GridView)base.View;
        public GridViewAppearances PaintAppearance => View.Appearance;
        public GridViewRects ViewRects
        {
            get
            {
                var t = View.GridControl?.Table;
                var b = t?.ClientRectangle ?? Rectangle.Empty;
                int ind = t != null && t.RowHeadersVisible ? t.RowHeadersWidth : 0;
                return new GridViewRects { Bounds = b, Client = new Rectangle(b.X + ind, b.Y, b.Width - ind, b.Height), IndicatorWidth = ind };
            }
        }
        public int LevelIndent => View.LevelIndent < 0 ? 12 : View.LevelIndent;
        public GridPainter Painter => (GridPainter)View.PainterInternal;
        /// <summary>
        /// Each read builds a fresh list with one header per shown column, laid out left to right
        /// at a fixed height of 20, so changes made to its items are gone on the next read; in
        /// DevExpress the view info fills and keeps this collection during its layout calculation.
        /// </summary>
        public GridColumnsInfo ColumnsInfo
        {
            get
            {
                var ci = new GridColumnsInfo();
                int left = 0;
                foreach (var c in View.ColumnsToShow())
                {
                    var a = new GridColumnInfoArgs(c) { Bounds = new Rectangle(left, 0, c.Width, 20) };
                    CalcColumnInfo(a, ref left);
                    ci.Add(a);
                }
                return ci;
            }
        }
        protected virtual int CalcMinRowHeight() => (View.GridControl?.Table.Font ?? Control.DefaultFont).Height + 6;
        /// <summary>
        /// Rows are read from the grid control's Table each time and their Cells stay empty,
        /// whereas DevExpress fills row and cell info during its layout calculation.
        /// </summary>
        public GridRowInfoCollection RowsInfo
        {
            get
            {
                var ri = new GridRowInfoCollection();
                var t = View.GridControl?.Table;
                if (t == null || !View.Shows || t.RowCount == 0) return ri;
                int first = Math.Max(0, t.FirstDisplayedScrollingRowIndex);
                for (int i = first; i < Math.Min(t.RowCount, first + t.DisplayedRowCount(false)); i++)
                    ri.Add(new GridDataRowInfo(this, View.HandleAt(i, out _), t.GetRowDisplayRectangle(i, false)));
                return ri;
            }
        }
        /// <summary>Height the view needs to show its headers and every row, at most viewRect.Height.</summary>
        public int CalcRealViewHeight(Rectangle viewRect)
        {
            var t = View.GridControl?.Table;
            if (t == null) return viewRect.Height;
            int h = (t.ColumnHeadersVisible ? t.ColumnHeadersHeight : 0) + 2;
            for (int i = 0; i < t.RowCount; i++) h += t.Rows[i].Height;
            return Math.Min(h, viewRect.Height);
        }
        internal int MinRowHeight => CalcMinRowHeight();
        protected virtual void CalcColumnInfo(GridColumnInfoArgs ci, ref int lastLeft) => lastLeft += ci.Bounds.Width;
    }

    public class GridViewRects
    {
        public Rectangle Bounds { get; set; }
        public Rectangle Client { get; set; }
        public int IndicatorWidth { get; set; }
    }

    public class GridColumnsInfo : List<GridColumnInfoArgs>
    {
        public int ColumnsCount => Count;
        public GridColumnInfoArgs this[GridColumn column] => this.FirstOrDefault(a => a.Column == column);
    }

    public class GridRowInfoCollection : List<GridRowInfo> { }

    public class GridRowInfo
    {
        public GridRowInfo(GridViewInfo viewInfo, int rowHandle, Rectangle bounds) { ViewInfo = viewInfo; RowHandle = rowHandle; Bounds = bounds; }
        public GridViewInfo ViewInfo { get; }
        public int RowHandle { get; }
        public Rectangle Bounds { get; set; }
        public AppearanceObject Appearance { get; set; } = new AppearanceObject();
    }

    public class GridDataRowInfo : GridRowInfo
    {
        public GridDataRowInfo(GridViewInfo viewInfo, int rowHandle, Rectangle bounds) : base(viewInfo, rowHandle, bounds) { }
        public GridCellInfoCollection Cells { get; } = new GridCellInfoCollection();
        public List<object> Lines { get; } = new List<object>();
    }

    public class GridCellInfoCollection : List<GridCellInfo>
    {
        public GridCellInfo this[GridColumn column] => this.FirstOrDefault(c => c.Column == column);
    }
}

namespace DevExpress.XtraGrid.Views.Grid.Drawing
{
    public class GridViewDrawArgs
    {
        public GridViewDrawArgs(GraphicsCache cache, GridViewInfo viewInfo, Rectangle bounds) { Cache = cache; ViewInfo = viewInfo; Bounds = bounds; }
        public GraphicsCache Cache { get; }
        public Graphics Graphics => Cache.Graphics;
        public GridViewInfo ViewInfo { get; }
        public Rectangle Bounds { get; }
    }

    public class GridPainter : BaseViewPainter
    {
        public GridPainter(GridView view) : base(view) { }
        public GridElementsPainter ElementsPainter { get; } = new GridElementsPainter();
        /// <summary>
        /// Empty here, so rows are painted only by a subclass that overrides it, which PaintsRows
        /// checks by reflection; DevExpress's own method draws the row's cells.
        /// </summary>
        protected virtual void DrawRegularRow(GridViewDrawArgs e, GridDataRowInfo ri) { }
        internal bool PaintsRows => GetType().GetMethod(nameof(DrawRegularRow), System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).DeclaringType != typeof(GridPainter);
        internal void DrawRow(GridViewDrawArgs e, GridDataRowInfo ri) => DrawRegularRow(e, ri);
    }
}

namespace DevExpress.XtraGrid.Views.Grid.Handler
{
    public class GridHandler : BaseViewHandler
    {
        public GridHandler(GridView view) : base(view) { }
        public new GridView View => (GridView)base.View;
    }
}

namespace DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
{
    public enum BandedGridHitTest { None, Column, RowCell, RowIndicator, GroupPanel, ColumnPanel, FilterPanel, Band, BandEdge, BandPanel }

    public class BandedGridHitInfo : GridHitInfo
    {
        public GridBand Band { get; set; }
        public new BandedGridHitTest HitTest { get => (BandedGridHitTest)base.HitTest; set => base.HitTest = (GridHitTest)value; }
        public bool InBandPanel => HitTest == BandedGridHitTest.Band || HitTest == BandedGridHitTest.BandEdge || HitTest == BandedGridHitTest.BandPanel;
    }

    public class GridBandInfoCollection : List<GridBandInfoArgs>
    {
        public GridBandInfoArgs this[GridBand band] => this.FirstOrDefault(b => b.Band == band);
    }

    public class BandedGridViewInfo : GridViewInfo
    {
        public BandedGridViewInfo(BandedGridView view) : base(view) { }
        public new BandedGridView View => (BandedGridView)base.View;
        /// <summary>
        /// Like ColumnsInfo, this is built anew on each read with a height of 20, one row and an
        /// empty position info handed to CalcBandInfo, rather than kept from a layout pass as in
        /// DevExpress.
        /// </summary>
        public GridBandInfoCollection BandsInfo
        {
            get
            {
                var bi = new GridBandInfoCollection();
                int left = 0;
                foreach (var b in View.Bands.All)
                {
                    var a = new GridBandInfoArgs(b) { Bounds = new Rectangle(left, 0, b.Width, 20) };
                    CalcBandInfo(a, ref left, 1, new BandPositionInfo());
                    bi.Add(a);
                }
                return bi;
            }
        }
        protected virtual void CalcBandInfo(GridBandInfoArgs bi, ref int lastLeft, int rows, BandPositionInfo posInfo) => lastLeft += bi.Bounds.Width;

        public class BandPositionInfo { }
    }
}

namespace DevExpress.XtraGrid.Views.BandedGrid.Handler
{
    public class BandedGridHandler : GridHandler
    {
        public BandedGridHandler(BandedGridView view) : base(view) { }
        public new BandedGridView View => (BandedGridView)base.View;
    }
}

namespace DevExpress.XtraGrid.Views.Layout.ViewInfo { public class LayoutViewInfo { } }
namespace DevExpress.XtraGrid.Views.Layout.Drawing { public class LayoutViewPainter { } }
