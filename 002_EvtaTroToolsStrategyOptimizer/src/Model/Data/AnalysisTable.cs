/*
 * Holds a list of AnalysisTableRow items, a caption for each of the nine value columns, and the
 * index of a marked target-price row.
 */
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
	public class AnalysisTable: TableData<AnalysisTableRow>
	{
		public static readonly AnalysisTable Empty = new AnalysisTable();

		public const int NUM_VALUE_COLUMNS = 9;
		/// <summary>
		/// Valid indexes are 0 to 8; any other index throws IndexOutOfRangeException.
		/// </summary>
		private readonly string[] captions = new string[NUM_VALUE_COLUMNS];

		public string GetValueColumnCaption(int columnIndex)
		{
			return captions[columnIndex];
		}

		public void SetValueColumnCaption(int columnIndex, string caption)
		{
			captions[columnIndex] = caption;
		}

		public int TargetPriceRow { get; set; }

		public AnalysisTable() { }
	}
}
