/*
 * Searches short strangles for each configured tenor: one call above the call at-the-money index
 * and one put below the put at-the-money index, both sold at their bids. Every call/put pair with
 * target quotes on both sides is passed on. The pair count is therefore calls after the
 * at-the-money index times puts before it, not a fixed window. The margin cash3 is Last × margin
 * percent / 100, and it stops the whole search if it reaches Risk. Tenors missing calls, puts,
 * days to the target date, or a positive at-the-money value are skipped.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
	public class ShortStrangleStrategy : StrangleStrategy
	{
		public override StrategyType StrategyType
		{
			get
			{
				return Strategies.StrategyType.ShortStrangle;
			}
		}

		protected override bool IsLeg1Long
		{
			get
			{
				return false;
			}
		}

		protected override bool IsLeg2Long
		{
			get
			{
				return false;
			}
		}

		public override void Optimize(Data.SOInput input, OptionQuoteParameterCollection optionQuoteCollection)
		{
			var cash3 = input.Properties.Last * EvtaTroTraderService.GetSAMDataMarginPercent(input.Symbol) / 100d;
			if (cash3 >= input.Properties.Risk)
			{
				return;
			}
			foreach (var ptd in optionQuoteCollection.ConfiguredTenors(input.Symbol))
			{
				var calls = optionQuoteCollection.CallsPremiumTenorList[ptd.Tenor];
				if (calls.Count < 1)
				{
					continue;
				}
				var puts = optionQuoteCollection.PutsPremiumTenorList[ptd.Tenor];
				if (puts.Count < 1)
				{
					continue;
				}
				var psService = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, ptd.Tenor);
				var daysToExpire = psService.GetDaysToExpire(input.Properties.TargetDate);
				var atTheMonet = psService.GetAtTheMoney();
				if (daysToExpire <= 0d || atTheMonet <= 0d)
				{
					continue;
				}
				var index1 = optionQuoteCollection.CallsAtTheMoneyIndexList[ptd.Tenor];
				var index2 = optionQuoteCollection.PutsAtTheMoneyIndexList[ptd.Tenor];
				// Starts one strike past the call at-the-money index and runs to the end of the
				// call list.
				for (var i = index1 + 1; i < calls.Count; i++)
				{
					// This guard only matters when the call at-the-money index is below -1.
					// Otherwise the loop bounds already keep i inside the list.
					if (i < 0 || i >= calls.Count)
					{
						continue;
					}
					var callPremiumBidAsk = calls[i];
					var callStrike = callPremiumBidAsk.Strike;
					var callTarget = optionQuoteCollection.GetCallsTargetPremiumBidAsk(callStrike, ptd.Tenor);
					if (callTarget.Strike == 0.0)
					{
						continue;
					}
					// j < index2 takes only the puts before the put at-the-money index. An index
					// of 0 or less yields no puts, and the guard clips any part beyond the list.
					for (var j = 0; j < index2; j++)
					{
						if (j < 0 || j >= puts.Count)
						{
							continue;
						}
						var putPremiumBidAsk = puts[j];
						var putStrike = putPremiumBidAsk.Strike;
						var putTarget = optionQuoteCollection.GetPutsTargetPremiumBidAsk(putStrike, ptd.Tenor);
						if (putTarget.Strike == 0.0)
						{
							continue;
						}
						// Both premiums are negated bids and cash1 is their sum. For example, bids
						// 1.2 and 0.8 give -2.0. The pair is passed on without a sign or Risk
						// check on cash1.
						var premiumLeg = -callPremiumBidAsk.PremiumBid;
						var premiumLeg2 = -putPremiumBidAsk.PremiumBid;
						var cash1 = premiumLeg + premiumLeg2;
						CreateAndCheckResult(ptd.Tenor, ptd.ExpirationDate, premiumLeg, callStrike, premiumLeg2, putStrike, cash1, cash3, -callTarget.PremiumAsk - putTarget.PremiumAsk);
					}
				}
			}
		}
	}
}
