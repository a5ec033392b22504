/*
 * Adapts a company prices object to IPricesService. Each getter reads its value from the object's
 * Prices data by a PriceValueTypes key every time it is called; nothing besides the object is
 * stored here.
 */
using FxBPricesInterfaces;

namespace EvtaTro.Tools.Common.Services.FxPrices
{
    internal class PricesService : IPricesService
    {
        private readonly ICompanyPrices m_Prices;

        public PricesService(ICompanyPrices prices)
        {
            m_Prices = prices;
        }

        public double GetLast()
        {
            return m_Prices.Prices.get_PriceData(PriceValueTypes.Last);
        }

        public double GetBid()
        {
            return m_Prices.Prices.get_PriceData(PriceValueTypes.Bid);
        }

        public double GetAsk()
        {
            return m_Prices.Prices.get_PriceData(PriceValueTypes.Ask);
        }
    }
}
