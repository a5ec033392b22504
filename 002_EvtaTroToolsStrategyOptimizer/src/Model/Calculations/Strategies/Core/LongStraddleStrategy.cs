/*
 * Searches bought straddles in each configured tenor. For every call strike in a window around the
 * call at-the-money index, the put at the same strike is looked up. The two asks are added to give
 * the cost, which is also the maximum risk. Candidates below the input risk that have call and put
 * target quotes are passed to CreateAndCheckResult with the sum of the target bids. Both IsLeg
 * overrides report the two legs as long to the StraddleStrategy base class.
 */
using System.Collections.Generic;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
    public class LongStraddleStrategy : StraddleStrategy
    {
        public override StrategyType StrategyType
        {
            get { return StrategyType.LongStraddle; }
        }

        /// <summary>
        /// Leg one, the call, is bought.
        /// </summary>
        protected override bool IsLeg1Long
        {
            get { return true; }
        }

        /// <summary>
        /// Leg two, the put, is bought.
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
                // The scan is driven by the call list. A tenor with calls but no matching puts
                // just fails every put lookup below.
                if (callsPremiums.Count >= 1)
                {
                    EvtaTro.Tools.Common.Services.FxPricesSettings.IPricesSettingsService settings = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, tenorDate.Tenor);
                    double daysToExpire = settings.GetDaysToExpire(input.Properties.TargetDate);
                    double atTheMoney = settings.GetAtTheMoney();
                    if (daysToExpire > 0 && atTheMoney > 0)
                    {
                        // Call offsets -19 to +40 from the at-the-money index, e.g. an index of 20
                        // gives positions 1 through 60.
                        for (int i = 0; i < 60; i++)
                        {
                            int index = optionQuoteCollection.CallsAtTheMoneyIndexList[tenorDate.Tenor] + (i - 19);
                            if (index >= 0 && index < callsPremiums.Count)
                            {
                                PremiumBidAsk callPremium = callsPremiums[index];
                                double strike = callPremium.Strike;
                                // The put is fetched by the call's exact strike, not by index. A
                                // zero Strike in the result means no put at that strike.
                                PremiumBidAsk putPremium = optionQuoteCollection.GetPutsPremiumBidAsk(strike, tenorDate.Tenor);
                                if (putPremium.Strike != 0)
                                {
                                    // The cost is the sum of both asks, e.g. 1.20 + 0.95 = 2.15.
                                    // It must be positive and below input.Properties.Risk.
                                    double callPlusPutPremium = callPremium.PremiumAsk + putPremium.PremiumAsk;
                                    double maximumRisk = callPlusPutPremium;
                                    if (callPlusPutPremium > 0 && maximumRisk < input.Properties.Risk)
                                    {
                                        // Target quotes are needed for the call and the put at the
                                        // shared strike, and each is rejected when its Strike is
                                        // zero.
                                        PremiumBidAsk targetCallPremium = optionQuoteCollection.GetCallsTargetPremiumBidAsk(strike, tenorDate.Tenor);
                                        if (targetCallPremium.Strike != 0)
                                        {
                                            PremiumBidAsk targetPutPremium = optionQuoteCollection.GetPutsTargetPremiumBidAsk(strike, tenorDate.Tenor);
                                            if (targetPutPremium.Strike != 0)
                                            {
                                                // The target value is the call's target bid plus the
                                                // put's target bid.
                                                CreateAndCheckResult(tenorDate.Tenor, tenorDate.ExpirationDate, strike, callPremium.PremiumAsk, putPremium.PremiumAsk, callPlusPutPremium, maximumRisk, targetCallPremium.PremiumBid + targetPutPremium.PremiumBid);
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
