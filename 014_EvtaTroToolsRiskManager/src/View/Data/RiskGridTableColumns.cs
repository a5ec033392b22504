/*
 * Numbers the risk grid columns, matching RiskTableRow's values except for USDDelta.
 */
namespace EvtaTro.Tools.RiskManager.View.Data
{
  public enum RiskGridTableColumns 
  {
    Underlying,
    Delta,
    Gamma,
    Theta,
    Vega,
    Premium,
    Intrinsic,
    ProfitLoss,
    IncPremium,
    IncPL,
    RequiredMargin
  }
}
