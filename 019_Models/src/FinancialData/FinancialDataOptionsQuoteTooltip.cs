using System;
using BridgeTraderInterfaces;
using FxBPricesInterfaces;

namespace Models.FinancialData
{
    internal sealed class FinancialDataOptionsQuoteTooltip : EvtaTro.ProTrader.Model.Interfaces.IFinancialDataOptionsQuoteTooltip
    {
        // SINGLETON SAFETY: Mark instance volatile, so that the compiler will scrutinize order of execution through the singleton
        private static volatile FinancialDataOptionsQuoteTooltip instance;
        // SINGLETON SAFETY: This object is used to lock the initialization of the class
        private static object syncRoot = new Object();

        private FinancialDataOptionsQuoteTooltip()
        {
        }

        /// <summary>
        /// SINGLETON IMPLEMENTATION: This implementation mdoel requires double checking initialization and lockine during initialization hoping to get both
        /// good performance during class loading, and safe multi-threaded class loading (deadlock avoidance).
        /// </summary>
        internal static FinancialDataOptionsQuoteTooltip Instance
        {
            get
            {
                // SINGLETON SAFETY: First check, outside syncRoot lock to avoid locking on every reference (performance)
                if (instance == null)
                {
                    // SINGLETON SAFETY: Lock syncRoot while we check a second time, and if need be instantiate
                    lock (syncRoot)
                    {
                        // SINGLETON SAFETY: Second, check inside lock for safety and later performance to avoid singleton level lock
                        // during operations where the c# compiler utilizes previous load protection via the JIT in subsequent assignments
                        if (instance == null)
                        {
                            instance = new FinancialDataOptionsQuoteTooltip();
                        }
                    }
                }
                // SINGLETON WARNING: Attempting to take shortcuts of the double lock here may result in unsafe returns.
                return instance;
            }
        }


        /// <summary>
        /// Builds a multi-line tooltip for an option quote, or returns an empty string when the
        /// quote is null, either side is untradeable, or any step throws.
        /// </summary>
        public string GetOptionQuoteToolTip(IOptionQuote optionQuote, BridgeTraderBuyIndicator buyIndicator, int decimalPlaces)
        {
            // Buying takes the offer and selling takes the bid; this side also decides the
            // in-the-money test further down.
            PriceValueTypes priceSide = PriceValueTypes.OFFEREDPRICEVALUE;
            if (buyIndicator == BridgeTraderBuyIndicator.Sell)
            {
                priceSide = PriceValueTypes.BIDPRICEVALUE;
            }


            if (optionQuote != null)
            {
                try
                {
                    String format = Models.Application.ApplicationModel.FinancialDataFormatsInstance.GetDecimalFormatString(decimalPlaces);
                    // Set before any price is read so the bid and offer sides are both available
                    // for the checks that follow.
                    optionQuote.CalculateAllPriceTypes = true;
                    String breakevenString = string.Empty;
                    // Double.MinValue marks a missing side, and a tooltip with only one side would
                    // show a meaningless breakeven.
                    if (optionQuote.PriceData(PriceValueTypes.BIDPRICEVALUE) == Double.MinValue
                    || optionQuote.PriceData(PriceValueTypes.OFFEREDPRICEVALUE) == Double.MinValue)
                    {
                        // Cannot give a tooltip because one side is not tradeable
                        return string.Empty;
                    }

                    // A call breaks even at strike plus premium, and a put at strike minus
                    // premium. For example, strike 1.1000 with a premium of 0.0050 gives 1.1050
                    // for a call and 1.0950 for a put.
                    if (optionQuote.OptionType == fxbOptionType.OPTION_CALL)
                    {
                        breakevenString = (buyIndicator == BridgeTraderBuyIndicator.Sell ? (optionQuote.StrikePrice + optionQuote.PriceData(PriceValueTypes.BIDPRICEVALUE)) : (optionQuote.StrikePrice + optionQuote.PriceData(PriceValueTypes.OFFEREDPRICEVALUE))).ToString(format);
                    }
                    else
                    {
                        breakevenString = buyIndicator == BridgeTraderBuyIndicator.Sell ? (optionQuote.StrikePrice - optionQuote.PriceData(PriceValueTypes.BIDPRICEVALUE)).ToString(format) : (optionQuote.StrikePrice - optionQuote.PriceData(PriceValueTypes.OFFEREDPRICEVALUE)).ToString(format);
                    }
                    // Delta is always shown with two decimals, whatever the quote's precision.
                    String deltaString = optionQuote.GreekData(GreekValueTypes.Delta).ToString(Models.Application.ApplicationModel.FinancialDataFormatsInstance.GetDecimalFormatString(2));
                    String volatilityString = optionQuote.OptionCalcData(OptionCalcValueTypes.CALCUNBIDVOL).ToString("0.00 %");
                    // A buyer sees the in-the-money percentage and a seller sees the
                    // out-of-the-money percentage.
                    FxBPricesInterfaces.OptionCalcValueTypes moneynessTypeToUse = OptionCalcValueTypes.IN_MONEY_PERCENT;
                    if (buyIndicator == BridgeTraderBuyIndicator.Sell)
                    {
                        moneynessTypeToUse = OptionCalcValueTypes.OUT_MONEY_PERCENT;
                    }
                    string moneyDisplay = string.Empty;
                    // A missing moneyness field only blanks that one value, so the rest of the
                    // tooltip is still built.
                    try
                    {
                        moneyDisplay = optionQuote.OptionCalcData(moneynessTypeToUse).ToString("0.0 %");
                    }
                    catch
                    {
                        // some option entitlements don't have money fields (non-fx for example)
                        moneyDisplay = string.Empty;
                    }
                    string itmOrOtmString = Models.Application.ApplicationModel.ResourceStrings.GetValue("label.in.the.money.by.sentencecase");
                    string breakevenLabel = Models.Application.ApplicationModel.ResourceStrings.GetValue("label.breakeven.titlecase");
                    string volatilityLabel = Models.Application.ApplicationModel.ResourceStrings.GetValue("label.volatility.titlecase");
                    string deltaLabel = Models.Application.ApplicationModel.ResourceStrings.GetValue("col.delta");
                    string otmString = Models.Application.ApplicationModel.ResourceStrings.GetValue("label.out.of.the.money.by.sentencecase");
                    string itmStringToReturn;
                    // The label comes from InTheMoney on the trade side, while the percentage
                    // value comes from the buy/sell choice made above.
                    if (optionQuote.InTheMoney(priceSide))
                    {
                        itmStringToReturn = itmOrOtmString + ": " + moneyDisplay + Environment.NewLine;
                    }
                    else
                    {
                        itmStringToReturn = otmString + ": " + moneyDisplay + Environment.NewLine;
                    }
                    itmStringToReturn = itmStringToReturn +
                        (buyIndicator == BridgeTraderBuyIndicator.Buy ? Models.Application.ApplicationModel.ResourceStrings.GetValue("lbl.buy") : Models.Application.ApplicationModel.ResourceStrings.GetValue("lbl.sell")) +
                        " " +
                        optionQuote.ExpirationDate.ToString(Models.Application.ApplicationModel.ResourceStrings.GetValue("other.format.option.sheet.date.pattern")) +
                        " " +
                        optionQuote.StrikePrice.ToString(format) +
                        " " +
                        (optionQuote.OptionType == fxbOptionType.OPTION_CALL ? Models.Application.ApplicationModel.ResourceStrings.GetValue("lbl.calls") : Models.Application.ApplicationModel.ResourceStrings.GetValue("lbl.puts")) +
                        Environment.NewLine +
                        breakevenLabel +
                        " " +
                        breakevenString +
                        Environment.NewLine +
                        volatilityLabel +
                        " " +
                        volatilityString +
                        " " +
                        deltaLabel +
                        " " +
                        deltaString;

                    return itmStringToReturn;
                }
                catch
                {
                }
            }
            return string.Empty;
        }
    }
}
