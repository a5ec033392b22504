/*
 * A chart series made of SkewSeriesPoint values.
 */
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data
{
    public class SkewSeries : ChartSeries<SkewSeriesPoint>
    {
    }

}
