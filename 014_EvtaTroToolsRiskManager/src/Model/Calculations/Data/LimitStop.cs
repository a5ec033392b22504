/*
 * Marks a filled price as a limit or a stop, with Undefined meaning neither, which is also the
 * default value of zero.
 */
namespace EvtaTro.Tools.RiskManager.Model.Calculations.Data
{
  public enum LimitStop
  {
    Undefined,
    Limit,
    Stop
  }
}
