using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.View.ViewModel.Helpers
{
	/// <summary>
	/// Picks the [underlying, date] grid that an analysis type shows: the greeks Delta and Gamma and
	/// the rate of return as they are, the other types in currency.
	/// </summary>
	internal static class AnalysisGrids
	{
		public static double[,] Get(IStrategyOptimizerAnalysisData data, AnalysisType type)
		{
			switch (type)
			{
				case AnalysisType.Delta: return data.DeltaAnalysis;
				case AnalysisType.Gamma: return data.GammaAnalysis;
				case AnalysisType.Theta: return data.ThetaAnalysisCurrency;
				case AnalysisType.Vega: return data.VegaAnalysisCurrency;
				case AnalysisType.Premium: return data.ValueAnalysisCurrency;
				case AnalysisType.Intrinsic: return data.IntrinsicAnalysisCurrency;
				case AnalysisType.PL: return data.PLAnalysisCurrency;
				default: return data.RoRAnalysis;
			}
		}

		/// <summary>
		/// The row's data, or null when there is no data or the row is out of range or empty.
		/// </summary>
		public static IStrategyOptimizerAnalysisData GetRow(System.Collections.Generic.IList<IStrategyOptimizerAnalysisData> data, int row)
		{
			if (data == null || row < 0 || row >= data.Count || data[row] is SOResult result && result.IsEmpty)
				return null;
			return data[row];
		}
	}
}
