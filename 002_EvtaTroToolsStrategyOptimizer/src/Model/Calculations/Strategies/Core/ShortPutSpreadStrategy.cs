/*
 * Searches short put spreads for each configured tenor. Leg 1 is a put sold at its bid and leg 2
 * is a put bought at its ask, both taken from the put list around the at-the-money index. Leg 2
 * always sits at a lower index than leg 1. A pair is kept only when it yields a net credit, its
 * cash2 stays below Risk, and target quotes exist for both strikes. Tenors with no puts, no days
 * to the target date, or no positive at-the-money value are skipped.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
	public class ShortPutSpreadStrategy : PutSpreadStrategy
	{
		public override Strategies.StrategyType StrategyType
		{
			get
			{
				return StrategyType.ShortPutSpread;
			}
		}

		public override void Optimize(EvtaTro.Tools.StrategyOptimizer.Model.Data.SOInput input, OptionQuoteParameterCollection optionQuoteCollection)
		{
			foreach (PremiumTenorDate ptd in optionQuoteCollection.ConfiguredTenors(input.Symbol))
			{
				var puts = optionQuoteCollection.PutsPremiumTenorList[ptd.Tenor];
				if (puts.Count < 1)
				{
					continue;
				}
				var pricesSettings = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, ptd.Tenor);
				double daysToExpire = pricesSettings.GetDaysToExpire(input.Properties.TargetDate);
				double atTheMonet = pricesSettings.GetAtTheMoney();
				if (daysToExpire <= 0d || atTheMonet <= 0d)
				{
					continue;
				}
				for (int i = 0; i < 59; i++)
				{
					// The index walks downward from 20 above the at-the-money index. i runs 0 to
					// 58, giving ATM+20 down to ATM-38. j runs i+1 to 59, so leg 2 reaches ATM-39.
					var index = optionQuoteCollection.PutsAtTheMoneyIndexList[ptd.Tenor] + 20 - i;
					if (index < 0 || index >= puts.Count)
					{
						continue;
					}
					PremiumBidAsk pe1 = puts[index];
					double premiumLeg1 = pe1.PremiumBid;
					if (premiumLeg1 <= 0d)
					{
						continue;
					}
					for (int j = i + 1; j < 60; j++)
					{
						var index2 = optionQuoteCollection.PutsAtTheMoneyIndexList[ptd.Tenor] + 20 - j;
						if (index2 < 0 || index2 >= puts.Count)
						{
							continue;
						}
						PremiumBidAsk pe2 = puts[index2];
						double strikeLeg2 = pe2.Strike;
						double premiumLeg2 = pe2.PremiumAsk;
						double strikeLeg1 = pe1.Strike;

						// cash1 must be negative, meaning a net credit, and cash2 must be below
						// Risk. For example, strikes 100 and 95 with leg-1 bid 3 and leg-2 ask 1
						// give cash1 = -2 and cash2 = 5 - 2 = 3.
						double cash1 = premiumLeg2 - premiumLeg1;
						double cash2 = strikeLeg1 - strikeLeg2 + cash1;
						if (cash1 >= 0d || cash2 >= input.Properties.Risk)
						{
							continue;
						}
						PremiumBidAsk target = optionQuoteCollection.GetPutsTargetPremiumBidAsk(strikeLeg2, ptd.Tenor);
						if (target.Strike == 0d)
						{
							continue;
						}
						PremiumBidAsk target2 = optionQuoteCollection.GetPutsTargetPremiumBidAsk(strikeLeg1, ptd.Tenor);
						if (target2.Strike == 0d)
						{
							continue;
						}
						// cash3 is the leg-2 target bid minus the leg-1 target ask, which reverses
						// each leg's side at the target.
						double cash3 = target.PremiumBid - target2.PremiumAsk;
						CreateAndCheckResult(ptd.Tenor, ptd.ExpirationDate, premiumLeg2, strikeLeg2, premiumLeg1, strikeLeg1, cash1, cash2, cash3);
					}
				}
			}
		}
	}
}
