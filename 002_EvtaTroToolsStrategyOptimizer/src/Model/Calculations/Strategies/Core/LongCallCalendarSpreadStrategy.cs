/*
 * Searches call calendar spreads for one symbol. Leg one is a call in one tenor, priced at its
 * ask. Leg two is a call in a tenor with more days to expiry, priced at its bid. Strikes come from
 * a window around each tenor's at-the-money index, and tenor lists, indexes and target quotes all
 * come from the shared OptionQuoteParameterCollection. Days to expiry and the at-the-money level
 * come from a prices settings service fetched per symbol and tenor. Each pair with a positive
 * debit and a required margin below the input risk goes to CreateAndCheckResult in the base class.
 */
using System.Collections.Generic;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
    public class LongCallCalendarSpreadStrategy : CallCalendarSpreadStrategy
    {
        public override StrategyType StrategyType
        {
            get { return StrategyType.LongCallCalendarSpread; }
        }

        public override void Optimize(SOInput input, OptionQuoteParameterCollection optionQuoteCollection)
        {
            // Margin floor from the last price and the symbol's margin percent. For example, Last
            // 1.25 with a percent of 4 gives 1.25 * 4 / 100 = 0.05. It depends only on the symbol,
            // so it is worked out once before any loop.
            double samDataMarginPercent = input.Properties.Last * EvtaTroTraderService.GetSAMDataMarginPercent(input.Symbol) / 100.0;

            foreach (PremiumTenorDate tenorDate1 in optionQuoteCollection.ConfiguredTenors(input.Symbol))
            {
                // Call quotes for the first tenor. A tenor with no calls is skipped by the count
                // test below.
                List<PremiumBidAsk> callsPremiums1 = optionQuoteCollection.CallsPremiumTenorList[tenorDate1.Tenor];
                if (callsPremiums1.Count >= 1)
                {
                    EvtaTro.Tools.Common.Services.FxPricesSettings.IPricesSettingsService settings1 = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, tenorDate1.Tenor);
                    double daysToExpire1 = settings1.GetDaysToExpire(input.Properties.TargetDate);
                    double atTheMoney = settings1.GetAtTheMoney();
                    // A tenor that has expired by the target date, or has no positive at-the-money
                    // level, can't supply leg one.
                    if (daysToExpire1 > 0 && atTheMoney > 0)
                    {
                        // Sixty strike offsets, from -19 to +40 around the at-the-money index. An
                        // index of 25 scans list positions 6 through 65, and the bounds test drops
                        // any position outside the list.
                        for (int i = 0; i < 60; i++)
                        {
                            int index1 = optionQuoteCollection.CallsAtTheMoneyIndexList[tenorDate1.Tenor] + (i - 19);
                            if (index1 >= 0 && index1 < callsPremiums1.Count)
                            {
                                PremiumBidAsk callPremium1 = callsPremiums1[index1];
                                double callPremiumAsk1 = callPremium1.PremiumAsk;
                                // A zero ask means there is no usable price for leg one, so the
                                // whole inner search is skipped for it.
                                if (callPremiumAsk1 > 0)
                                {
                                    // Every configured tenor is tried again as leg two. The days
                                    // test below keeps only tenors that expire strictly later, so
                                    // a tenor is never paired with itself.
                                    foreach (PremiumTenorDate tenorDate2 in optionQuoteCollection.ConfiguredTenors(input.Symbol))
                                    {
                                        EvtaTro.Tools.Common.Services.FxPricesSettings.IPricesSettingsService settings2 = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, tenorDate2.Tenor);
                                        double daysToExpire2 = settings2.GetDaysToExpire(input.Properties.TargetDate);
                                        // The atTheMoney variable is reused for the second tenor.
                                        // The first tenor's test has already passed, so this
                                        // overwrite only affects the check on the next line.
                                        atTheMoney = settings2.GetAtTheMoney();
                                        if (daysToExpire1 < daysToExpire2 && daysToExpire2 > 0 && atTheMoney > 0)
                                        {
                                            List<PremiumBidAsk> callsPremiums2 = optionQuoteCollection.CallsPremiumTenorList[tenorDate2.Tenor];
                                            // No emptiness check is made on callsPremiums2,
                                            // because an empty list fails every bounds test in
                                            // this loop.
                                            for (int j = 0; j < 60; j++)
                                            {
                                                int index2 = optionQuoteCollection.CallsAtTheMoneyIndexList[tenorDate2.Tenor] + (j - 19);
                                                if (index2 >= 0 && index2 < callsPremiums2.Count)
                                                {
                                                    PremiumBidAsk callPremium2 = callsPremiums2[index2];
                                                    double callPremiumBid2 = callPremium2.PremiumBid;
                                                    // Debit is leg one's ask minus leg two's bid, e.g.
                                                    // 1.80 - 1.20 = 0.60.
                                                    double netPremium = callPremiumAsk1 - callPremiumBid2;
                                                    // Required margin is the larger of the floor and the
                                                    // debit. With a floor of 0.05 and a debit of 0.60 it
                                                    // is 0.60, and the pair survives only if that is
                                                    // below input.Properties.Risk.
                                                    double dayTradingRequiredMargin = System.Math.Max(samDataMarginPercent, netPremium);
                                                    if (netPremium > 0 && dayTradingRequiredMargin < input.Properties.Risk)
                                                    {
                                                        double strike1 = callPremium1.Strike;
                                                        // Target quote for leg one's strike in its own
                                                        // tenor. A Strike of zero is taken as no quote, and
                                                        // the pair is dropped.
                                                        PremiumBidAsk targetCallPremium = optionQuoteCollection.GetCallsTargetPremiumBidAsk(strike1, tenorDate1.Tenor);
                                                        if (targetCallPremium.Strike != 0)
                                                        {
                                                            double strike2 = callPremium2.Strike;
                                                            // Call target quote for leg two's strike in the
                                                            // later tenor, with the same zero-strike test.
                                                            PremiumBidAsk targetPutPremium2 = optionQuoteCollection.GetCallsTargetPremiumBidAsk(strike2, tenorDate2.Tenor);
                                                            if (targetPutPremium2.Strike != 0)
                                                            {
                                                                // Net target value is leg one's target bid less leg
                                                                // two's target ask, the reverse of the sides used
                                                                // for the entry debit.
                                                                double netStrike = targetCallPremium.PremiumBid - targetPutPremium2.PremiumAsk;
                                                                // Leg one's tenor, expiry, ask and strike are passed
                                                                // first, then leg two's, then the debit, the margin
                                                                // and the target value.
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
