/*
 * Base for all strategies: each subclass reports its StrategyType and implements Optimize over the
 * quote collection. Candidates become SOResults through CreateResult and are offered through
 * CheckSOResult to a ranked array in SharedState.
 */
using System;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
	public abstract class Strategy : IStrategy
	{
		public abstract StrategyType StrategyType { get;}

		public abstract void Optimize(SOInput input, OptionQuoteParameterCollection optionQuoteCollection);

		public EvtaTro.Tools.Common.Services.EvtaTroTrader.IEvtaTroTraderService EvtaTroTraderService { protected get; set; }

		public StrategyOptimizerSharedState SharedState { private get; set; }

		/// <summary>
		/// Keeps SharedState.SOResults in descending RateOfReturn order at a fixed length: a
		/// tradeable result that beats the last entry goes after any equal ones, and the last entry
		/// drops off. Example: rates 5, 3, 1 with a new 4 give j = 1, then 5, 3, 3 after the shift
		/// and 5, 4, 3 after the write.
		/// </summary>
		protected void CheckSOResult(SOResult usrSOResult)
		{
			if (!usrSOResult.Tradeable)
				return;

			int cmp = SharedState.SOResults.Length - 1;
			if (usrSOResult.RateOfReturn <= SharedState.SOResults[cmp].RateOfReturn)
				return;

			int j;
			// Stays within the array because the new rate is already known to exceed the last
			// entry's.
			for (j = 0; usrSOResult.RateOfReturn <= SharedState.SOResults[j].RateOfReturn; j++)
			{
			}

			for (int i = cmp; i >= j + 1; i--)
			{
				SharedState.SOResults[i] = SharedState.SOResults[i - 1];
			}

			SharedState.SOResults[j] = usrSOResult;
		}

		protected double Premium(SOInput input, double last, double strike, string tenor,
			DateTime valDate, bool call, bool bid)
		{
			AnalysisFormulaFactory factory = new AnalysisFormulaFactory(
				EvtaTroTraderService, input.Symbol,
				input.Properties.Domestic,
				input.Properties.Foreign,
				input.Properties.Factor);
			return factory.CreatePremium().Calculate(
				last, strike, tenor, valDate, call, bid);
		}

		protected SOResult CreateResult(double entry, double risk, double value)
		{
			SOResult result = new SOResult();

			result.Strategy = StrategyType;

			result.Entry = entry;
			result.Risk = risk;

			// Example: entry 2, value 3 and risk 4 give profit 1 and rate 0.25; a zero risk yields
			// an infinite or NaN rate under double division.
			double profitLoss = value - entry;
			result.Value = value;
			result.ProfitLoss = profitLoss;
			result.RateOfReturn = profitLoss / risk;

			return result;
		}
	}
}
