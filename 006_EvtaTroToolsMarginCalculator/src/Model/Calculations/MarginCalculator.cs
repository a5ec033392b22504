/*
 * Turns one calculator input into either an option premium or a margin figure, using the trader
 * service for quotes, expiry dates, order objects and account data. CalculatePremium looks up one
 * option quote, by tenor name when one is given and otherwise by expiry date. It reads the ask for
 * a buy or the bid for a sell. CalculateMargin builds hypothetical market orders: a spot order for
 * the header row and one option order for each position row with a positive quantity. It then asks
 * the default account for the margin adjustment those orders would cause. Failures inside the
 * pricing or margin step are logged and give 0.
 */
using System;
using System.Collections;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using BridgeTraderInterfaces;
using FxBPricesInterfaces;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.MarginCalculator.Model.Data;


namespace EvtaTro.Tools.MarginCalculator.Model.Calculations
{
    /// <summary>
    /// Holds no state besides the service, so each call depends only on its input and what the
    /// service returns at that moment.
    /// </summary>
    public class MarginCalculator : IMarginCalculator
    {
        readonly IEvtaTroTraderService m_EvtaTroTraderService;

        public MarginCalculator(IEvtaTroTraderService evtaTroTraderService)
        {
            m_EvtaTroTraderService = evtaTroTraderService;
        }

        public MarginCalculatorOutput CalculatePremium(MarginCalculatorInput input)
        {
            double premium = 0;
            // Quotes are resolved against the server clock rather than the local clock.
            DateTime serverTime = m_EvtaTroTraderService.GetServerTime();
            IOptionQuote quote = null;
            // A tenor name takes precedence; Expiry is used only when Tenor is null or empty, e.g.
            // Tenor "" with a set Expiry picks the date overload.
            if (!String.IsNullOrEmpty(input.Tenor))
            {
                // The quote lookup sits outside the try block below, so an exception thrown here
                // reaches the caller instead of being logged.
                quote = OptionQuoteHelper.GetQuote(input.Strike, input.Type, input.Symbol, input.Tenor, m_EvtaTroTraderService, serverTime);
            }
            else
            {
                quote = OptionQuoteHelper.GetQuote(input.Strike, input.Type, input.Symbol, input.Expiry, m_EvtaTroTraderService, serverTime);
            }

            try
            {
                // A buyer pays the ask and a seller receives the bid; a missing quote, or any
                // other BuySell value, leaves premium at 0.
                switch (input.BuySell)
                {
                    case BuySell.Buy:
                        premium = quote != null ? quote.PriceData(PriceValueTypes.Ask) : 0;
                        break;
                    case BuySell.Sell:
                        premium = quote != null ? quote.PriceData(PriceValueTypes.Bid) : 0;
                        break;
                }
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex.ToString());
            }

            // Clamps negative prices so the output premium is never below 0, e.g. a returned -0.5
            // becomes 0.
            if (premium < 0)
                premium = 0;

            // Only Premium is filled; Margin stays at its default 0 in this output.
            return new MarginCalculatorOutput { Premium = premium };
        }

        public MarginCalculatorOutput CalculateMargin(MarginCalculatorInput input)
        {
            double margin = 0;

            try
            {
                // An untyped list, because spot and option order objects of different interfaces
                // go into the same estimate call.
                ArrayList assets = new ArrayList();

                // The header row adds a spot order on the underlying only when its quantity is
                // positive, priced at HeaderLast; any direction other than Buy maps to Sell.
                if (input.HeaderQuantity > 0)
                {
                    BridgeTraderBuyIndicator buyIndicator = input.HeaderBuySell == BuySell.Buy
                                                                ? BridgeTraderBuyIndicator.Buy
                                                                : BridgeTraderBuyIndicator.Sell;

                    IOrderOpenSpot openOrder = m_EvtaTroTraderService.OrderBuilder.GetOpenSpotOrder(buyIndicator,
                                                     BridgeTraderOrderType.Market,
                                                     BridgeTraderTimeInForce.GoodTillCancel,
                                                     input.Symbol,
                                                     input.HeaderLast,
                                                     input.HeaderQuantity,
                                                     Int64.Parse(m_EvtaTroTraderService.AccountsManager.GetDefaultAccountId)
                                                     );

                    assets.Add(openOrder);
                }

                // Reads exactly four position rows, so PositionData must hold at least four
                // entries; a shorter or null array throws, is logged, and margin stays 0.
                for (int i = 0; i < 4; i++)
                {
                    if (input.PositionData[i].Quantity > 0)
                    {
                        BridgeTraderBuyIndicator buyIndicator = input.PositionData[i].BuySell == BuySell.Buy
                                                               ? BridgeTraderBuyIndicator.Buy
                                                               : BridgeTraderBuyIndicator.Sell;

                        // Any type other than Call is sent as a Put.
                        BridgeTraderOptionType optionType = input.PositionData[i].Type == EvtaTro.Tools.Common.Data.Types.Call
                                                                ? BridgeTraderOptionType.Call
                                                                : BridgeTraderOptionType.Put;

                        string tenor = input.PositionData[i].Tenor;
                        DateTime expiry;
                        // Same precedence as for premiums: a tenor name is turned into an expiry
                        // date by the service, otherwise the row's own Expiry date is passed to
                        // the date overload.
                        if (!String.IsNullOrEmpty(tenor))
                        {
                            expiry = m_EvtaTroTraderService.GetExpirationDate(input.Symbol, tenor);
                        }
                        else
                        {
                            expiry = m_EvtaTroTraderService.GetExpirationDate(input.Symbol, input.PositionData[i].Expiry);
                        }

                        var openOrder = m_EvtaTroTraderService.OrderBuilder.GetOpenOptionOrder(buyIndicator,
                                                                  BridgeTraderOrderType.Market,
                                                                  BridgeTraderTimeInForce.GoodTillCancel,
                                                                  input.Symbol,
                                                                  input.PositionData[i].Last,
                                                                  input.PositionData[i].Quantity,
                                                                  Int64.Parse(m_EvtaTroTraderService.AccountsManager.GetDefaultAccountId),
                                                                  input.PositionData[i].Strike,
                                                                  optionType,
                                                                  expiry,
                                                                  HedgeType.Hedged);

                        assets.Add(openOrder);
                    }
                }

                // With no positive quantities anywhere, the account is not queried and margin
                // stays 0.
                if (assets.Count > 0)
                {
                    // The estimate covers all collected orders together, and only its
                    // MarginAdjustment is kept as the result.
                    margin = m_EvtaTroTraderService.AccountsManager.GetDefaultAccountObject().EstimatedBalanceInfo(m_EvtaTroTraderService.AccountsManager.GetDefaultAccountId, assets, true, input.HeaderLast).MarginAdjustment;
                }
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex.ToString());
            }

            // Only Margin is filled; Premium stays at its default 0 in this output.
            return new MarginCalculatorOutput { Margin = margin };
        }
    }
}
