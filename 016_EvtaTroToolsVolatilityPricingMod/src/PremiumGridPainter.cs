/*
 * Decides per-cell styling for a premium grid by overriding the base painter's bold and coloring
 * hooks. A cell is bold when its row is in MarkedRows or it sits in one of the three change
 * columns. A cell is colored only when its row is marked and it is not the strike column. The
 * column properties are compared with == against the column being painted, so they need to hold
 * the grid's own column objects.
 */
using System.Linq;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using DevExpress.XtraGrid.Columns;
using System.Drawing;

namespace EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls
{
    public class PremiumGridPainter : DefaultGridPainter
    {
        private Color m_Color;

        public GridColumn ColCallsChange
            {
            get;
            set;
            }

        public GridColumn ColPutsChange
            {
            get;
            set;
            }

        public GridColumn ColVolChange
            {
            get;
            set;
            }

        public GridColumn ColStrike
            {
            get;
            set;
            }

        public override bool ShouldCellBeBold(GridColumn column, int row)
            {
            if (MarkedRows.Contains(row))
                {
                return true;
                }

            // The change columns are bold on every row, whether or not the row is marked.
            if (column == ColCallsChange || column == ColPutsChange || column == ColVolChange)
                {
                return true;
                }

            return false;
            }

        public override bool ShouldCellBeColored(GridColumn column, int row)
            {
            // The strike check runs before the marked-row check, so the strike cell stays
            // uncolored even on a marked row.
            if (column == ColStrike)
                {
                return false;
                }

            if (MarkedRows.Contains(row))
                {
                return true;
                }

            return false;
            }

        /// <summary>
        /// Stores and returns the color with no other logic; until it is set it returns
        /// default(Color), which is Color.Empty.
        /// </summary>
        public override Color CellColor
            {
            get
                {
                return m_Color;
                }
            set
                {
                m_Color = value;
                }
            }
        }
    }
