/*
 * Pairs current and modified regression series with a separate array of points placed at strikes.
 */
namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data
{

    public class RegressionChart
    {
        #region Properties

        public RegressionSeries CurrentSeries { get; set; }
        public RegressionSeries ModifiedSeries { get; set; }

        public RegressionSeriesPoint[] StrikePoints { get; set; }

        #endregion
    }

}
