/*
 * Searches bought strangles in each configured tenor by pairing a call and a put, each priced at
 * its ask. The call is drawn from a window around the call at-the-money index, and the put from
 * the same-sized window around the put at-the-money index. The put's offset never goes past the
 * call's offset. Pairs whose combined cost is positive and below the input risk, and that have
 * target quotes on both legs, go to CreateAndCheckResult with the sum of the target bids.
 */
using System.Collections.Generic;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
    public class LongStrangleStrategy : StrangleStrategy
    {
        public override StrategyType StrategyType
        {
            get { return StrategyType.LongStrangle; }
        }

        /// <summary>
        /// The call leg is bought.
        /// </summary>
        protected override bool IsLeg1Long
        {
            get { return true; }
        }

        /// <summary>
        /// The put leg is bought.
        /// </summary>
        protected override bool IsLeg2Long
        {
            get { return true; }
        }

        public override void Optimize(SOInput input, OptionQuoteParameterCollection optionQuoteCollection)
        {
            foreach (PremiumTenorDate tenorDate in optionQuoteCollection.ConfiguredTenors(input.Symbol))
            {
                List<PremiumBidAsk> callsPremiums = optionQuoteCollection.CallsPremiumTenorList[tenorDate.Tenor];
                if (callsPremiums.Count >= 1)
                {
                    List<PremiumBidAsk> putsPremiums = optionQuoteCollection.PutsPremiumTenorList[tenorDate.Tenor];
                    // Both lists must hold quotes, because each leg is read by position from its
                    // own list.
                    if (putsPremiums.Count >= 1)
                    {
                        EvtaTro.Tools.Common.Services.FxPricesSettings.IPricesSettingsService settings = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, tenorDate.Tenor);
                        double daysToExpire = settings.GetDaysToExpire(input.Properties.TargetDate);
                        double atTheMoney = settings.GetAtTheMoney();
                        if (daysToExpire > 0 && atTheMoney > 0)
                        {
                            // Starting at i = 1 gives call offsets -18 to +40. The lowest offset,
                            // -19, is left for puts only.
                            for (int i = 1; i < 60; i++)
                            {
                                int index = optionQuoteCollection.CallsAtTheMoneyIndexList[tenorDate.Tenor] + (i - 19);
                                if (index >= 0 && index < callsPremiums.Count)
                                {
                                    PremiumBidAsk callPremium = callsPremiums[index];
                                    double callPremiumAsk = callPremium.PremiumAsk;
                                    if (callPremiumAsk > 0)
                                    {
                                        // Put offsets run from -19 up to the call's offset,
                                        // inclusive. With i = 5 the call sits at offset -14, and
                                        // puts from offset -19 to -14 are tried, six in all.
                                        for (int j = 0; j <= i; j++)
                                        {
                                            // Offsets are measured from the put list's own
                                            // at-the-money index, which can differ from the call
                                            // list's.
                                            int index2 = optionQuoteCollection.PutsAtTheMoneyIndexList[tenorDate.Tenor] + (j - 19);
                                            if (index2 >= 0 && index2 < putsPremiums.Count)
                                            {
                                                PremiumBidAsk putPremium = putsPremiums[index2];
                                                double putPremiumAsk = putPremium.PremiumAsk;
                                                // The cost is the sum of the two asks, e.g. 0.70 +
                                                // 0.55 = 1.25, and it doubles as the maximum risk.
                                                double netPremium = callPremiumAsk + putPremiumAsk;
                                                double maximumRisk = netPremium;
                                                // A pair is dropped unless its cost is positive and
                                                // below input.Properties.Risk.
                                                if (netPremium > 0 && maximumRisk < input.Properties.Risk)
                                                {
                                                    double callStrike = callPremium.Strike;
                                                    // The call's target quote is checked first, and the
                                                    // put's target quote is fetched only if the call's
                                                    // Strike is non-zero.
                                                    PremiumBidAsk targetCallPremium = optionQuoteCollection.GetCallsTargetPremiumBidAsk(callStrike, tenorDate.Tenor);
                                                    if (targetCallPremium.Strike != 0)
                                                    {
                                                        double putStrike = putPremium.Strike;
                                                        PremiumBidAsk targetPutPremium = optionQuoteCollection.GetPutsTargetPremiumBidAsk(putStrike, tenorDate.Tenor);
                                                        if (targetPutPremium.Strike != 0)
                                                        {
                                                            // The target value is the call's target bid plus the
                                                            // put's target bid.
                                                            CreateAndCheckResult(tenorDate.Tenor, tenorDate.ExpirationDate, callPremiumAsk, callStrike, putPremiumAsk, putStrike, netPremium, maximumRisk, targetCallPremium.PremiumBid + targetPutPremium.PremiumBid);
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
}
