/*
 * Order and quote sides; Straddle aliases Buy (2) and Strangle aliases Sell (3).
 */
namespace Models
{
    public enum Side : int
    {
        Bid, Offer, Buy, Sell, BuyStop, SellStop, Close, Unspecified,
        Straddle = Buy, Strangle = Sell
    }
}
