/*
 * Contract for an optimizer run: Calculate turns an input, a language service and a run date into
 * output, alongside the NearByCalculator in use.
 */
using System;
using EvtaTro.Tools.Common.Calculations;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Logging;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations
{
	public interface IStrategyOptimizerCalc
	{
		NearByCalculator NearByCalculator { get; }
		StrategyOptimizerCalculatorOutput Calculate(StrategyOptimizerCalculatorInput input, ILanguageService languageService, DateTime runDate);
	}
}
