/*
 * Loads the open positions of the base account through the trader service and publishes them as
 * the container's full actual list. Broker rows with a nonzero order number are converted by
 * CreatePosition and loaded into the service's actual positions. They are then read back through
 * PositionsArrayEnumerator. With no base account, no new load happens, but whatever the service
 * already holds is still read back.
 */
using System.Collections;
using System.Linq;
using BridgeTraderInterfaces;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.RiskManager.Model.Data;

namespace EvtaTro.Tools.RiskManager.Model.Calculations.Utils
{
    /// <summary>
    /// Reads the open positions of the chosen account into the service's actual positions, and from
    /// there into the full actual list of the positions container.
    /// </summary>
    public class PositionsReader
    {
        private readonly IRiskManagerInfoProvider m_Info;
        private readonly IEvtaTroTraderService m_Service;

        public PositionsReader(IRiskManagerInfoProvider info, IEvtaTroTraderService service, ILanguageService languageService)
        {
            m_Info = info;
            m_Service = service;
        }

        public int NumberOfPositions { get; private set; }

        public void ReadPositions()
        {
            var account = m_Info.BaseAccount;
            if (account != null)
            {
                // A null open-positions list is treated as empty, and rows with order number 0 are
                // dropped before conversion.
                m_Service.ActualPositions.Load((account.OpenPositions() ?? new ArrayList()).Cast<IBTOpenPosition>().Where(p => p.OrderNumber != 0).Select(CreatePosition).ToArray());
            }
            // When the store is not ready, an empty array is published, so the container's full
            // actual list is emptied.
            var positions = m_Service.ActualPositions.Ready ? new PositionsArrayEnumerator(m_Service).ToArray() : new Position[0];
            m_Info.Positions.InitializeAllActual(positions);
            // Counts the positions published, not the rows loaded.
            NumberOfPositions = positions.Length;
        }

        private Position CreatePosition(IBTOpenPosition open)
        {
            long customer;
            // An account number that does not parse leaves customer at 0, so such rows show only
            // when no real customer is selected.
            long.TryParse(open.AccountNumber, out customer);
            // Rows carry the product's long name; the risk manager goes by the short symbol.
            var symbol = m_Service.GetCompanySymbols().FirstOrDefault(s => s.LongSymbol == open.Product)?.ShortSymbol ?? open.Product;
            // The symbol's single decimal count is used for both price and strike below.
            var decimals = m_Service.GetDecimalPlaces(symbol);
            // PosType checks call, then put, then forward, and anything else is CASH. A missing
            // requested price becomes 0, and order types other than limit or stop leave both flags
            // false.
            return new Position
            {
                OrderNumber = open.OrderNumber,
                OrderDate = open.OrderDate,
                CustomerNumber = customer,
                Product = open.Product,
                Symbol = symbol,
                Expiry = open.ExpirationDate,
                BuySell = open.isBuy ? "BUY" : "SELL",
                PosType = open.isCall ? "CALL" : open.isPut ? "PUT" : open.isForward ? "FORWARD" : "CASH",
                Qty = open.Quantity,
                Strike = open.Strike,
                FilledPrice = open.Filled,
                TotalFees = open.Fees,
                TotalCost = open.Cost,
                ContractSize = open.ContractSize,
                OpeningExchRate = open.OpenExchangeRate,
                Offset = open.Offset,
                Pending = open.isPending,
                OrderPrice = open.RequestedPrice ?? 0,
                Limit = open.OrderType == BridgeTraderOrderType.Limit,
                Stop = open.OrderType == BridgeTraderOrderType.Stop,
                SymbolPriceDecimalPlaces = decimals,
                SymbolStrikeDecimalPlaces = decimals,
                BTOpenPosition = open
            };
        }
    }
}
