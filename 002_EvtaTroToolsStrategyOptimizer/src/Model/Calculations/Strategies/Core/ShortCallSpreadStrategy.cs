/*
 * Searches sold call spreads inside each configured tenor, pairing two calls from the same quote
 * list. The earlier-listed call is priced at its bid and the later-listed call at its ask. A pair
 * is kept only when it brings in a credit and its maximum risk, the strike gap less that credit,
 * is below the input risk. The later leg is passed first to CreateAndCheckResult, followed by the
 * earlier leg and the target-date value.
 */
using System.Collections.Generic;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
    public class ShortCallSpreadStrategy : CallSpreadStrategy
    {
        public override StrategyType StrategyType
        {
            get { return StrategyType.ShortCallSpread; }
        }

        public override void Optimize(SOInput input, OptionQuoteParameterCollection optionQuoteCollection)
        {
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
                        // The first leg stops at i = 58 so the inner loop, from i + 1 to 59,
                        // always has a partner.
                        for (int i = 0; i < 59; i++)
                        {
                            int index = optionQuoteCollection.CallsAtTheMoneyIndexList[tenorDate.Tenor] + (i - 19);
                            if (index >= 0 && index < callsPremiums.Count)
                            {
                                PremiumBidAsk callPremium1 = callsPremiums[index];
                                double callPremiumBid1 = callPremium1.PremiumBid;
                                // The earlier leg needs a positive bid to be priced.
                                if (callPremiumBid1 > 0)
                                {
                                    // The second leg is always at a later list position than the
                                    // first, and each pair is tried once.
                                    for (int j = i + 1; j < 60; j++)
                                    {
                                        int index2 = optionQuoteCollection.CallsAtTheMoneyIndexList[tenorDate.Tenor] + (j - 19);
                                        if (index2 >= 0 && index2 < callsPremiums.Count)
                                        {
                                            PremiumBidAsk callPremium2 = callsPremiums[index2];
                                            double strike2 = callPremium2.Strike;
                                            double callPremiumAsk = callPremium2.PremiumAsk;
                                            double strike1 = callPremium1.Strike;
                                            // The net is the later leg's ask minus the earlier
                                            // leg's bid. It must be negative, which means a
                                            // credit, e.g. 1.00 - 3.00 = -2.00.
                                            double netPremium = callPremiumAsk - callPremiumBid1;
                                            // The maximum risk is the strike gap plus the negative
                                            // net. Strikes 100 and 105 with a net of -2.00 give
                                            // 105 - 100 - 2.00 = 3.00.
                                            double maximumRisk = strike2 - strike1 + netPremium;
                                            // The pair is kept only if there is a credit and the
                                            // maximum risk is below input.Properties.Risk.
                                            if (netPremium < 0 && maximumRisk < input.Properties.Risk)
                                            {
                                                // The target quote is looked up first for the later
                                                // leg's strike, then for the earlier leg's strike,
                                                // and a zero Strike on either ends the pair.
                                                PremiumBidAsk targetCallPremium = optionQuoteCollection.GetCallsTargetPremiumBidAsk(strike2, tenorDate.Tenor);
                                                if (targetCallPremium.Strike != 0)
                                                {
                                                    PremiumBidAsk targetPutPremium = optionQuoteCollection.GetCallsTargetPremiumBidAsk(strike1, tenorDate.Tenor);
                                                    if (targetPutPremium.Strike != 0)
                                                    {
                                                        // The later leg's ask and strike are passed first,
                                                        // then the earlier leg's bid and strike. The target
                                                        // value is the later leg's target bid minus the
                                                        // earlier leg's target ask.
                                                        CreateAndCheckResult(tenorDate.Tenor, tenorDate.ExpirationDate, callPremiumAsk, strike2, callPremiumBid1, strike1, netPremium, maximumRisk, targetCallPremium.PremiumBid - targetPutPremium.PremiumAsk);
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }
    }
}
