namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis
{
	/// <summary>
	/// Reads theta from the option quote.
	/// </summary>
	public class AnalysisTheta : AnalysisGreekValue
	{
		protected override FxBPricesInterfaces.GreekValueTypes GreekType
		{
			get
			{
				return FxBPricesInterfaces.GreekValueTypes.Theta;
			}
		}
	}
}
