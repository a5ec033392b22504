/*
 * A chart series made of RegressionSeriesPoint values.
 */
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data
{
    public class RegressionSeries : ChartSeries<RegressionSeriesPoint>
    {
    }

}
