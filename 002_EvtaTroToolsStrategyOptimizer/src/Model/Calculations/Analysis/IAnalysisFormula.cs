/*
 * Contract for a per-option value, computed from strike, tenor and call/put flags or from a ready
 * quote.
 */
using System;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis
{
	public interface IAnalysisFormula
	{
		double Calculate(double last, double strike, string Tenor, DateTime valDate, bool isCall, bool isBid);
		double Calculate(FxBPricesInterfaces.IOptionQuote optionQuote, bool isBid);
	}
}
