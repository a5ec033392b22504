/*
 * Read-only analysis results: an Underlying array plus a two-dimensional grid per measure.
 * Intrinsic, P/L, theta, value and vega each have an extra Currency variant.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
	public interface IStrategyOptimizerAnalysisData
	{
		double[] Underlying { get; }
		double[,] DeltaAnalysis { get; }
		double[,] GammaAnalysis { get; }
		double[,] IntrinsicAnalysis { get; }
		double[,] IntrinsicAnalysisCurrency { get; }
		double[,] PLAnalysis { get; }
		double[,] PLAnalysisCurrency { get; }
		double[,] ThetaAnalysis { get; }
		double[,] ThetaAnalysisCurrency { get; }
		double[,] ValueAnalysis { get; }
		double[,] ValueAnalysisCurrency { get; }
		double[,] VegaAnalysis { get; }
		double[,] VegaAnalysisCurrency { get; }
		double[,] RoRAnalysis { get; }
	}
}
