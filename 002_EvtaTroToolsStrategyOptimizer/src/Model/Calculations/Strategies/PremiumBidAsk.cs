/*
 * Holds one quote's strike with its bid and ask premiums, storing NaN for a side whose price
 * status is not Good.
 */
using FxBPricesInterfaces;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
    public struct PremiumBidAsk
    {
        /// <summary>
        /// Both premiums start as NaN and each is overwritten only when that side's status is Good,
        /// so a missing side reads as NaN rather than zero.
        /// </summary>
        public PremiumBidAsk(IOptionQuote quote)
            : this(quote.StrikePrice, double.NaN, double.NaN)
        {
            if (quote.Status(PriceValueTypes.Bid) == PriceDataStatus.Good)
            {
                PremiumBid = quote.PriceData(PriceValueTypes.Bid);
            }
            if (quote.Status(PriceValueTypes.Ask) == PriceDataStatus.Good)
            {
                PremiumAsk = quote.PriceData(PriceValueTypes.Ask);
            }
        }

        private PremiumBidAsk(double strike, double bid, double ask)
            : this()
        {
            Strike = strike;
            PremiumBid = bid;
            PremiumAsk = ask;
        }
        /// <summary>
        /// All three fields are zero, so default(PremiumBidAsk) has the same values.
        /// </summary>
        public static readonly PremiumBidAsk Zero = new PremiumBidAsk(0, 0, 0);

        public double Strike { get; private set; }
        public double PremiumBid { get; private set; }
        public double PremiumAsk { get; private set; }
    }
}
