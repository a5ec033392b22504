/*
 * Holds one row of the analysis table: an underlying price and nine numeric values, which can be
 * set by name or by zero-based column index.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
	public class AnalysisTableRow
	{
		public double Underlying { get; set; }

		/// <summary>
		/// Write-only: index 0 sets Value1 and so on up to index 8, which sets Value9, matching
		/// NUM_VALUE_COLUMNS; any other index is ignored without error.
		/// </summary>
		public double this[int index]
		{
			set
			{
				switch (index)
				{
					case 0:
						Value1 = value;
						break;
					case 1:
						Value2 = value;
						break;
					case 2:
						Value3 = value;
						break;
					case 3:
						Value4 = value;
						break;
					case 4:
						Value5 = value;
						break;
					case 5:
						Value6 = value;
						break;
					case 6:
						Value7 = value;
						break;
					case 7:
						Value8 = value;
						break;
					case 8:
						Value9 = value;
						break;
					
				}
			}
		}

		public double Value1 { get; set; }

		public double Value2 { get; set; }

		public double Value3 { get; set; }
		
		public double Value4 { get; set; }

		public double Value5 { get; set; }

		public double Value6 { get; set; }

		public double Value7 { get; set; }

		public double Value8 { get; set; }

		public double Value9 { get; set; }

		public AnalysisTableRow() { }
	}
}
