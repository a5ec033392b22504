/*
 * Selects whether the model works on volatility, calls or puts.
 */
namespace EvtaTro.Tools.VolatilityPricingModel.Model.Data
{

    public enum VolatilityPricingModelMode
    {
        Undefined = 0,
        Volatility,
        Calls,
        Puts
    }

}
