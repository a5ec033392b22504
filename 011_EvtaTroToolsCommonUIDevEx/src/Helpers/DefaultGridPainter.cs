/*
 * Bolds every cell of any row whose index is in MarkedRows, whatever the column, and colours no
 * cells.
 */
using System.Drawing;
using System.Linq;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    public class DefaultGridPainter : IGridPainter
    {
        private int[] m_MarkedRows = new int[0];

        public virtual bool ShouldCellBeBold(GridColumn column, int row)
        {
            return m_MarkedRows.Contains(row);
        }

        public virtual bool ShouldCellBeColored(GridColumn column, int row)
        {
            return false;
        }

        public virtual Color CellColor { get; set; }

        /// <summary>
        /// Starts as an empty array, so the bold check works before any rows are marked. Only
        /// subclasses can read the list.
        /// </summary>
        public int[] MarkedRows
        {
            protected get { return m_MarkedRows; }
            set { m_MarkedRows = value; }
        }
    }
}
