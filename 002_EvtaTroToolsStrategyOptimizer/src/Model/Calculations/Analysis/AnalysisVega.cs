namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis
{
	/// <summary>
	/// Reads vega from the option quote.
	/// </summary>
	public class AnalysisVega : AnalysisGreekValue
	{
		protected override FxBPricesInterfaces.GreekValueTypes GreekType
		{
			get
			{
				return FxBPricesInterfaces.GreekValueTypes.Vega;
			}
		}
	}
}
