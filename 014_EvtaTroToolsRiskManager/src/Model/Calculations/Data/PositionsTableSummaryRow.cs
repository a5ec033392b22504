/*
 * Holds the totals shown for the positions grid. Quantity is a long, so summed quantities get a
 * wider range than a single row's int. Clear returns every total to null.
 */
namespace EvtaTro.Tools.RiskManager.Model.Calculations.Data
{
  public class PositionsTableSummaryRow
  {
    public long? Quantity { get; set; }
    public double? Delta { get; set; }
    public double? Gamma { get; set; }
    public double? Theta { get; set; }
    public double? Vega { get; set; }
    public double? Premium { get; set; }
    public double? Intrinsic { get; set; }
    public double? PL { get; set; }

    public void Clear()
    {
      Quantity = null;
      Delta = null;
      Gamma = null;
      Theta = null;
      Vega = null;
      Premium = null;
      Intrinsic = null;
      PL = null;
    }
  }
}
