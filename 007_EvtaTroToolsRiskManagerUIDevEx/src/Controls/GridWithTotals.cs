/*
 * Keeps summary rows at the top of the positions grid by placing placeholder rows ahead of the
 * real data. PrepareDataSourceRows builds that data array, and the grid creates GridWithTotalsView
 * by default through its registrator. The view blocks editing on the placeholder rows and keeps
 * them ahead of data rows when sorting. It also converts a focused grid handle into a data-row
 * index by subtracting TotalsCount. TotalsCount counts the non-null totals, so the placeholder
 * count in the data source and the number of totals set on the view must agree.
 */
using System;
using DevExpress.Data;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Registrator;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;
using EvtaTro.Tools.RiskManager.View.Data;
using System.ComponentModel;
using System.Drawing;

namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls
{
    public class GridWithTotals : GridControl
    {
        protected override void RegisterAvailableViewsCore(InfoCollection collection)
        {
            base.RegisterAvailableViewsCore(collection);
            // Registering the registrator lets CreateView below resolve
            // GridWithTotalsView.TypeName.
            collection.Add(new GridWithTotalsViewInfoRegistrator());
        }
        protected override BaseView CreateDefaultView()
        {
            return CreateView(GridWithTotalsView.TypeName);
        }

        public static PositionsTableRow[] PrepareDataSourceRows(PositionsTableView view)
        {
            // For example, 5 data rows and 2 totals give an array of 7: slots 0 and 1 hold one
            // shared placeholder row, and slots 2 to 6 hold the data rows in order.
            var newUpdatedViewRows = new PositionsTableRow[view.TableData.Rows.Length + view.TotalsCount];
            Array.Copy(view.TableData.Rows, 0, newUpdatedViewRows, view.TotalsCount, view.TableData.Rows.Length);
            // A single placeholder instance fills every totals slot.
            var fakeRow = new PositionsTableRow(true);
            for (int i = 0; i < view.TotalsCount; i++)
                newUpdatedViewRows[i] = fakeRow;

            return newUpdatedViewRows;
        }
    }

    public class GridWithTotalsViewInfoRegistrator : GridInfoRegistrator
    {
        public override string ViewName
        {
            get { return GridWithTotalsView.TypeName; }
        }

        public override BaseView CreateView(GridControl grid)
        {
            return new GridWithTotalsView(grid);
        }

        public override BaseViewPainter CreatePainter(BaseView view)
        {
            return new GridWithTotalsPainter((GridView)view);
        }
    }

    public class GridWithTotalsView : GridView
    {
        public GridWithTotalsView()
            : this(null)
        {
        }

        public const string TypeName = "GridWithTotalsView";

        public GridWithTotalsView(GridControl gc)
            : base(gc)
        {
            ShowingEditor += gridView_ShowingEditor;
            TopRowChanged += gridView_TopRowChanged;
            StartSorting += gridView_StartSorting;
            CustomColumnSort += gridView_CustomColumnSort;
        }

        protected override string ViewName
        {
            get { return TypeName; }
        }

        public PositionsTableSummaryRowView TotalActual { get; set; }
        public PositionsTableSummaryRowView TotalCombined { get; set; }
        public PositionsTableSummaryRowView TotalSimulated { get; set; }

        public Color TotalsBackColor { get; set; }
        public RiskManagerGridColumns GridColumns { get; set; }

        /// <summary>
        /// Ranges from 0 to 3, counting only the totals that are set.
        /// </summary>
        public int TotalsCount
        {
            get
            {
                var totalsCount = 0;
                if (TotalActual != null) totalsCount++;
                if (TotalCombined != null) totalsCount++;
                if (TotalSimulated != null) totalsCount++;
                return totalsCount;
            }
        }

        /// <summary>
        /// Lists the non-null totals in the fixed order Actual, Combined, Simulated, so its length
        /// always equals TotalsCount.
        /// </summary>
        public PositionsTableSummaryRowView[] Totals
        {
            get
            {
                var result = new System.Collections.Generic.List<PositionsTableSummaryRowView>();
                if (TotalActual != null) 
                    result.Add(TotalActual);
                if (TotalCombined != null)
                    result.Add(TotalCombined);
                if (TotalSimulated != null)
                    result.Add(TotalSimulated);
                return result.ToArray();
            }
        }
        /// <summary>
        /// For example, FocusedRowHandle 3 with 2 totals gives data row 1; a focused placeholder
        /// row gives a negative index.
        /// </summary>
        public int ActualFocusedRowIndex { get { return FocusedRowHandle - TotalsCount; } }

        private static void gridView_CustomColumnSort(object sender, CustomColumnSortEventArgs e)
        {
            var row1 = (PositionsTableRow)e.RowObject1;
            var row2 = (PositionsTableRow)e.RowObject2;

            // If neither row is a placeholder, Handled stays false and the grid compares the
            // values itself.
            if (!row1.IsFakeRow && !row2.IsFakeRow)
                return;

            e.Handled = true;
            if (row1.IsFakeRow)
            {
                // The sign depends on SortOrder so that placeholder rows are ordered the same way
                // against data rows in either direction.
                if (e.SortOrder == ColumnSortOrder.Ascending)
                    e.Result = -1;
                if (e.SortOrder == ColumnSortOrder.Descending)
                    e.Result = 1;
                return;
            }
            if (row2.IsFakeRow)
            {
                if (e.SortOrder == ColumnSortOrder.Ascending)
                    e.Result = 1;
                if (e.SortOrder == ColumnSortOrder.Descending)
                    e.Result = -1;
            }
        }

        private void gridView_StartSorting(object sender, EventArgs e)
        {
            // CustomColumnSort is raised only for columns whose SortMode is Custom, so every
            // sorted column is switched before the sort runs.
            foreach (var column in SortedColumns)
                ((GridColumn)column).SortMode = ColumnSortMode.Custom;
        }

        private void gridView_ShowingEditor(object sender, CancelEventArgs e)
        {
            // Handles 0 to TotalsCount - 1 are the placeholder rows.
            if (FocusedRowHandle < TotalsCount)
                e.Cancel = true;
        }

        private void gridView_TopRowChanged(object sender, EventArgs e)
        {
            var view = sender as GridView;
            if (view == null) 
                return;

            // The loop is inclusive, so it refreshes TotalsCount + 1 rows: with TopRowIndex 10 and
            // 2 totals, rows 10, 11 and 12 are repainted.
            for (var i = view.TopRowIndex; i <= view.TopRowIndex + TotalsCount; i++)
                view.RefreshRow(i);
        }

    }
}
