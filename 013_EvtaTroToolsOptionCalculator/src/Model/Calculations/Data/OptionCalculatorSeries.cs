/*
 * Series type whose points are OptionCalculatorSeriesPoint, adding no members of its own.
 */
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.OptionCalculator.Model.Calculations.Data
{
    public class OptionCalculatorSeries : ChartSeries<OptionCalculatorSeriesPoint>
    {
    }
}
