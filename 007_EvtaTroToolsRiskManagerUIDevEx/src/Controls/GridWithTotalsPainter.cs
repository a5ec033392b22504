/*
 * Paints a grid in which the first few visible rows are total rows instead of data rows. The row
 * painter checks each row handle against the view's top row and totals count, and hands data rows
 * to the base grid painter. For total rows it fills the header background, writes the header
 * across a span of columns and writes one figure per column. Static helpers locate columns by
 * their PositionsTableColumns tag and draw text and bottom/right borders from a shared
 * DrawingOptions bundle.
 */
using DevExpress.Utils.Drawing;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.Grid.Drawing;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using DevExpress.XtraGrid.Views.Layout.Drawing;
using DevExpress.XtraGrid.Views.Layout.ViewInfo;
using System.Drawing;
using EvtaTro.Tools.RiskManager.View.Data;

namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls
{
    public class GridWithTotalsPainter : GridPainter
    {
        public GridWithTotalsPainter(DevExpress.XtraGrid.Views.Grid.GridView v)
            : base(v)
        {
        }

        /// <summary>
        /// Handles from TopRowIndex up to TopRowIndex + TotalsCount - 1 are total rows. For
        /// example, with TopRowIndex 5 and TotalsCount 2, handles 5 and 6 draw Totals[0] and
        /// Totals[1], and handle 7 is drawn normally.
        /// </summary>
        protected override void DrawRegularRow(GridViewDrawArgs e, GridDataRowInfo ri)
        {
            var view = (GridWithTotalsView)e.ViewInfo.View;
            int index = ri.RowHandle;
            if (index >= view.TotalsCount + view.TopRowIndex)
            {
                base.DrawRegularRow(e, ri);
            }
            else
            {
                index = ri.RowHandle - view.TopRowIndex;
                ri.Lines.Clear();
                Brush b = ri.ViewInfo.PaintAppearance.HeaderPanel.GetBackBrush(e.Cache);
                e.Cache.FillRectangle(b, ri.Bounds);
                var summaryData = view.Totals[index];
                var options = GetDefaultDrawingOptions(e, ri);
                options.ForeBrush = e.Cache.GetSolidBrush(summaryData.HeaderColor);
                options.StringFormat = GetNearStringFormat();
                DrawMultipleCellContents(PositionsTableColumns.Header, PositionsTableColumns.Expiration, string.Format("  {0}", summaryData.Header), options);

                // Fresh options bring back the right-aligned format and the row's normal text
                // brush after the header changed them.
                options = GetDefaultDrawingOptions(e, ri);
                DrawCellContents(PositionsTableColumns.NetQty, summaryData.QtyText, options);
                // Empty text is drawn so these cells still get their border lines.
                DrawCellContents(PositionsTableColumns.Last, string.Empty, options);
                DrawCellContents(PositionsTableColumns.TheoValue, string.Empty, options);
                DrawCellContents(PositionsTableColumns.Delta, summaryData.DeltaText, options);
                DrawCellContents(PositionsTableColumns.Gamma, summaryData.GammaText, options);
                DrawCellContents(PositionsTableColumns.Theta, summaryData.ThetaText, options);
                DrawCellContents(PositionsTableColumns.Vega, summaryData.VegaText, options);
                DrawCellContents(PositionsTableColumns.PremiumPaid, summaryData.PremiumText, options);
                DrawCellContents(PositionsTableColumns.IntrVal, summaryData.IntrinsicText, options);
                DrawCellContents(PositionsTableColumns.PL, summaryData.PLText, options);
            }
        }

        /// <summary>
        /// Builds a new StringFormat on each call. Callers change individual options per cell group
        /// without affecting other groups.
        /// </summary>
        private static DrawingOptions GetDefaultDrawingOptions(GridViewDrawArgs e, GridDataRowInfo ri)
        {
            return new DrawingOptions {
                BorderPen = ri.ViewInfo.PaintAppearance.HorzLine.GetBackPen(e.Cache),
                ForeBrush = ri.ViewInfo.PaintAppearance.Row.GetForeBrush(e.Cache),
                StringFormat = GetFarStringFormat(),
                Font = ri.Appearance.GetFont(),
                e = e, ri = ri };
        }

        /// <summary>
        /// Carries the draw args, row and drawing resources together so the static helpers need
        /// only one parameter.
        /// </summary>
        private class DrawingOptions
        {
            public Font Font { get; set; }
            public Pen BorderPen { get; set; }
            public Brush ForeBrush { get; set; }
            public StringFormat StringFormat { get; set; }
            public GridViewDrawArgs e { get; set; }
            public GridDataRowInfo ri { get; set; }
        }

        private static void DrawCellContents(PositionsTableColumns col, string cellText, DrawingOptions options)
        {
            var column = GetGridColumn(options.ri.ViewInfo.View, col);
            var cell = options.ri.Cells[column];
            // A column with no cell in this row is skipped, so nothing is drawn for it.
            if (cell == null)
            {
                return;
            }

            Rectangle cellBounds = cell.Bounds;
            
            options.e.Cache.DrawString(cellText, options.Font, options.ForeBrush, GetCellTextBounds(cellBounds), options.StringFormat);
            DrawCellBorder(cellBounds, options);
        }

        /// <summary>
        /// Only the bottom and right edges are drawn. Each cell's left edge comes from its
        /// neighbour's right edge.
        /// </summary>
        private static void DrawCellBorder(Rectangle cellRect, DrawingOptions options)
        {
            options.e.Cache.Graphics.DrawLine(options.BorderPen, cellRect.Left, cellRect.Bottom, cellRect.Right, cellRect.Bottom);
            options.e.Cache.Graphics.DrawLine(options.BorderPen, cellRect.Right, cellRect.Top, cellRect.Right, cellRect.Bottom);
        }

        private static void DrawMultipleCellContents(PositionsTableColumns first, PositionsTableColumns last, string text, DrawingOptions options)
        {
            var firstColumn = GetGridColumn(options.ri.ViewInfo.View, first);
            var lastColumn = GetGridColumn(options.ri.ViewInfo.View, last);

            var cellBounds = GetMultipleCellBounds(options.ri, firstColumn, lastColumn);

            options.e.Cache.DrawString(text, options.Font, options.ForeBrush, GetCellTextBounds(cellBounds), options.StringFormat);
            DrawCellBorder(cellBounds, options);
        }

        /// <summary>
        /// Matches on the enum value stored in each column's Tag and returns the first match, or
        /// null when no column matches.
        /// </summary>
        private static DevExpress.XtraGrid.Columns.GridColumn GetGridColumn(DevExpress.XtraGrid.Views.Base.ColumnView grid, PositionsTableColumns positionsTableColumn)
        {
            foreach (DevExpress.XtraGrid.Columns.GridColumn column in grid.Columns)
            {
                if ((PositionsTableColumns)column.Tag == positionsTableColumn)
                {
                    return column;
                }
            }

            return null;
        }

        private static StringFormat GetFarStringFormat()
        {
            return new StringFormat(StringFormat.GenericDefault)
            {
                Alignment = StringAlignment.Far,
                LineAlignment = StringAlignment.Center
            };
        }

        private static StringFormat GetNearStringFormat()
        {
            return new StringFormat(StringFormat.GenericDefault)
            {
                Alignment = StringAlignment.Near,
                LineAlignment = StringAlignment.Center
            };
        }

        /// <summary>
        /// Takes one pixel off the width so right-aligned text keeps off the right border line.
        /// </summary>
        private static Rectangle GetCellTextBounds(Rectangle cellBounds)
        {
            return new Rectangle(cellBounds.X, cellBounds.Y, cellBounds.Width - 1, cellBounds.Height);
        }

        /// <summary>
        /// Returns one rectangle from the first column's left edge to the last column's right edge,
        /// using the first cell's height. For example, a first cell at X 0 and a last cell ending
        /// at 300 give width 300. A column with no cell falls back to the row's first or last cell.
        /// </summary>
        private static Rectangle GetMultipleCellBounds(GridDataRowInfo ri, DevExpress.XtraGrid.Columns.GridColumn gridColumnFirst, DevExpress.XtraGrid.Columns.GridColumn gridColumnLast)
        {
            if (ri.Cells.Count == 0)
                return Rectangle.Empty;

            var firstCell = ri.Cells[gridColumnFirst] ?? ri.Cells[0];
            var lastCell = ri.Cells[gridColumnLast] ?? ri.Cells[ri.Cells.Count - 1];

            return new Rectangle(firstCell.Bounds.X, firstCell.Bounds.Y, lastCell.Bounds.Right - firstCell.Bounds.X, firstCell.Bounds.Height);
        }

    }
}
