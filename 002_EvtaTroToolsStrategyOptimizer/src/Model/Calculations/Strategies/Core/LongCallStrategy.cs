/*
 * Searches long call candidates for each configured tenor of the symbol. A tenor is skipped when
 * it has no calls, no days left to the target date, or no positive at-the-money value. A strike
 * qualifies when its ask premium is positive, below Risk, and a target quote exists at that
 * strike. The ask is passed as both premium and cash outlay, together with the target bid.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
	public class LongCallStrategy : SingleLegStrategy
	{
		public override StrategyType StrategyType
		{
			get
			{
				return Strategies.StrategyType.LongCall;
			}
		}

		protected override bool IsLong
		{
			get
			{
				return true;
			}
		}

		protected override bool IsCall
		{
			get
			{
				return true;
			}
		}

		public override void Optimize(Data.SOInput input, OptionQuoteParameterCollection optionQuoteCollection)
		{
			foreach (var ptd in optionQuoteCollection.ConfiguredTenors(input.Symbol))
			{
				var calls = optionQuoteCollection.CallsPremiumTenorList[ptd.Tenor];
				if (calls.Count < 1)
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
					// The offset i - 19 spans from 19 strikes below to 40 above the at-the-money
					// index. For example, an index of 25 gives 6 to 65, and the bound check clips
					// this to the list.
					var index = optionQuoteCollection.CallsAtTheMoneyIndexList[ptd.Tenor] + i - 19;
					if (index < 0 || index >= calls.Count)
					{
						continue;
					}
					var call = calls[index];
					var premiumAsk2 = call.PremiumAsk;
					var cash1 = premiumAsk2;
					if (premiumAsk2 <= 0d || cash1 >= input.Properties.Risk)
					{
						continue;
					}
					var strike = call.Strike;
					var target = optionQuoteCollection.GetCallsTargetPremiumBidAsk(strike, ptd.Tenor);
					if (target.Strike == 0.0)
					{
						continue;
					}
					CreateAndCheckResult(ptd.Tenor, ptd.ExpirationDate, strike, premiumAsk2, cash1, target.PremiumBid);
				}
			}
		}
	}
}
