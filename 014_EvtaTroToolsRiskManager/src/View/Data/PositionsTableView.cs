/*
 * Groups a positions table with up to three optional summary rows: actual, combined and simulated.
 * Resize and ClearRows act on the table and on whichever summaries exist, but only the actual
 * total's header count follows the row count.
 */
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public class PositionsTableView
    {
        public PositionsTableSummaryRowView ActualTotal { get; set; }

        public PositionsTableSummaryRowView CombinedTotal { get; set; }

        public PositionsTableSummaryRowView SimulatedTotal { get; set; }

        public PositionsTable TableData { get; set; }

        public int TotalsCount
        {
            get
            {
                var total = 0;
                if (ActualTotal != null) { total++; }
                if (CombinedTotal != null) { total++; }
                if (SimulatedTotal != null) { total++; }
                return total;
            }
        }

        /// <summary>
        /// TableData must be set before this is called. Only ActualTotal gets the new count, so its
        /// header reads, for example, "(12)" after Resize(12).
        /// </summary>
        internal void Resize(int length)
        {
            TableData.Resize(length);
            if (ActualTotal != null)
            {
                ActualTotal.Count = length;
            }
        }

        /// <summary>
        /// Clears the data in place, keeping the row objects and summary views; a summary that
        /// exists must have RowData set.
        /// </summary>
        internal void ClearRows()
        {
            ClearSummaryRowView(ActualTotal);
            ClearSummaryRowView(CombinedTotal);
            ClearSummaryRowView(SimulatedTotal);
            foreach (var row in TableData.Rows) { row.Clear(); }
        }

        private void ClearSummaryRowView(PositionsTableSummaryRowView summary)
        {
            // Missing summaries are skipped, so a view without some totals can still be cleared.
            if (summary == null) { return; }
            summary.RowData.Clear();
        }
    }
}
