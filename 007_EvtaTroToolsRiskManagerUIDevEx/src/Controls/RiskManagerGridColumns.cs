/*
 * Holds references to fifteen DevExpress grid columns as settable properties, so code can pass one
 * object instead of each column separately. Nothing here creates or checks a column, so each
 * property stays null until a caller assigns it.
 */
using DevExpress.XtraGrid.Columns;

namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls
{
    public class RiskManagerGridColumns
    {
        /// <summary>
        /// The explicit base() call only chains to the parameterless object constructor and adds no
        /// setup.
        /// </summary>
        public RiskManagerGridColumns() : base() { }

        public GridColumn GridColumnSymbol { get; set; }
        public GridColumn GridColumnTenor { get; set; }
        public GridColumn GridColumnBS { get; set; }
        public GridColumn GridColumnType { get; set; }
        public GridColumn GridColumnStrike { get; set; }
        public GridColumn GridColumnQty { get; set; }
        public GridColumn GridColumnFilled { get; set; }
        public GridColumn GridColumnOffset { get; set; }
        public GridColumn GridColumnDelta { get; set; }
        public GridColumn GridColumnGamma { get; set; }
        public GridColumn GridColumnTheta { get; set; }
        public GridColumn GridColumnVega { get; set; }
        public GridColumn GridColumnPremium { get; set; }
        public GridColumn GridColumnIntrinsic { get; set; }
        public GridColumn GridColumnPL { get; set; }

    }
}
