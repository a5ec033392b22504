/*
 * Holds one line of the risk table: greeks, premium, intrinsic and P/L values at one underlying
 * price. RequiredMargin is nullable, so a missing margin can be told apart from a margin of zero.
 */
namespace EvtaTro.Tools.RiskManager.Model.Calculations.Data
{
  public class RiskTableRow
  {
    public double Underlying { get; set; }

    public double Delta { get; set; }
    public double Gamma { get; set; }
    public double Theta { get; set; }
    public double Vega { get; set; }
    public double Premium { get; set; }
    public double Intrinsic { get; set; }
    public double ProfitLoss { get; set; }
    public double IncPremium { get; set; }
    public double IncPL { get; set; }
    public double? RequiredMargin { get; set; }
    public double USDDelta { get; set; }
  }
}
