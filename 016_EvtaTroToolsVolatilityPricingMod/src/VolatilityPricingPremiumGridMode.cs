/*
 * Defines three grid modes, one for a premium tab and two for a change tab.
 */
namespace EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls
{

    public enum VolatilityPricingPremiumGridMode
    {
        PremiumTabCurrentAndModified,
        ChangeTabCurrent,
        ChangeTabModified
    }
}
