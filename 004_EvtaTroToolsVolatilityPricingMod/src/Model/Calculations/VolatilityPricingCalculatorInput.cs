using System;
using EvtaTro.Tools.VolatilityPricingModel.Model.Data;
using EvtaTro.Tools.Common.UI.Data;
using FxBPrices;
using EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data;

namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations
{
    /// <summary>
    /// Request data for the calculator. Calculate reads only Symbol, Tenor, Underlying, Bid and
    /// Ask, while the other methods also use the settings, the minimum spread and ModelItems.
    /// </summary>
    public class VolatilityPricingCalculatorInput
    {
        /// <summary>
        /// Gets the symbol.
        /// </summary>
        /// <value>The symbol.</value>
        public String Symbol { get; set; }

        /// <summary>
        /// Returns the tenor string.
        /// </summary>
        /// <value>The tenor.</value>
        public string Tenor{ get; set; }

        /// <summary>
        /// Gets or sets the underlying.
        /// </summary>
        /// <value>The underlying.</value>
        public double Underlying { get; set; }

        /// <summary>
        /// Gets or sets the bid.
        /// </summary>
        /// <value>The bid.</value>
        public double Bid { get; set; }

        /// <summary>
        /// Gets or sets the ask.
        /// </summary>
        /// <value>The ask.</value>
        public double Ask { get; set; }

        /// <summary>
        /// Gets or sets the strikes.
        /// </summary>
        /// <value>The strikes.</value>
        public double[][] Strikes { get; set; }

        /// <summary>
        /// Gets or sets the current settings.
        /// </summary>
        /// <value>The current settings.</value>
        public Settings CurrentSettings { get; set; }

        /// <summary>
        /// Gets or sets the modified settings.
        /// </summary>
        /// <value>The modified settings.</value>
        public Settings ModifiedSettings { get; set; }

        /// <summary>
        /// Gets or sets the model items.
        /// </summary>
        /// <value>The model items.</value>
        public ModelItemData[] ModelItems { get; set; }

        public double DaysToExpire { get; set; }

        public DateTime OptionDateTime { get; set; }

        /// <summary>
        /// Gets or sets the minimum spread.
        /// </summary>
        /// <value>The minimum spread.</value>
        public double MinimumSpread { get; set; }

        /// <summary>
        /// When true, CalculatePremiums takes model item values from the current table instead of
        /// the modified one.
        /// </summary>
        public bool UseCurrentPremiumValuesForModel { get; set; }
    }
}
