/*
 * Returns fixed prices for any symbol: a last of 1.4982, and a bid and ask of 0.
 */
namespace EvtaTro.Tools.Common.Services.FxPrices
{
    internal class PricesMockService : IPricesService
    {
        private readonly string m_Symbol;

        public PricesMockService(string symbol)
        {
            m_Symbol = symbol;
        }

        public double GetLast()
        {
            return 1.4982;
        }

        public double GetBid()
        {
            return 0;
        }

        public double GetAsk()
        {
            return 0;
        }
    }
}
