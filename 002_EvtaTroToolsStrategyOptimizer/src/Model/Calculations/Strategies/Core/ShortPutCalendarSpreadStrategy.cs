/*
 * Searches put calendar spreads in which leg one's tenor expires later than leg two's. Leg one is
 * priced at its ask and leg two at its bid. Both legs come from fixed windows around each tenor's
 * put at-the-money index in OptionQuoteParameterCollection. The net premium is not sign-checked. A
 * pair is kept when the larger of the margin floor and the net premium is below the input risk and
 * both strikes have target quotes, and it is then handed to CreateAndCheckResult in the base
 * class.
 */
using System.Collections.Generic;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
    public class ShortPutCalendarSpreadStrategy : PutCalendarSpreadStrategy
    {
        public override StrategyType StrategyType
        {
            get { return StrategyType.ShortPutCalendarSpread; }
        }

        public override void Optimize(SOInput input, OptionQuoteParameterCollection optionQuoteCollection)
        {
            // Margin floor, e.g. Last 40 with a percent of 2 gives 0.8. It is computed once for
            // the whole search.
            double samDataMarginPercent = input.Properties.Last * EvtaTroTraderService.GetSAMDataMarginPercent(input.Symbol) / 100.0;

            foreach (PremiumTenorDate tenorDate1 in optionQuoteCollection.ConfiguredTenors(input.Symbol))
            {
                List<PremiumBidAsk> putsPremiums1 = optionQuoteCollection.PutsPremiumTenorList[tenorDate1.Tenor];
                // Tenors with no put quotes can't give leg one.
                if (putsPremiums1.Count >= 1)
                {
                    EvtaTro.Tools.Common.Services.FxPricesSettings.IPricesSettingsService settings1 = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, tenorDate1.Tenor);
                    double daysToExpire1 = settings1.GetDaysToExpire(input.Properties.TargetDate);
                    double atTheMoney = settings1.GetAtTheMoney();
                    // Leg one's tenor must be alive at the target date and have a positive
                    // at-the-money level.
                    if (daysToExpire1 > 0 && atTheMoney > 0)
                    {
                        // Offsets -19 to +40 around the put at-the-money index. With an index of
                        // 8, positions -11 to 48 are tried, and negatives are dropped.
                        for (int i = 0; i < 60; i++)
                        {
                            int index1 = optionQuoteCollection.PutsAtTheMoneyIndexList[tenorDate1.Tenor] + (i - 19);
                            if (index1 >= 0 && index1 < putsPremiums1.Count)
                            {
                                PremiumBidAsk putPremium1 = putsPremiums1[index1];
                                double putPremiumAsk1 = putPremium1.PremiumAsk;
                                // Leg one is considered only with a positive ask.
                                if (putPremiumAsk1 > 0)
                                {
                                    // The configured tenors are listed again to find leg two.
                                    foreach (PremiumTenorDate tenorDate2 in optionQuoteCollection.ConfiguredTenors(input.Symbol))
                                    {
                                        EvtaTro.Tools.Common.Services.FxPricesSettings.IPricesSettingsService settings2 = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, tenorDate2.Tenor);
                                        double daysToExpire2 = settings2.GetDaysToExpire(input.Properties.TargetDate);
                                        atTheMoney = settings2.GetAtTheMoney();
                                        // Leg two's tenor must have strictly fewer days left than
                                        // leg one's, so the two tenors always differ. The
                                        // atTheMoney variable now holds leg two's level, and leg
                                        // one's check was already made.
                                        if (daysToExpire1 > daysToExpire2 && daysToExpire2 > 0 && atTheMoney > 0)
                                        {
                                            List<PremiumBidAsk> putsPremiums2 = optionQuoteCollection.PutsPremiumTenorList[tenorDate2.Tenor];
                                            // A tenor with no put quotes can't supply leg two.
                                            if (putsPremiums2.Count >= 1)
                                            {
                                                for (int j = 0; j < 60; j++)
                                                {
                                                    int index2 = optionQuoteCollection.PutsAtTheMoneyIndexList[tenorDate2.Tenor] + (j - 19);
                                                    if (index2 >= 0 && index2 < putsPremiums2.Count)
                                                    {
                                                        PremiumBidAsk putPremium2 = putsPremiums2[index2];
                                                        double putPremiumBid2 = putPremium2.PremiumBid;
                                                        // Net premium, e.g. ask 1.10 - bid 1.60 = -0.50.
                                                        // Negative values are allowed through.
                                                        double netPremium = putPremiumAsk1 - putPremiumBid2;
                                                        // A floor of 0.8 and a net of -0.50 give a margin of
                                                        // 0.8. A net of 1.20 would instead give 1.20.
                                                        double dayTradingRequiredMargin = System.Math.Max(samDataMarginPercent, netPremium);
                                                        // The margin alone decides the risk cut, and it must
                                                        // be below input.Properties.Risk.
                                                        if (dayTradingRequiredMargin < input.Properties.Risk)
                                                        {
                                                            double strike1 = putPremium1.Strike;
                                                            // Target quote for leg one's strike in its tenor. A
                                                            // zero Strike means no quote, and the pair is
                                                            // dropped.
                                                            PremiumBidAsk targetPutPremium1 = optionQuoteCollection.GetPutsTargetPremiumBidAsk(strike1, tenorDate1.Tenor);
                                                            if (targetPutPremium1.Strike != 0)
                                                            {
                                                                double strike2 = putPremium2.Strike;
                                                                // Target quote for leg two's strike in the shorter
                                                                // tenor, with the same zero-strike rule.
                                                                PremiumBidAsk targetPutPremium2 = optionQuoteCollection.GetPutsTargetPremiumBidAsk(strike2, tenorDate2.Tenor);
                                                                if (targetPutPremium2.Strike != 0)
                                                                {
                                                                    // The target value is leg one's target bid minus leg
                                                                    // two's target ask.
                                                                    double netStrike = targetPutPremium1.PremiumBid - targetPutPremium2.PremiumAsk;
                                                                    // Leg one's tenor, expiry, ask and strike come
                                                                    // first, then leg two's tenor, expiry, bid and
                                                                    // strike, then the net, the margin and the target
                                                                    // value.
                                                                    CreateAndCheckResult(tenorDate1.Tenor, tenorDate1.ExpirationDate, putPremiumAsk1, strike1, tenorDate2.Tenor, tenorDate2.ExpirationDate, putPremiumBid2, strike2, netPremium, dayTradingRequiredMargin, netStrike);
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
