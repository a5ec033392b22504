/*
 * Computes the risk figures of the actual and simulated positions and raises events so the views
 * can show each row and its total. The public entry points CalculatePositions,
 * CalculatePositionsForPricing, CalculateSimulatedPosition and CalculateSummary all funnel into
 * the private CalculatePosition, which fills three sets of values on a Position; AddPositionValues
 * then sums them into a total Position. Prices, decimal places, contract sizes, exchange rates and
 * server time come from the trader service. Header date, volatility shift, modified settings and
 * the position arrays come from the info provider. Totals are zeroed before each summation, so
 * every pass rebuilds them from scratch.
 */
using System;
using System.Linq;
using BridgeTraderInterfaces;
using EvtaTro.ProTrader.Model.Interfaces;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.RiskManager.Model.Data;
using EvtaTro.Tools.RiskManager.Model.Data.Positions;
using FxBPrices;
using FxBPricesInterfaces;

namespace EvtaTro.Tools.RiskManager.Model.Calculations.Utils
{
    /// <summary>
    /// Values positions at an underlying and date: greeks per unit times the signed quantity, premium,
    /// intrinsic and P/L per unit times the signed quantity, contract size and opening exchange rate.
    /// The "today" set is valued at the server time; the platform set (pricing only) with the market's
    /// own settings while the main set then uses the modified settings.
    /// </summary>
    public class PositionsCalculator
    {
        private readonly IRiskManagerInfoProvider m_Info;
        private readonly PositionsFilterer m_Filterer;
        private readonly IEvtaTroTraderService m_Service;
        /// <summary>
        /// Set through the write-only IsPricingActive; while false, CalculatePositionsForPricing
        /// does nothing.
        /// </summary>
        private bool m_IsPricingActive;

        /// <summary>
        /// Raised once per valued row, for summaries as well as for the actual and simulated sets.
        /// </summary>
        public event EventHandler<PositionCalculatedEventArgs> PositionCalculated;
        public event EventHandler<TotalCalculatedEventArgs> TotalCalculated;
        /// <summary>
        /// Carries only the row count of a summary and is raised before that summary's rows.
        /// </summary>
        public event EventHandler<SummaryCalculatedEventArgs> SummaryCalculated;

        public PositionsCalculator(IRiskManagerInfoProvider info, PositionsFilterer filterer, IEvtaTroTraderService service, ILanguageService languageService)
        {
            m_Info = info;
            m_Filterer = filterer;
            m_Service = service;
        }

        public bool IsPricingActive
        {
            set { m_IsPricingActive = value; }
        }

        /// <summary>
        /// Sets the row's offset to the price it would trade at now (ask to buy, bid to sell), values
        /// it and raises the row and the simulated total.
        /// </summary>
        public void CalculateSimulatedPosition(int index, Position position)
        {
            // Only a position with a symbol and convertible buy/sell and type gets a new offset;
            // the rest is still valued and summed below.
            if (IsCalculable(position))
            {
                var buy = position.GetBuySellConverted() == BuySell.Buy;
                try
                {
                    if (position.IsOption())
                    {
                        var quote = OptionQuoteHelper.GetQuote(position.Strike, position.GetPosTypeConverted(), position.Symbol, position.Expiry, m_Service);
                        // A missing quote gives an offset of 0 rather than failing.
                        position.Offset = quote == null ? 0 : quote.PriceData(buy ? PriceValueTypes.Ask : PriceValueTypes.Bid);
                    }
                    else
                    {
                        var prices = m_Service.GetPricesService(position.Symbol);
                        position.Offset = buy ? prices.GetAsk() : prices.GetBid();
                    }
                }
                catch (Exception ex)
                {
                    // A failed price lookup is logged and the offset falls back to 0, so the row
                    // is still valued.
                    LoggingService.Instance.Log(ex);
                    position.Offset = 0;
                }
            }
            CalculatePosition(position);
            OnPositionCalculated(new PositionCalculatedEventArgs(index, position, PositionType.Simulated));

            // The total is rebuilt from every simulated row's current values; the other rows are
            // not revalued here.
            var total = m_Info.Positions.SimulatedTotal;
            PositionClearer.SetZerosForTotalPosition(total, true, true);
            foreach (var simulated in m_Info.Positions.Simulated)
            {
                AddPositionValues(total, simulated);
            }
            OnTotalCalculated(new TotalCalculatedEventArgs(total, PositionType.Simulated));
        }

        public void CalculatePosition(Position position)
        {
            // Values at the symbol's last price and the header date, never in pricing mode.
            CalculatePosition(position, GetLast(position.Symbol), m_Info.HeaderDate, null);
        }

        /// <summary>
        /// Takes the underlying and run date from the caller and never uses pricing mode, so an
        /// option's platform greeks, premium and P/L are not computed on this path.
        /// </summary>
        public void CalculatePosition(Position position, double underlying, DateTime runDate, IBenchmarker bm)
        {
            CalculatePosition(position, underlying, runDate, false);
        }

        public void CalculatePositions()
        {
            // Actual first, then simulated; each pass zeroes its total, values every row and
            // raises row and total events.
            Calculate(m_Info.Positions.Actual, m_Info.Positions.ActualTotal, PositionType.Actual, false);
            Calculate(m_Info.Positions.Simulated, m_Info.Positions.SimulatedTotal, PositionType.Simulated, false);
        }

        public void CalculatePositionsForPricing()
        {
            if (!m_IsPricingActive)
            {
                return;
            }
            // Same as CalculatePositions but with isForPricing true, which also fills the platform
            // values and applies the modified settings.
            Calculate(m_Info.Positions.Actual, m_Info.Positions.ActualTotal, PositionType.Actual, true);
            Calculate(m_Info.Positions.Simulated, m_Info.Positions.SimulatedTotal, PositionType.Simulated, true);
        }

        /// <summary>
        /// One row per real symbol with the totals of its filtered positions. The tables are resized
        /// before the rows come, and the header filter is restored quietly afterwards.
        /// </summary>
        public void CalculateSummary()
        {
            // The all-symbols and summary entries are not summed themselves.
            var symbols = m_Info.HeaderSymbols.Where(s =>
            {
                var filter = m_Info.CreateSymbolFilterFor(s, true);
                return !filter.IsAllSymbol && !filter.IsSummarySymbol;
            }).ToArray();
            var actual = new Position[symbols.Length];
            var simulated = new Position[symbols.Length];
            for (int i = 0; i < symbols.Length; i++)
            {
                // Summarize reads m_Info.Positions, so the symbol's filter has to be applied
                // before its sums are taken.
                m_Filterer.FilterAll(m_Info.CreateSymbolFilterFor(symbols[i], true));
                actual[i] = Summarize(m_Info.Positions.Actual, symbols[i].Symbol);
                simulated[i] = Summarize(m_Info.Positions.Simulated, symbols[i].Symbol);
            }
            // Without this, the positions would stay filtered to the last summarized symbol.
            m_Filterer.FilterAll(m_Info.CreateSymbolFilterFor(m_Info.SelectedHeaderSymbol, true));
            RaiseSummary(actual, PositionType.Actual);
            RaiseSummary(simulated, PositionType.Simulated);
        }

        public IOrderOpen CreateOpenOrderFromPosition(Position position)
        {
            if (!IsCalculable(position))
            {
                // Null when the position lacks a symbol or its buy/sell or type cannot be
                // converted.
                return null;
            }
            var buy = position.GetBuySellConverted() == BuySell.Buy ? BridgeTraderBuyIndicator.Buy : BridgeTraderBuyIndicator.Sell;
            long person;
            // A customer id that is not a number leaves person at 0.
            long.TryParse(m_Info.ActiveCustomer, out person);
            if (position.IsOption())
            {
                // A market, good-till-cancel order for the same side, symbol and quantity, priced
                // at the fill price; the quantity is cut to an int.
                return m_Service.OrderBuilder.GetOpenOptionOrder(buy, BridgeTraderOrderType.Market, BridgeTraderTimeInForce.GoodTillCancel, position.Symbol, position.FilledPrice,
                    (int)position.Qty, person, position.Strike, position.IsCall() ? BridgeTraderOptionType.Call : BridgeTraderOptionType.Put, position.Expiry, HedgeType.None);
            }
            return m_Service.OrderBuilder.GetOpenSpotOrder(buy, BridgeTraderOrderType.Market, BridgeTraderTimeInForce.GoodTillCancel, position.Symbol, position.FilledPrice,
                (int)position.Qty, person);
        }

        public Position CopyPosition(Position position, IOrderOpen order)
        {
            var copy = position.Clone();
            copy.BTOrder = order;
            return copy;
        }

        /// <summary>
        /// Sums Qty and the main, platform and today sets field by field; HasErrors and fixed data
        /// such as strike and contract size are not carried into the total.
        /// </summary>
        public static void AddPositionValues(Position total, Position pos)
        {
            total.Qty += pos.Qty;
            total.Delta += pos.Delta;
            total.Gamma += pos.Gamma;
            total.Theta += pos.Theta;
            total.Vega += pos.Vega;
            total.Premium += pos.Premium;
            total.Intrinsic += pos.Intrinsic;
            total.ProfitLoss += pos.ProfitLoss;
            total.DeltaPlatform += pos.DeltaPlatform;
            total.GammaPlatform += pos.GammaPlatform;
            total.ThetaPlatform += pos.ThetaPlatform;
            total.VegaPlatform += pos.VegaPlatform;
            total.PremiumPlatform += pos.PremiumPlatform;
            total.IntrinsicPlatform += pos.IntrinsicPlatform;
            total.ProfitLossPlatform += pos.ProfitLossPlatform;
            total.DeltaToday += pos.DeltaToday;
            total.GammaToday += pos.GammaToday;
            total.ThetaToday += pos.ThetaToday;
            total.VegaToday += pos.VegaToday;
            total.PremiumToday += pos.PremiumToday;
            total.IntrinsicToday += pos.IntrinsicToday;
            total.ProfitLossToday += pos.ProfitLossToday;
        }

        private static bool IsCalculable(Position position)
        {
            return !string.IsNullOrEmpty(position.Symbol) && position.IsBuySellConvertable() && position.IsPosTypeConvertable();
        }

        private double GetLast(string symbol)
        {
            // An empty symbol gives 0 without asking the prices service.
            return string.IsNullOrEmpty(symbol) ? 0 : m_Service.GetPricesService(symbol).GetLast();
        }

        private void Calculate(Position[] positions, Position total, PositionType type, bool isForPricing)
        {
            // Zeroing first keeps totals from growing across repeated passes.
            PositionClearer.SetZerosForTotalPosition(total, true, true);
            for (int i = 0; i < positions.Length; i++)
            {
                CalculatePosition(positions[i], GetLast(positions[i].Symbol), m_Info.HeaderDate, isForPricing);
                AddPositionValues(total, positions[i]);
                // The row event is raised after the row was added to the total, with its array
                // index as the row.
                OnPositionCalculated(new PositionCalculatedEventArgs(i, positions[i], type));
            }
            OnTotalCalculated(new TotalCalculatedEventArgs(total, type, isForPricing));
        }

        private Position Summarize(Position[] positions, string symbol)
        {
            var total = new Position { Symbol = symbol };
            foreach (var position in positions)
            {
                // Each position is revalued with the current last price and header date before it
                // is added.
                CalculatePosition(position);
                AddPositionValues(total, position);
            }
            return total;
        }

        private void RaiseSummary(Position[] totals, PositionType type)
        {
            if (SummaryCalculated != null)
            {
                SummaryCalculated(this, new SummaryCalculatedEventArgs(type, totals.Length));
            }
            for (int i = 0; i < totals.Length; i++)
            {
                OnPositionCalculated(new PositionCalculatedEventArgs(i, totals[i], type, true));
            }
        }

        private void CalculatePosition(Position p, double underlying, DateTime runDate, bool isForPricing)
        {
            PositionClearer.SetZerosForEmptyEntryPricePosition(p);
            // Intrinsic in all three sets and HasErrors are reset on each call, so a position that
            // returns early keeps no intrinsic or error flag from an earlier run.
            p.Intrinsic = p.IntrinsicToday = p.IntrinsicPlatform = 0;
            p.HasErrors = false;
            // Positions that fail the check return here and so also skip the FilledPrice check at
            // the end.
            if (!IsCalculable(p))
            {
                return;
            }
            // A negative count marks decimal places as not yet known; the service's value is then
            // used for both price and strike.
            if (p.SymbolPriceDecimalPlaces < 0)
            {
                p.SymbolPriceDecimalPlaces = p.SymbolStrikeDecimalPlaces = m_Service.GetDecimalPlaces(p.Symbol);
            }
            // Server time is used for the exchange rate lookup and later as the valuation date of
            // the today set.
            var today = m_Service.GetServerTime();
            // Contract size and opening rate are fetched only when unset (non-positive or the
            // DEFAULT_NUMBER marker), so values already on the position are kept.
            if (p.ContractSize <= 0 || p.ContractSize == PositionConstants.DEFAULT_NUMBER)
            {
                p.ContractSize = m_Service.GetSAMDataContractSize(p.Symbol);
            }
            if (p.OpeningExchRate <= 0 || p.OpeningExchRate == PositionConstants.DEFAULT_NUMBER)
            {
                p.OpeningExchRate = m_Service.GetConversionLast(p.Symbol, m_Service.BaseCurrency, today);
            }
            // Signed size: buy 2 gives units 2, sell 2 gives -2. With contract size 100 and rate
            // 1.1, money for the sale is -2 × 100 × 1.1 = -220.
            double units = p.GetBuySellConverted() == BuySell.Buy ? p.Qty : -p.Qty;
            var money = units * p.ContractSize * p.OpeningExchRate;

            if (!p.IsOption())
            {
                p.Delta = p.DeltaToday = p.DeltaPlatform = units;
                // For non-options, delta is the signed quantity in all three sets, and P/L is the
                // price move times money; e.g. underlying 1.25, filled 1.20 and money -220 give
                // 0.05 × -220 = -11.
                p.ProfitLoss = p.ProfitLossToday = p.ProfitLossPlatform = (underlying - p.FilledPrice) * money;
            }
            else
            {
                try
                {
                    var type = p.GetPosTypeConverted();
                    // The quote is priced at the given underlying and run date; the cast gives
                    // access to the override setters used below.
                    var quote = (COptionQuote)OptionQuoteHelper.GetQuote(p.Strike, type, p.Symbol, p.Expiry, m_Service, underlying, runDate);
                    if (quote == null)
                    {
                        // Without a quote the row is only flagged; none of its option values are
                        // recomputed.
                        p.HasErrors = true;
                        return;
                    }
                    // Intrinsic is the same in all three sets: a put with strike 1.30 at
                    // underlying 1.25 gives 0.05 × money, and an out-of-the-money leg gives 0.
                    p.Intrinsic = p.IntrinsicToday = p.IntrinsicPlatform =
                        Math.Max(0, type == Types.CALL ? underlying - p.Strike : p.Strike - underlying) * money;
                    if (isForPricing)
                    {
                        // Read before the overrides below; moving it after them would price the
                        // platform set with the modified settings too.
                        var v = GetOptionValues(quote, units, money, p.FilledPrice);
                        p.DeltaPlatform = v[0]; p.GammaPlatform = v[1]; p.ThetaPlatform = v[2]; p.VegaPlatform = v[3]; p.PremiumPlatform = v[4]; p.ProfitLossPlatform = v[5];
                        var settings = m_Info.ModifiedSettings;
                        // Header volatility is in percentage points: 2 adds 0.02 to the
                        // at-the-money volatility of the modified settings.
                        quote.OverrideVolatility = settings.AtTheMoney + m_Info.HeaderVolatility / 100;
                        quote.OverrideDomesticInterest = settings.DomesticInterest;
                        quote.OverrideForeignInterest = settings.ForeignInterest;
                    }
                    else if (m_Info.HeaderVolatility != 0)
                    {
                        // Outside pricing mode the header shift is added to the quote's own
                        // volatility, and only when it is non-zero.
                        quote.OverrideVolatility = quote.OptionCalcData(OptionCalcValueTypes.Volatility) + m_Info.HeaderVolatility / 100;
                    }
                    var values = GetOptionValues(quote, units, money, p.FilledPrice);
                    p.Delta = values[0]; p.Gamma = values[1]; p.Theta = values[2]; p.Vega = values[3]; p.Premium = values[4]; p.ProfitLoss = values[5];
                    // Only the valuation date changes for the today set; any volatility and rate
                    // overrides set above stay in force.
                    quote.OverrideDateOfOption = today;
                    values = GetOptionValues(quote, units, money, p.FilledPrice);
                    p.DeltaToday = values[0]; p.GammaToday = values[1]; p.ThetaToday = values[2]; p.VegaToday = values[3]; p.PremiumToday = values[4]; p.ProfitLossToday = values[5];
                }
                catch (Exception ex)
                {
                    LoggingService.Instance.Log(ex);
                    // Any failure in option pricing is logged and flagged, and the row goes
                    // through the same clearing as an empty entry price.
                    p.HasErrors = true;
                    PositionClearer.SetZerosForEmptyEntryPricePosition(p);
                }
            }
            // A zero fill price sends the row through the same clearing after valuation, for spot
            // and option rows alike.
            if (p.FilledPrice == 0)
            {
                PositionClearer.SetZerosForEmptyEntryPricePosition(p);
            }
        }

        /// <summary>
        /// Delta, gamma, theta, vega (per unit times signed quantity), premium and P/L (mid price, and
        /// mid less filled, times the money factor).
        /// </summary>
        private static double[] GetOptionValues(IOptionQuote quote, double units, double money, double filled)
        {
            // Callers read the result by position: 0 to 3 are the greeks, 4 is premium and 5 is
            // P/L. With mid 0.012, fill 0.010 and money 220, premium is 2.64 and P/L is 0.44.
            var mid = quote.PriceData(PriceValueTypes.Mid);
            return new[]
            {
                quote.GreekData(GreekValueTypes.Delta) * units, quote.GreekData(GreekValueTypes.Gamma) * units,
                quote.GreekData(GreekValueTypes.Theta) * units, quote.GreekData(GreekValueTypes.Vega) * units,
                mid * money, (mid - filled) * money
            };
        }

        private void OnPositionCalculated(PositionCalculatedEventArgs e)
        {
            if (PositionCalculated != null)
            {
                PositionCalculated(this, e);
            }
        }

        private void OnTotalCalculated(TotalCalculatedEventArgs e)
        {
            if (TotalCalculated != null)
            {
                TotalCalculated(this, e);
            }
        }
    }
}
