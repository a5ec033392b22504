/*
 * Searches short straddles for each configured tenor: a call and a put sold at the same strike,
 * both at their bids. Strikes come from the call list, and the put at each strike is looked up by
 * value. A missing put, or a missing target quote on either side, is reported as Strike 0 and
 * skips that strike. The cash outlay is the margin Last × margin percent / 100, checked against
 * Risk once before any tenor is tried.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core
{
	public class ShortStraddleStrategy : StraddleStrategy
	{
		public override StrategyType StrategyType
		{
			get
			{
				return Strategies.StrategyType.ShortStraddle;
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
			// If the margin alone reaches Risk, no tenor or strike is tried.
			double cash3 = input.Properties.Last * EvtaTroTraderService.GetSAMDataMarginPercent(input.Symbol) / 100d;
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
				var pricesSettings = EvtaTroTraderService.GetPricesSettingsService(input.Symbol, ptd.Tenor);
				var daysToExpire = pricesSettings.GetDaysToExpire(input.Properties.TargetDate);
				var atTheMonet = pricesSettings.GetAtTheMoney();
				if (daysToExpire <= 0d || atTheMonet <= 0d)
				{
					continue;
				}
				// Walks 60 call strikes from 19 below the at-the-money index to 40 above it; the
				// bound check skips those outside the call list.
				for (int i = 0; i < 60; i++)
				{
					int index = optionQuoteCollection.CallsAtTheMoneyIndexList[ptd.Tenor] + i - 19;
					if (index < 0 || index >= calls.Count)
					{
						continue;
					}
					PremiumBidAsk call = calls[index];
					double strike = call.Strike;
					PremiumBidAsk pe2 = optionQuoteCollection.GetPutsPremiumBidAsk(strike, ptd.Tenor);
					if (pe2.Strike == 0d)
					{
						continue;
					}
					// cash1 is the negated sum of both bids and must be below zero. For example,
					// bids 2.0 and 1.5 give -3.5, while two zero bids are skipped.
					double cash1 = -call.PremiumBid - pe2.PremiumBid;
					if (cash1 >= 0d)
					{
						continue;
					}
					PremiumBidAsk target = optionQuoteCollection.GetCallsTargetPremiumBidAsk(strike, ptd.Tenor);
					if (target.Strike == 0d)
					{
						continue;
					}
					PremiumBidAsk target2 = optionQuoteCollection.GetPutsTargetPremiumBidAsk(strike, ptd.Tenor);
					if (target2.Strike == 0d)
					{
						continue;
					}
					// The call and put bids are passed unsigned. The last argument is the negated
					// sum of both target asks.
					CreateAndCheckResult(ptd.Tenor, ptd.ExpirationDate, strike, call.PremiumBid, pe2.PremiumBid, cash1, cash3, -target.PremiumAsk - target2.PremiumAsk);
				}
			}
		}
	}
}
