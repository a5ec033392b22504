/*
 * Tabs of the optimizer view; TableOptimize and TableAnalysis alias Optimize and Analysis.
 */
namespace EvtaTro.Tools.StrategyOptimizer.View.Data
{
	public enum StrategyOptimizerTab
	{
		Undefined,
		Optimize,
		Analysis,
		TableOptimize = Optimize,
		TableAnalysis = Analysis
	}
}
