/*
 * Lists the trade-set choices. ActualAndSimulated is an alias of ActualSimulated, so both convert
 * to the same number.
 */
namespace EvtaTro.Tools.RiskManager.Model.Data
{
  public enum Trade 
  {
    CombinedActualSimulated,
    Combined,
    Actual,
    Simulated,
    CombinedActual,
    CombinedSimulated,
    ActualSimulated,
    ActualAndSimulated = ActualSimulated
  }

}
