/*
 * Contract for a calculator that turns optimizer input into output for a run date, with a language
 * service, and exposes its NearByCalculator.
 */
using System;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations
{
	public interface IStrategyOptimizerCalc
	{
		StrategyOptimizerCalculatorOutput Calculate(StrategyOptimizerCalculatorInput input, EvtaTro.Tools.Common.Services.Language.ILanguageService languageService, DateTime runDate);
		EvtaTro.Tools.Common.Calculations.NearByCalculator NearByCalculator { get; }
	}
}
