/*
 * Pairs a current and a modified skew series for one chart.
 */
namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data
{

    public class SkewChart
    {
        #region Properties

        public SkewSeries CurrentSeries { get; set; }
        public SkewSeries ModifiedSeries { get; set; }

        #endregion
    }

}
