/*
 * Kinds of analysis value; ProfitLossValue shares PL's numeric value.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
	public enum AnalysisType
	{
		Delta,
		Gamma,
		Theta,
		Vega,
		Premium,
		Intrinsic,
		PL,
		RoR,
		ProfitLossValue = PL
	}
}
