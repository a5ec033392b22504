/*
 * Searches put calendar spreads for one symbol in the same way as the call version, but over put
 * quote lists and put at-the-money indexes. Leg one is a put priced at its ask in one tenor. Leg
 * two is a put priced at its bid in any tenor that has strictly more days to expiry. Strikes are
 * scanned in a fixed window around each tenor's at-the-money index. Pairs with a positive debit
 * and a required margin below the input risk are sent to CreateAndCheckResult in the base class.
 */
using System.Collections.Generic;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
    public class LongPutCalendarSpreadStrategy : PutCalendarSpreadStrategy
    {
        public override StrategyType StrategyType
        {
            get { return StrategyType.LongPutCalendarSpread; }
        }

        public override void Optimize(SOInput input, OptionQuoteParameterCollection optionQuoteCollection)
        {
            // Margin floor shared by every candidate. For example, Last 80 and a percent of 5 give
            // 80 * 5 / 100 = 4. It is compared below with each debit through Math.Max.
            double samDataMarginPercent = input.Properties.Last * EvtaTroTraderService.GetSAMDataMarginPercent(input.Symbol) / 100.0;

            foreach (PremiumTenorDate tenorDate1 in optionQuoteCollection.ConfiguredTenors(input.Symbol))
            {
                List<PremiumBidAsk> putsPremiums1 = optionQuoteCollection.PutsPremiumTenorList[tenorDate1.Tenor];
                // A tenor without put quotes can't give leg one, so it is skipped before any
                // settings lookup.
                if (putsPremiums1.Count >= 1)
                {
                    EvtaTro.Tools.Common.Services.FxPricesSettings.IPricesSettingsService settings1 = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, tenorDate1.Tenor);
                    double daysToExpire1 = settings1.GetDaysToExpire(input.Properties.TargetDate);
                    double atTheMoney = settings1.GetAtTheMoney();
                    // Expired tenors and tenors with no at-the-money level are ignored for leg
                    // one.
                    if (daysToExpire1 > 0 && atTheMoney > 0)
                    {
                        // Offsets -19 through +40 from the put at-the-money index. With an index
                        // of 12, positions -7 to 52 are tried, and only those inside the list
                        // pass.
                        for (int i = 0; i < 60; i++)
                        {
                            int index1 = optionQuoteCollection.PutsAtTheMoneyIndexList[tenorDate1.Tenor] + (i - 19);
                            if (index1 >= 0 && index1 < putsPremiums1.Count)
                            {
                                PremiumBidAsk putPremium1 = putsPremiums1[index1];
                                double putPremiumAsk1 = putPremium1.PremiumAsk;
                                // Leg one needs a positive ask to be priced.
                                if (putPremiumAsk1 > 0)
                                {
                                    // The tenor list is walked again for leg two, and a fresh
                                    // settings service is fetched for each tenor.
                                    foreach (PremiumTenorDate tenorDate2 in optionQuoteCollection.ConfiguredTenors(input.Symbol))
                                    {
                                        EvtaTro.Tools.Common.Services.FxPricesSettings.IPricesSettingsService settings2 = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, tenorDate2.Tenor);
                                        double daysToExpire2 = settings2.GetDaysToExpire(input.Properties.TargetDate);
                                        atTheMoney = settings2.GetAtTheMoney();
                                        // A strictly larger day count is required, which rules out
                                        // the same tenor and any earlier one. The atTheMoney
                                        // variable now holds the second tenor's level, and leg
                                        // one's check was already made with its own value.
                                        if (daysToExpire1 < daysToExpire2 && daysToExpire2 > 0 && atTheMoney > 0)
                                        {
                                            List<PremiumBidAsk> putsPremiums2 = optionQuoteCollection.PutsPremiumTenorList[tenorDate2.Tenor];
                                            // Same -19 to +40 window, taken around the second
                                            // tenor's own at-the-money index.
                                            for (int j = 0; j < 60; j++)
                                            {
                                                int index2 = optionQuoteCollection.PutsAtTheMoneyIndexList[tenorDate2.Tenor] + (j - 19);
                                                if (index2 >= 0 && index2 < putsPremiums2.Count)
                                                {
                                                    PremiumBidAsk putPremium2 = putsPremiums2[index2];
                                                    double putPremiumBid2 = putPremium2.PremiumBid;
                                                    // Debit, e.g. 3.10 ask - 2.60 bid = 0.50.
                                                    double netPremium = putPremiumAsk1 - putPremiumBid2;
                                                    // With a floor of 4 and a debit of 0.50, the margin
                                                    // is 4. The candidate then needs
                                                    // input.Properties.Risk above 4, no matter how small
                                                    // the debit is.
                                                    double dayTradingRequiredMargin = System.Math.Max(samDataMarginPercent, netPremium);
                                                    if (netPremium > 0 && dayTradingRequiredMargin < input.Properties.Risk)
                                                    {
                                                        double strike1 = putPremium1.Strike;
                                                        // Put target quote for leg one's strike and tenor. A
                                                        // zero Strike ends the candidate.
                                                        PremiumBidAsk targetPutPremium1 = optionQuoteCollection.GetPutsTargetPremiumBidAsk(strike1, tenorDate1.Tenor);
                                                        if (targetPutPremium1.Strike != 0)
                                                        {
                                                            double strike2 = putPremium2.Strike;
                                                            PremiumBidAsk targetPutPremium2 = optionQuoteCollection.GetPutsTargetPremiumBidAsk(strike2, tenorDate2.Tenor);
                                                            if (targetPutPremium2.Strike != 0)
                                                            {
                                                                // Target value is leg one's target bid minus leg
                                                                // two's target ask.
                                                                double netStrike = targetPutPremium1.PremiumBid - targetPutPremium2.PremiumAsk;
                                                                // Arguments follow the order leg one (tenor, expiry,
                                                                // ask, strike), leg two (tenor, expiry, bid,
                                                                // strike), then debit, margin and target value.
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
