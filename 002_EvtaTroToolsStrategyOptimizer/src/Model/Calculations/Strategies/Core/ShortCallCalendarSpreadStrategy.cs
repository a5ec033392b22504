/*
 * Searches call calendar spreads in which leg one's tenor expires later than leg two's. Leg one is
 * priced at its ask and leg two at its bid. Strikes come from a fixed window around each tenor's
 * call at-the-money index in OptionQuoteParameterCollection. Unlike the bought calendar, the net
 * premium may be zero or negative, and only the required margin is tested against the input risk.
 * Survivors with target quotes on both strikes are passed to CreateAndCheckResult in the base
 * class.
 */
using System.Collections.Generic;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
    public class ShortCallCalendarSpreadStrategy : CallCalendarSpreadStrategy
    {
        public override StrategyType StrategyType
        {
            get { return StrategyType.ShortCallCalendarSpread; }
        }

        public override void Optimize(SOInput input, OptionQuoteParameterCollection optionQuoteCollection)
        {
            // Margin floor, e.g. Last 1.10 with a percent of 3 gives 0.033. Because of the
            // Math.Max below, no candidate's margin can fall under this value.
            double samDataMarginPercent = input.Properties.Last * EvtaTroTraderService.GetSAMDataMarginPercent(input.Symbol) / 100.0;

            foreach (PremiumTenorDate tenorDate1 in optionQuoteCollection.ConfiguredTenors(input.Symbol))
            {
                List<PremiumBidAsk> callsPremiums1 = optionQuoteCollection.CallsPremiumTenorList[tenorDate1.Tenor];
                if (callsPremiums1.Count >= 1)
                {
                    EvtaTro.Tools.Common.Services.FxPricesSettings.IPricesSettingsService settings1 = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, tenorDate1.Tenor);
                    double daysToExpire1 = settings1.GetDaysToExpire(input.Properties.TargetDate);
                    double atTheMoney = settings1.GetAtTheMoney();
                    // Leg one must come from a tenor still alive at the target date with a
                    // positive at-the-money level.
                    if (daysToExpire1 > 0 && atTheMoney > 0)
                    {
                        // Offsets -19 to +40 from the at-the-money index. Positions outside the
                        // list are rejected by the bounds test.
                        for (int i = 0; i < 60; i++)
                        {
                            int index1 = optionQuoteCollection.CallsAtTheMoneyIndexList[tenorDate1.Tenor] + (i - 19);
                            if (index1 >= 0 && index1 < callsPremiums1.Count)
                            {
                                PremiumBidAsk callPremium1 = callsPremiums1[index1];
                                double callPremiumAsk1 = callPremium1.PremiumAsk;
                                // Leg one must have a positive ask. Leg two's bid is not tested
                                // the same way.
                                if (callPremiumAsk1 > 0)
                                {
                                    // Every tenor is tried as leg two, and a settings service is
                                    // fetched for each one.
                                    foreach (PremiumTenorDate tenorDate2 in optionQuoteCollection.ConfiguredTenors(input.Symbol))
                                    {
                                        EvtaTro.Tools.Common.Services.FxPricesSettings.IPricesSettingsService settings2 = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, tenorDate2.Tenor);
                                        double daysToExpire2 = settings2.GetDaysToExpire(input.Properties.TargetDate);
                                        atTheMoney = settings2.GetAtTheMoney();
                                        // Leg two must expire strictly before leg one, which
                                        // excludes leg one's own tenor. The atTheMoney variable
                                        // now holds leg two's level, because leg one's check was
                                        // already made.
                                        if (daysToExpire1 > daysToExpire2 && daysToExpire2 > 0 && atTheMoney > 0)
                                        {
                                            List<PremiumBidAsk> callsPremiums2 = optionQuoteCollection.CallsPremiumTenorList[tenorDate2.Tenor];
                                            // Leg two's tenor is skipped if it has no call quotes.
                                            if (callsPremiums2.Count >= 1)
                                            {
                                                for (int j = 0; j < 60; j++)
                                                {
                                                    int index2 = optionQuoteCollection.CallsAtTheMoneyIndexList[tenorDate2.Tenor] + (j - 19);
                                                    if (index2 >= 0 && index2 < callsPremiums2.Count)
                                                    {
                                                        PremiumBidAsk callPremium2 = callsPremiums2[index2];
                                                        double callPremiumBid2 = callPremium2.PremiumBid;
                                                        // The net premium is leg one's ask minus leg two's
                                                        // bid. For example, 0.90 - 1.40 = -0.50.
                                                        double netPremium = callPremiumAsk1 - callPremiumBid2;
                                                        // With a floor of 0.033 and a net of -0.50, the
                                                        // margin is 0.033. A negative net never lowers the
                                                        // margin below the floor.
                                                        double dayTradingRequiredMargin = System.Math.Max(samDataMarginPercent, netPremium);
                                                        // There is no sign test on the net premium here.
                                                        // Only the margin must be below
                                                        // input.Properties.Risk.
                                                        if (dayTradingRequiredMargin < input.Properties.Risk)
                                                        {
                                                            double strike1 = callPremium1.Strike;
                                                            // Target quote for leg one's strike in its own
                                                            // tenor. A zero Strike drops the pair.
                                                            PremiumBidAsk targetCallPremium = optionQuoteCollection.GetCallsTargetPremiumBidAsk(strike1, tenorDate1.Tenor);
                                                            if (targetCallPremium.Strike != 0)
                                                            {
                                                                double strike2 = callPremium2.Strike;
                                                                // Call target quote for leg two's strike in the
                                                                // shorter tenor, with the same zero-strike test.
                                                                PremiumBidAsk targetPutPremium2 = optionQuoteCollection.GetCallsTargetPremiumBidAsk(strike2, tenorDate2.Tenor);
                                                                if (targetPutPremium2.Strike != 0)
                                                                {
                                                                    // The target value is leg one's target bid minus leg
                                                                    // two's target ask.
                                                                    double netStrike = targetCallPremium.PremiumBid - targetPutPremium2.PremiumAsk;
                                                                    // Leg one's tenor, expiry, ask and strike come
                                                                    // first, then leg two's tenor, expiry, bid and
                                                                    // strike, then the net, the margin and the target
                                                                    // value.
                                                                    CreateAndCheckResult(tenorDate1.Tenor, tenorDate1.ExpirationDate, callPremiumAsk1, strike1, tenorDate2.Tenor, tenorDate2.ExpirationDate, callPremiumBid2, strike2, netPremium, dayTradingRequiredMargin, netStrike);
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
    }
}
