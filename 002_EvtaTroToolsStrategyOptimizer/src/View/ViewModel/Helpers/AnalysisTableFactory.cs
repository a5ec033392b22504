using System;
using System.Collections.Generic;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.View.ViewModel.Helpers
{
	/// <summary>
	/// Builds the analysis table of one result: a row per underlying with its values at the nine
	/// dates; TargetPriceRow is the row nearest the target price.
	/// </summary>
	public class AnalysisTableFactory
	{
		private readonly IList<IStrategyOptimizerAnalysisData> m_Data;

		public AnalysisTableFactory() : this(null) { }

		public AnalysisTableFactory(IList<IStrategyOptimizerAnalysisData> data)
		{
			m_Data = data;
		}

		public AnalysisTable CreateTable(int row, AnalysisType analysisType, double targetPrice)
		{
			var data = AnalysisGrids.GetRow(m_Data, row);
			if (data == null)
				return AnalysisTable.Empty;

			var grid = AnalysisGrids.Get(data, analysisType);
			var table = new AnalysisTable();
			for (var i = 0; i < data.Underlying.Length; i++)
			{
				var tableRow = new AnalysisTableRow { Underlying = data.Underlying[i] };
				for (var j = 0; j < AnalysisTable.NUM_VALUE_COLUMNS && j < grid.GetLength(1); j++)
					tableRow[j] = grid[i, j];
				table.AddRow(tableRow);

				if (Math.Abs(data.Underlying[i] - targetPrice) < Math.Abs(data.Underlying[table.TargetPriceRow] - targetPrice))
					table.TargetPriceRow = i;
			}
			return table;
		}
	}
}
