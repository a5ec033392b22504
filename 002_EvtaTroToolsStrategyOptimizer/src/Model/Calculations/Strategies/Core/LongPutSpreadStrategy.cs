/*
 * Searches vertical put spreads inside each configured tenor. It walks the put list downward from
 * above the at-the-money index, pricing the first leg at its ask and a later-visited second leg at
 * its bid. Pairs whose debit is positive and below the input risk are passed, with their
 * target-date value, to CreateAndCheckResult in the base class. Quote lists and indexes come from
 * OptionQuoteParameterCollection, and expiry and at-the-money checks come from the per-tenor
 * prices settings service.
 */
using System.Collections.Generic;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
    public class LongPutSpreadStrategy : PutSpreadStrategy
    {
        public override StrategyType StrategyType
        {
            get { return StrategyType.LongPutSpread; }
        }

        public override void Optimize(SOInput input, OptionQuoteParameterCollection optionQuoteCollection)
        {
            foreach (PremiumTenorDate tenorDate in optionQuoteCollection.ConfiguredTenors(input.Symbol))
            {
                List<PremiumBidAsk> putsPremiums = optionQuoteCollection.PutsPremiumTenorList[tenorDate.Tenor];
                if (putsPremiums.Count >= 1)
                {
                    EvtaTro.Tools.Common.Services.FxPricesSettings.IPricesSettingsService settings = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, tenorDate.Tenor);
                    double daysToExpire = settings.GetDaysToExpire(input.Properties.TargetDate);
                    double atTheMoney = settings.GetAtTheMoney();
                    // Tenors expired by the target date, or with no positive at-the-money level,
                    // are skipped.
                    if (daysToExpire > 0 && atTheMoney > 0)
                    {
                        // The offset is 20 - i, so the scan starts 20 positions above the
                        // at-the-money index and moves down. With an index of 30, i = 0 reads
                        // position 50 and i = 58 reads position -8, which is rejected. The loop
                        // ends at 58 so the inner loop always has a j to try.
                        for (int i = 0; i < 59; i++)
                        {
                            int index = optionQuoteCollection.PutsAtTheMoneyIndexList[tenorDate.Tenor] + (20 - i);
                            if (index >= 0 && index < putsPremiums.Count)
                            {
                                PremiumBidAsk putPremium1 = putsPremiums[index];
                                double putPremiumAsk = putPremium1.PremiumAsk;
                                if (putPremiumAsk > 0)
                                {
                                    // The second leg takes every later step j > i, which is always
                                    // a lower list position than the first leg. The last step, j =
                                    // 59, is offset -39.
                                    for (int j = i + 1; j < 60; j++)
                                    {
                                        // Same downward offset formula, e.g. index 30 and j = 1
                                        // give position 49.
                                        int index2 = optionQuoteCollection.PutsAtTheMoneyIndexList[tenorDate.Tenor] + (20 - j);
                                        if (index2 >= 0 && index2 < putsPremiums.Count)
                                        {
                                            PremiumBidAsk putPremium2 = putsPremiums[index2];
                                            double putPremiumBid = putPremium2.PremiumBid;
                                            // Debit is the first leg's ask minus the second leg's
                                            // bid, e.g. 1.70 - 0.90 = 0.80. It also serves as the
                                            // maximum risk.
                                            double netPremium = putPremiumAsk - putPremiumBid;
                                            double maximumRisk = netPremium;
                                            // Pairs with no positive debit, or with risk at or
                                            // above input.Properties.Risk, are discarded.
                                            if (netPremium > 0 && maximumRisk < input.Properties.Risk)
                                            {
                                                double strike1 = putPremium1.Strike;
                                                // Target quotes for both strikes must exist, meaning
                                                // a non-zero Strike, before a result is built.
                                                PremiumBidAsk targetPutPremium1 = optionQuoteCollection.GetPutsTargetPremiumBidAsk(strike1, tenorDate.Tenor);
                                                if (targetPutPremium1.Strike != 0)
                                                {
                                                    double strike2 = putPremium2.Strike;
                                                    PremiumBidAsk targetPutPremium2 = optionQuoteCollection.GetPutsTargetPremiumBidAsk(strike2, tenorDate.Tenor);
                                                    if (targetPutPremium2.Strike != 0)
                                                    {
                                                        // The target value passed is the first leg's target
                                                        // bid minus the second leg's target ask.
                                                        CreateAndCheckResult(tenorDate.Tenor, tenorDate.ExpirationDate, putPremiumAsk, strike1, putPremiumBid, strike2, netPremium, maximumRisk, targetPutPremium1.PremiumBid - targetPutPremium2.PremiumAsk);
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
