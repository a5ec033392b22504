/*
 * A bid and offer tick pair, with a side-based tick lookup and a volatility flag.
 */
namespace Models
{
    public interface IPricePair
    {
        PriceTick Bid { get; }
        PriceTick Offer { get; }
        PriceTick Tick(Side side);
        bool IsVol { get; }
    }
}
