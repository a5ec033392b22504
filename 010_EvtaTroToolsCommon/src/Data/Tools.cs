/*
 * Lists the tools the application offers, numbered from zero in order.
 */
namespace EvtaTro.Tools.Common.Data
{
    /// <summary>
    /// Application supported tools.
    /// </summary>
    public enum Tools
    {
        OptionCalculator,
        VolatilityPricingModel,
        MarginCalculator,
        RiskManager,
        StrategyOptimizer,
    }
}
