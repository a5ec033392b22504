/*
 * Searches single sold calls in each configured tenor. The margin floor, worked out from the last
 * price and the symbol's margin percent, is used as the risk of every candidate. So if that floor
 * already reaches the input risk, nothing is searched at all. Otherwise every call in the window
 * with a target quote is handed to CreateAndCheckResult, with its bid and target ask negated.
 */
using System.Collections.Generic;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
    public class ShortCallStrategy : SingleLegStrategy
    {
        public override StrategyType StrategyType
        {
            get { return StrategyType.ShortCallUnlimitedRisk; }
        }

        /// <summary>
        /// Marks the leg as sold.
        /// </summary>
        protected override bool IsLong
        {
            get { return false; }
        }

        /// <summary>
        /// Marks the leg as a call.
        /// </summary>
        protected override bool IsCall
        {
            get { return true; }
        }

        public override void Optimize(SOInput input, OptionQuoteParameterCollection optionQuoteCollection)
        {
            // Margin floor, e.g. Last 50 and a percent of 10 give 5. Every candidate in this
            // method carries this same risk value.
            double samDataMarginPercent = input.Properties.Last * EvtaTroTraderService.GetSAMDataMarginPercent(input.Symbol) / 100.0;
            // The risk doesn't vary from strike to strike, so one test here replaces a test per
            // candidate. With a floor of 5, a risk of 5 or less ends the search.
            if (samDataMarginPercent >= input.Properties.Risk)
            {
                return;
            }

            foreach (PremiumTenorDate tenorDate in optionQuoteCollection.ConfiguredTenors(input.Symbol))
            {
                List<PremiumBidAsk> callsPremiums = optionQuoteCollection.CallsPremiumTenorList[tenorDate.Tenor];
                if (callsPremiums.Count >= 1)
                {
                    EvtaTro.Tools.Common.Services.FxPricesSettings.IPricesSettingsService settings = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, tenorDate.Tenor);
                    double daysToExpire = settings.GetDaysToExpire(input.Properties.TargetDate);
                    double atTheMoney = settings.GetAtTheMoney();
                    if (daysToExpire > 0 && atTheMoney > 0)
                    {
                        // Offsets -19 to +40 from the call at-the-money index. Positions outside
                        // the list are skipped.
                        for (int i = 0; i < 60; i++)
                        {
                            int index = optionQuoteCollection.CallsAtTheMoneyIndexList[tenorDate.Tenor] + (i - 19);
                            if (index >= 0 && index < callsPremiums.Count)
                            {
                                PremiumBidAsk callPremium = callsPremiums[index];
                                double strike = callPremium.Strike;
                                // There is no premium or price test on the call itself. Only a
                                // target quote with a non-zero Strike is required.
                                PremiumBidAsk targetCallPremium = optionQuoteCollection.GetCallsTargetPremiumBidAsk(strike, tenorDate.Tenor);
                                if (targetCallPremium.Strike != 0)
                                {
                                    // The bid and target ask are negated, which presents the
                                    // premium as money received and the target as money paid to
                                    // close. The floor is passed as the risk.
                                    CreateAndCheckResult(tenorDate.Tenor, tenorDate.ExpirationDate, strike, -callPremium.PremiumBid, samDataMarginPercent, -targetCallPremium.PremiumAsk);
                                }
                            }
                        }
                    }
                }
            }
        }
    }
}
