/*
 * Declares the calculation entry point for the risk manager. It reads actual and simulated
 * positions, calculates positions, risk and summaries, and saves simulated positions, reporting
 * results through the four events. Filter updates can be suspended and resumed around batches of
 * changes. IsPricingActive can only be set, never read.
 */
using System;
using EvtaTro.Tools.Common.Calculations;
using EvtaTro.Tools.RiskManager.Model.Data.Positions;

namespace EvtaTro.Tools.RiskManager.Model.Calculations
{
  public interface IRiskManagerCalculationsFacade
  {
    event EventHandler<PositionsFilteredEventArgs> PositionsFiltered;
    event EventHandler<PositionCalculatedEventArgs> PositionCalculated;
    event EventHandler<TotalCalculatedEventArgs> TotalCalculated;
    event EventHandler<SummaryCalculatedEventArgs> SummaryCalculated;

    int NumberOfActualPositions { get; }
    int NumberOfSimulatedPositions { get; }
    bool IsPricingActive { set; }

    void SuspendFilterUpdates();
    void ResumeFilterUpdates();
    
    void FilterAll();

    void ReadSimulatedPositions();
    void ReadActualPositions();

    void CalculateSimulatedPosition(int index, Common.Data.Position position);
    void CalculatePosition(Common.Data.Position position);
    void CalculatePositions();
    void CalculateRisk();
    void SaveSimulatedPositions();
    void CalculateSummary();
    void CalculatePositionsForPricing();

    NearByCalculator Calculator { get; }
  }

}
