/*
 * Trade side, bounded by Min and Max, with upper-case aliases.
 */
namespace EvtaTro.Tools.Common.Data
{
    public enum BuySell
    {
        Min = -1,
        Buy = 0,
        Sell = 1,
        Max = 2,
        NULL = Min, BUY = Buy, SELL = Sell
    }
}
