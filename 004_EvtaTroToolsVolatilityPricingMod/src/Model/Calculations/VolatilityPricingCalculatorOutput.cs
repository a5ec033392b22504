using System;
using EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data;
using EvtaTro.Tools.VolatilityPricingModel.Model.Data;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations
{
    /// <summary>
    /// Result of a calculation; each method fills only its own subset of members and leaves the
    /// rest at default.
    /// </summary>
    public class VolatilityPricingCalculatorOutput
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="VolatilityPricingCalculatorOutput"/> class.
        /// </summary>
        public VolatilityPricingCalculatorOutput()
        {
            // Always five model items, matching the five regression points and the five-row
            // matrices in CalculateModel.
            ModelItems = new ModelItemData[5];
            for (int i = 0; i < 5; i++)
                ModelItems[i] = new ModelItemData();
        }

        /// <summary>
        /// Gets or sets the volatility pricing model mode.
        /// </summary>
        /// <value>The volatility pricing model mode.</value>
        public VolatilityPricingModelMode VolatilityPricingModelMode { get; set; }

        /// <value>The days to expire.</value>
        public double DaysToExpire { get; set; }

        public DateTime OptionDateTime { get; set; }

        public double Last { get; set; }

        /// <summary>
        /// Gets or sets the minimum spread.
        /// </summary>
        /// <value>The minimum spread.</value>
        public double MinimumSpread { get; set; }

        /// <summary>
        /// Gets or sets the selected strikes.
        /// </summary>
        /// <value>The selected strikes.</value>
        public double[] SelectedStrikes { get; set; }

        /// <summary>
        /// Gets or sets the strike increment original.
        /// </summary>
        /// <value>The strike increment original.</value>
        public double StrikeIncrementOriginal { get; set; }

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
        /// Gets or sets the current premium table.
        /// </summary>
        /// <value>The current premium table.</value>
        public PremiumTable CurrentPremiumTable { get; set; }

        /// <summary>
        /// Gets or sets the modified premium table.
        /// </summary>
        /// <value>The modified premium table.</value>
        public PremiumTable ModifiedPremiumTable { get; set; }

        /// <summary>
        /// Gets or sets the skew chart.
        /// </summary>
        /// <value>The skew chart.</value>
        public SkewChart SkewChart { get; set; }

        /// <summary>
        /// Gets or sets the premium chart20.
        /// </summary>
        /// <value>The premium chart20.</value>
        public PremiumChart PremiumChart20 { get; set; }

        /// <summary>
        /// Gets or sets the premium chart80.
        /// </summary>
        /// <value>The premium chart80.</value>
        public PremiumChart PremiumChart80 { get; set; }

        /// <summary>
        /// Gets or sets the regression chart.
        /// </summary>
        /// <value>The regression chart.</value>
        public RegressionChart RegressionChart { get; set; }

        /// <summary>
        /// Gets or sets the model items.
        /// </summary>
        /// <value>The model items.</value>
        public ModelItemData[] ModelItems { get; set; }
    }
}
