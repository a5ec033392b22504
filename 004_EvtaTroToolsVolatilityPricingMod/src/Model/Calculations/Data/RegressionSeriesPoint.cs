/*
 * A chart point with strike as x and volatility times 100 as y; the Y setter scales the same way,
 * so 0.2 becomes 20.
 */
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data
{
    public class RegressionSeriesPoint : ChartSeriesPoint
    {
        #region Constructors

        public RegressionSeriesPoint(double strike, double volatility)
            : base(strike, volatility * 100.0)
        {
        }

        #endregion

        public override double Y { set { base.Y = value * 100.0d; } }
    }

}
