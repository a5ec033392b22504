/*
 * A chart series whose points are PremiumSeriesPoint values.
 */
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data
{

    public class PremiumSeries : ChartSeries<PremiumSeriesPoint>
    {
    }

}
