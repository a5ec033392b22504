/*
 * Names the fields of a simulated position record in declared order, from order number to symbol,
 * numbered from zero.
 */
namespace EvtaTro.Tools.RiskManager.Model.Calculations.Utils.Simulated
{
  enum SimulatedField
  {
    OrderNumber,
    Product,
    Tenor,
    BuySell,
    PosType,
    Strike,
    Qty,
    FilledPrice,
    OpeningExchRate,
    ContractSize,
    Symbol
  }
}
