namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data
{

    public class PremiumTableRow
    {
        #region Fields

        /// <summary>
        /// A new row with every value at zero, so the change columns written into one row reach no other.
        /// </summary>
        internal static PremiumTableRow AllZerosRow => new PremiumTableRow();

        #endregion

        #region Properties

        public double Strike { get; set; }

        public double Volatility { get; set; }
        public double VolatilityMidpoint { get; set; }
        public double VolatilityChange { get; set; }

        public double CallsBid { get; set; }
        public double CallsAsk { get; set; }
        public double CallsMid { get; set; }
        public double CallsChange { get; set; }

        public double PutsBid { get; set; }
        public double PutsAsk { get; set; }
        public double PutsMid { get; set; }
        public double PutsChange { get; set; }

        #endregion
    }

}
