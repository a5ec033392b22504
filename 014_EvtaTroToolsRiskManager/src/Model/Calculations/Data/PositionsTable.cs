/*
 * Supplies a do-nothing symbol filter, whose symbols are empty and whose flags are all false, and
 * a positions table that records which columns to sort on. SortOnColumn appends the column in call
 * order and returns the same table, so sort keys can be chained. Calling it twice with one column
 * adds that column twice.
 */
using System.Collections.Generic;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.RiskManager.Model.Data.Positions;
using EvtaTro.Tools.RiskManager.View.Data;

namespace EvtaTro.Tools.RiskManager.Model.Calculations.Data
{
    class NullSymbolFilter : ISymbolFilter
    {
        public string ShortSymbol
        {
            get { return string.Empty; }
        }

        public string LongSymbol
        {
            get { return string.Empty; }
        }

        public bool IsAllSymbol
        {
            get { return false; }
        }

        public bool IsSummarySymbol
        {
            get { return false; }
        }

        public bool IsForSummaryCalculation
        {
            get { return false; }
        }
    }

    public class PositionsTable : TableData<PositionsTableRow>
    {
        readonly IList<PositionsTableColumns> m_SortedColumns = new List<PositionsTableColumns>();

        public IList<PositionsTableColumns> SortedColumns
        {
            get { return m_SortedColumns; }
        }

        public PositionsTable SortOnColumn(PositionsTableColumns column)
        {
            m_SortedColumns.Add(column);
            return this;
        }
    }
}
