/*
 * Represents one strike row of an option chain. It gives the call and put price pairs and quotes,
 * and whether each side's bid and ask are tradeable.
 */
using FxBPricesInterfaces;
using BridgeTraderInterfaces;

namespace Models
{
    public interface IOptionChainItem
    {
        IPricePair PricePair(BridgeTraderOptionType side);
        double Strike { get; }
        int DecimalPlaces { get; }
        IPricePair Call { get; }
        IPricePair Put { get; }
        bool IsCallsBidAskTradeable { get; }
        bool IsPutsBidAskTradeable { get; }
        IOptionQuote CallQuote { get; }
        IOptionQuote PutQuote { get; }
    }
}
