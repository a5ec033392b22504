/*
 * Holds risk table rows on top of TableData. The parameterless constructor sets the underlying
 * format to four decimals. The row-count constructor only calls Resize and does not assign
 * UnderlyingFormat.
 */
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.RiskManager.Model.Calculations.Data
{
  public class RiskTable : TableData<RiskTableRow>
  {
    public RiskTable()
    {
			UnderlyingFormat = DoubleFormat.Format4DecimalPlaces;
    }

		public DoubleFormat UnderlyingFormat { get; internal set; }

    public RiskTable(int numberOfRows)
    {
      Resize(numberOfRows);
    }
  }

}
