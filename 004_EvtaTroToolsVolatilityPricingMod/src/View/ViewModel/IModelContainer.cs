/*
 * Gives a model item view model read access to shared pricing inputs, display formats, the mode
 * and both premium tables, plus two callbacks for reporting edits back.
 */
using EvtaTro.Tools.Common.UI.Controls.Settings;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data;
using EvtaTro.Tools.VolatilityPricingModel.Model.Data;

namespace EvtaTro.Tools.VolatilityPricingModel.View.ViewModel
{

    public interface IModelContainer
    {
        #region Properties

        double Underlying { get; }
        double DaysToExpire { get; }

        SettingsViewModel ModifiedSettings { get; }

        DoubleFormat DoubleFormat { get; }
        DoubleFormat StrikeFormat { get; }

        VolatilityPricingModelMode ModelMode { get; }
        PremiumTable CurrentPremiumTable { get; }
        PremiumTable ModifiedPremiumTable { get; }

        #endregion

        #region Methods

        /// <summary>
        /// Both callbacks pass the item itself, so the container can tell which item changed.
        /// </summary>
        void OnModelItemValueChanged(ModelItemViewModel modelItem, double value);
        void OnModelItemStrikeChanged(ModelItemViewModel modelItem, StrikeData strike);

        #endregion
    }

}
