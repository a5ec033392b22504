/*
 * Searches vertical call spreads inside each configured tenor, pairing two calls from the same
 * quote list. The first leg is priced at its ask and comes earlier in the list than the second
 * leg, which is priced at its bid. Both legs are drawn from a window around the tenor's
 * at-the-money index kept in OptionQuoteParameterCollection. Pairs with a positive debit below the
 * input risk are passed, with their target-date value, to CreateAndCheckResult in the base class.
 */
using System.Collections.Generic;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
    public class LongCallSpreadStrategy : CallSpreadStrategy
    {
        public override StrategyType StrategyType
        {
            get { return StrategyType.LongCallSpread; }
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
                    // Only tenors still alive at the target date and with a positive at-the-money
                    // level are scanned.
                    if (daysToExpire > 0 && atTheMoney > 0)
                    {
                        // The first leg stops at i = 58. The inner loop starts at i + 1 and ends
                        // at 59, so every first leg has at least one partner.
                        for (int i = 0; i < 59; i++)
                        {
                            // The first leg's offsets run from -19 to +39. With an at-the-money
                            // index of 10, i = 0 gives position -9, which the bounds test rejects.
                            int index = optionQuoteCollection.CallsAtTheMoneyIndexList[tenorDate.Tenor] + (i - 19);
                            if (index >= 0 && index < callsPremiums.Count)
                            {
                                PremiumBidAsk callPremium1 = callsPremiums[index];
                                double strike1 = callPremium1.Strike;
                                double callPremiumAsk = callPremium1.PremiumAsk;
                                if (callPremiumAsk > 0)
                                {
                                    // Starting at j = i + 1 keeps the second leg strictly later in
                                    // the list. Each pair of positions is therefore tried once,
                                    // and a leg is never paired with itself.
                                    for (int j = i + 1; j < 60; j++)
                                    {
                                        int index2 = optionQuoteCollection.CallsAtTheMoneyIndexList[tenorDate.Tenor] + (j - 19);
                                        if (index2 >= 0 && index2 < callsPremiums.Count)
                                        {
                                            PremiumBidAsk callPremium2 = callsPremiums[index2];
                                            double strike2 = callPremium2.Strike;
                                            double callPremiumBid = callPremium2.PremiumBid;
                                            // Debit is the first leg's ask minus the second leg's
                                            // bid, e.g. 2.40 - 1.10 = 1.30. The maximum risk is
                                            // taken to be that same debit.
                                            double netPremium = callPremiumAsk - callPremiumBid;
                                            double maximumRisk = netPremium;
                                            // Zero or negative debits are dropped, as is any pair
                                            // whose risk is not below input.Properties.Risk.
                                            if (netPremium > 0 && maximumRisk < input.Properties.Risk)
                                            {
                                                // Both target lookups must return a non-zero Strike,
                                                // or the pair is skipped.
                                                PremiumBidAsk targetCallPremium = optionQuoteCollection.GetCallsTargetPremiumBidAsk(strike1, tenorDate.Tenor);
                                                if (targetCallPremium.Strike != 0)
                                                {
                                                    PremiumBidAsk targetPutPremium = optionQuoteCollection.GetCallsTargetPremiumBidAsk(strike2, tenorDate.Tenor);
                                                    if (targetPutPremium.Strike != 0)
                                                    {
                                                        // The last argument is the first leg's target bid
                                                        // minus the second leg's target ask.
                                                        CreateAndCheckResult(tenorDate.Tenor, tenorDate.ExpirationDate, callPremiumAsk, strike1, callPremiumBid, strike2, netPremium, maximumRisk, targetCallPremium.PremiumBid - targetPutPremium.PremiumAsk);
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
