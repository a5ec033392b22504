/*
 * Applies a symbol filter to simulated positions, actual positions or both. SuspendUpdates and
 * ResumeUpdates form a pair that can bracket a batch of filter changes.
 */
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;

namespace EvtaTro.Tools.RiskManager.Model.Calculations.Utils
{
  public interface IPositionsFilterer
  {
    void FilterSimulated(ISymbolFilter filter);
    void FilterActual(ISymbolFilter filter);
    void FilterAll(ISymbolFilter filter);
    void SuspendUpdates();
    void ResumeUpdates();
  }
}
