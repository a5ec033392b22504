/*
 * Names the four tabs: positions, risk table, risk graph and pricing.
 */
namespace EvtaTro.Tools.RiskManager.View.Data
{
  public enum RiskManagerTab
  {
    Positions,
    RiskTable,
    RiskGraph,
    Pricing
  }
}
