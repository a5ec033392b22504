/*
 * Tells whether positions are actual, simulated or the two combined.
 */
namespace EvtaTro.Tools.RiskManager.Model.Data.Positions
{
  public enum PositionType
  {
    Actual,
    Simulated,
    Combined
  }
}
