/*
 * Declares the read-only view of a symbol selection that position filtering and summary
 * calculations are given.
 */
namespace EvtaTro.Tools.RiskManager.Model.Calculations.Data
{
  public interface ISymbolFilter
  {
    string ShortSymbol { get; }
    string LongSymbol { get; }
    bool IsAllSymbol { get; }
    bool IsSummarySymbol { get; }
    bool IsForSummaryCalculation { get; }
  }
}
