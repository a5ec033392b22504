/*
 * A chart point for premiums that passes x and y unchanged to the base; the parameterless
 * constructor starts at (0, 0).
 */
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data
{

    public class PremiumSeriesPoint : ChartSeriesPoint
    {
        #region Constructors

        public PremiumSeriesPoint()
            : base(0.0, 0.0)
        {
        }

        public PremiumSeriesPoint(double x, double y)
            : base(x, y)
        {
        }

        #endregion
    }

}
