/*
 * Searches single bought puts in each configured tenor. It scans a window of put strikes from 20
 * above to 39 below the at-the-money index. Any put with a positive ask below the input risk, and
 * with a target quote at the same strike, is handed to CreateAndCheckResult with the ask as its
 * maximum risk. The IsLong and IsCall overrides describe the leg to the SingleLegStrategy base
 * class.
 */
using System.Collections.Generic;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
    public class LongPutStrategy : SingleLegStrategy
    {
        public override StrategyType StrategyType
        {
            get { return StrategyType.LongPut; }
        }

        /// <summary>
        /// Marks the leg as bought.
        /// </summary>
        protected override bool IsLong
        {
            get { return true; }
        }

        /// <summary>
        /// Marks the leg as a put, not a call.
        /// </summary>
        protected override bool IsCall
        {
            get { return false; }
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
                    // Only tenors alive at the target date with a positive at-the-money level are
                    // scanned.
                    if (daysToExpire > 0 && atTheMoney > 0)
                    {
                        // Offsets run 20 - i, from +20 down to -39. An at-the-money index of 15
                        // gives positions 35 down to -24, and those outside the list are skipped.
                        for (int i = 0; i < 60; i++)
                        {
                            int index = optionQuoteCollection.PutsAtTheMoneyIndexList[tenorDate.Tenor] + (20 - i);
                            if (index >= 0 && index < putsPremiums.Count)
                            {
                                PremiumBidAsk putPremium = putsPremiums[index];
                                double putPremiumAsk = putPremium.PremiumAsk;
                                // The whole ask is the most a bought put can lose, so it is used
                                // as the maximum risk.
                                double maximumRisk = putPremiumAsk;
                                // The put is kept only if it has a positive ask and that ask is
                                // below input.Properties.Risk. For example, an ask of 0.40 passes
                                // with a risk of 0.50 but fails with a risk of 0.40.
                                if (putPremiumAsk > 0 && maximumRisk < input.Properties.Risk)
                                {
                                    double strike = putPremium.Strike;
                                    PremiumBidAsk targetPutPremium = optionQuoteCollection.GetPutsTargetPremiumBidAsk(strike, tenorDate.Tenor);
                                    // A zero Strike on the target quote means no target price, so
                                    // no result is made.
                                    if (targetPutPremium.Strike != 0)
                                    {
                                        // The arguments are tenor, expiry, strike, entry ask,
                                        // maximum risk and the target bid at the same strike.
                                        CreateAndCheckResult(tenorDate.Tenor, tenorDate.ExpirationDate, strike, putPremiumAsk, maximumRisk, targetPutPremium.PremiumBid);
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
