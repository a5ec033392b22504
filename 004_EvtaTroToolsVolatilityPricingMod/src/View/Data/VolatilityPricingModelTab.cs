/*
 * Identifies the view's tabs; Undefined is zero, so a default value names no tab.
 */
namespace EvtaTro.Tools.VolatilityPricingModel.View.Data
{

    public enum VolatilityPricingModelTab
    {
        Undefined = 0,

        Premium,
        Change,
        Skew,
        PremiumChart20,
        PremiumChart80,
        Model,
        Settings
    };

}
