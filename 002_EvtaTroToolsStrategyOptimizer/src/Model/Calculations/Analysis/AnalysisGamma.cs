/*
 * Names gamma as the Greek that the shared AnalysisGreekValue lookup reads from an option quote.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis
{
	public class AnalysisGamma : AnalysisGreekValue
	{
		protected override FxBPricesInterfaces.GreekValueTypes GreekType
		{
			get
			{
				return FxBPricesInterfaces.GreekValueTypes.Gamma;
			}
		}
	}
}
