/*
 * Output of a run: the optimization table, the analysis data and the analysis dates. NoStrategies
 * is one shared instance with all three left null.
 */
using System;
using System.Collections.Generic;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations
{
	public class StrategyOptimizerCalculatorOutput
	{
		public StrategyOptimizerCalculatorOutput() { }

		public static readonly StrategyOptimizerCalculatorOutput NoStrategies = new StrategyOptimizerCalculatorOutput();

		public StrategyOptimizerTable TableOptimize { get; set; }
		public IList<IStrategyOptimizerAnalysisData> AnalysisData { get; set; }
		public DateTime[] Dates { get; set; }
	}
}
