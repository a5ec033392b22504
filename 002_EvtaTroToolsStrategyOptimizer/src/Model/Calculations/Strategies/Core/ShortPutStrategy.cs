/*
 * Searches short put candidates for each configured tenor, using a fixed margin amount as the cash
 * outlay for every strike. If that margin already reaches Risk, no tenor is tried at all. Each of
 * up to 60 puts around the at-the-money index that has a target quote is passed on. The bid and
 * the target ask are both negated, the reverse of the signs the long call uses.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
	public class ShortPutStrategy : SingleLegStrategy
	{
		public override StrategyType StrategyType
		{
			get
			{
				return Strategies.StrategyType.ShortPutUnlimitedRisk;
			}
		}

		protected override bool IsLong
		{
			get
			{
				return false;
			}
		}

		protected override bool IsCall
		{
			get
			{
				return false;
			}
		}

		public override void Optimize(Data.SOInput input, OptionQuoteParameterCollection optionQuoteCollection)
		{
			// The margin is Last times the symbol's margin percent divided by 100. For example,
			// Last 1.20 and 5 percent give 0.06.
			double cash3 = input.Properties.Last * EvtaTroTraderService.GetSAMDataMarginPercent(input.Symbol) / 100d;
			if (cash3 >= input.Properties.Risk)
			{
				return;
			}
			foreach (var ptd in optionQuoteCollection.ConfiguredTenors(input.Symbol))
			{
				var puts = optionQuoteCollection.PutsPremiumTenorList[ptd.Tenor];
				if (puts.Count < 1)
				{
					continue;
				}
				var pricesSettings = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, ptd.Tenor);
				var daysToExpire = pricesSettings.GetDaysToExpire(input.Properties.TargetDate);
				var atTheMonet = pricesSettings.GetAtTheMoney();
				if (daysToExpire <= 0d || atTheMonet <= 0d)
				{
					continue;
				}
				for (var i = 0; i < 60; i++)
				{
					var index = optionQuoteCollection.PutsAtTheMoneyIndexList[ptd.Tenor] + i - 19;
					if (index < 0 || index >= puts.Count)
					{
						continue;
					}
					var target = puts[index];
					var strike = target.Strike;
					var target2 = optionQuoteCollection.GetPutsTargetPremiumBidAsk(strike, ptd.Tenor);
					if (target2.Strike == 0.0)
					{
						continue;
					}
					CreateAndCheckResult(ptd.Tenor, ptd.ExpirationDate, strike, -target.PremiumBid, cash3, -target2.PremiumAsk);
				}
			}
		}
	}
}
