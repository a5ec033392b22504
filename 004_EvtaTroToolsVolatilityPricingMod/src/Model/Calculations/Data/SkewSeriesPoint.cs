/*
 * A chart point with strike as x and volatility times 100 as y, so 0.35 plots as 35.
 */
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data
{
    public class SkewSeriesPoint : ChartSeriesPoint
    {
        #region Constructors

        public SkewSeriesPoint(double strike, double volatility)
            : base(strike,volatility * 100.0)
        {
        }

        #endregion
    }

}
