/*
 * Pairs arrays of current and modified premium series for one chart.
 */
namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data
{

    public class PremiumChart
    {
        #region Properties

        public PremiumSeries[] CurrentSeries { get; set; }
        public PremiumSeries[] ModifiedSeries { get; set; }

        #endregion
    }

}
