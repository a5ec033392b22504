/*
 * Carries a symbol together with its strategy optimizer settings as one input.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
	public class SOInput
	{
		public string Symbol { get; set; }

		public IStrategyOptimizerProperties Properties { get; set; }
	}
}
