/*
 * Turns one optimizer result into chart data. Each series pairs every underlying with one column
 * of the analysis grid chosen by AnalysisGrids. The sigma and spot lines are placed by a
 * HorizontalConstantLineCalculator spanning the underlying range. A row that GetRow rejects yields
 * the shared empty graph.
 */
using System.Collections.Generic;
using EvtaTro.Tools.Common.Calculations;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.View.ViewModel.Helpers
{
	/// <summary>
	/// Builds the analysis chart of one result: one series per even date (0, 2, 4, 6, 8) over the
	/// underlyings, with the 1/2/3-sigma lines and the spot line of the near-by calculator.
	/// </summary>
	public class StrategyOptimizerChartFactory
	{
		private readonly NearByCalculator m_NearByCalculator;
		private readonly IList<IStrategyOptimizerAnalysisData> m_Data;

		/// <summary>
		/// Without data, every CreateGraph call returns StrategyOptimizerGraph.Empty.
		/// </summary>
		public StrategyOptimizerChartFactory(NearByCalculator nearByCalculator) : this(nearByCalculator, null) { }

		public StrategyOptimizerChartFactory(NearByCalculator nearByCalculator, IList<IStrategyOptimizerAnalysisData> data)
		{
			m_NearByCalculator = nearByCalculator;
			m_Data = data;
		}

		public StrategyOptimizerGraph CreateGraph(int row, AnalysisType analysisType)
		{
			var data = AnalysisGrids.GetRow(m_Data, row);
			if (data == null)
				return StrategyOptimizerGraph.Empty;

			var grid = AnalysisGrids.Get(data, analysisType);
			var underlying = data.Underlying;
			var graph = new StrategyOptimizerGraph();
			for (var s = 0; s < StrategyOptimizerGraph.NUM_SERIES; s++)
			{
				// Series s reads column s * 2, so the grid needs at least 2 * (NUM_SERIES - 1) + 1
				// columns.
				for (var i = 0; i < underlying.Length; i++)
					graph[s].Add(new ChartSeriesPoint(underlying[i], grid[i, s * 2]));
			}

			// Reads the first and last underlying as the range, so an empty Underlying array
			// throws here.
			var lines = new HorizontalConstantLineCalculator(m_NearByCalculator, underlying[0], underlying[underlying.Length - 1]);
			// Left lines take negative sigma multiples and right lines positive ones.
			graph.ThreeSigmaLinePair.Left.SetValue(lines.GetLeftLine(-3));
			graph.TwoSigmaLinePair.Left.SetValue(lines.GetLeftLine(-2));
			graph.OneSigmaLinePair.Left.SetValue(lines.GetLeftLine(-1));
			graph.CentralSpotLine.SetValue(lines.GetCentralLine());
			graph.OneSigmaLinePair.Right.SetValue(lines.GetRightLine(1));
			graph.TwoSigmaLinePair.Right.SetValue(lines.GetRightLine(2));
			graph.ThreeSigmaLinePair.Right.SetValue(lines.GetRightLine(3));
			return graph;
		}
	}
}
