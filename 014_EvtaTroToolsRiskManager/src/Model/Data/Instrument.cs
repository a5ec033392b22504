/*
 * Lists instrument groupings. All, CashAndCalls and CashAndPuts are aliases that share their
 * counterparts' values.
 */
namespace EvtaTro.Tools.RiskManager.Model.Data
{
  public enum Instrument
  {
    AllTrades,
    Cash,
    Options,
    Calls,
    Puts,
    CashPlusCalls,
    CashPlusPuts,
    All = AllTrades, CashAndCalls = CashPlusCalls, CashAndPuts = CashPlusPuts
  }
}
