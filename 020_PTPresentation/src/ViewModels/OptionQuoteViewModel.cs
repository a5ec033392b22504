/*
 * Places option orders from a chain row. The price is read from the row's price pair for the
 * chosen option side, taking the tick for the order side. A limit order carrying that price, the
 * inherited Amount, the option side and the row's strike is then built from the current Quote and
 * handed to FireTrade.
 */
using BridgeTraderInterfaces;
using Models;
using System.Windows.Threading;

namespace PTPresentation.ViewModels
{
    public class OptionQuoteViewModel: QuoteViewModel
    {
        /// <summary>
        /// Plain paging values with no change notification, and nothing in this class reads them.
        /// </summary>
        private int m_rowOffset;
        private uint m_visibleRows;

        public int RowOffset
        {
            get { return m_rowOffset; }
            set { m_rowOffset = value; }
        }
        public uint VisibleRows
        {
            get { return m_visibleRows; }
            set { m_visibleRows = value; }
        }

        public void Order(BridgeTraderOptionType optionSide, Models.Side orderSide, Models.IOptionChainItem chainItem)
        {
            double tick = chainItem.PricePair(optionSide).Tick(orderSide).Price;
            var order = OrderFactory.ToBuilder(Quote, orderSide, BridgeTraderOrderType.Limit)
                .Price(tick)
                .Amount(Amount)
                .OptionSide(optionSide)
                .Strike(chainItem.Strike)
                .Build();
            FireTrade(order);
        }
    }
}
