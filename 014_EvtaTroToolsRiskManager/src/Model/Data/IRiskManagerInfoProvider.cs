/*
 * Exposes the current header selections and settings that calculations read: person type, symbols,
 * tenor, date, volatility, customer, office, instrument and the Last and Pending check boxes,
 * along with positions, scenarios and the display format. CreateSymbolFilterFor turns a chosen
 * symbol into the ISymbolFilter that position filtering takes, and its flag selects summary
 * calculation. IncludeActual and IncludeSimulated tell which position sets take part, and
 * GetCalculator supplies a NearByCalculator.
 */
using System;
using System.Collections.Generic;
using BridgeTraderInterfaces;
using EvtaTro.Tools.Common.Calculations;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;
using EvtaTro.Tools.RiskManager.Model.Data.Positions;
using EvtaTro.Tools.RiskManager.Model.Data.Scenario;
using EvtaTro.Tools.RiskManager.View.Data;

namespace EvtaTro.Tools.RiskManager.Model.Data
{
  public interface IRiskManagerInfoProvider
  {
    PersonType PersonType { get; }
    
    SymbolData[] HeaderSymbols { get; }
    SymbolData SelectedHeaderSymbol { get; }

    TenorData SelectedHeaderTenor { get; }

    Settings ModifiedSettings { get; }
    PositionsContainer Positions { get; }
    ScenarioContainer Scenarios { get; }

    DateTime HeaderDate { get; }
    bool CheckBoxLastChecked { get; }
    bool CheckBoxPendingChecked { get; }
    double HeaderVolatility { get; }
    IBTAccount BaseAccount { get; }
    CustomerData SelectedHeaderCustomer { get; }
    OfficeData SelectedHeaderOffice { get; }
    IEnumerable<KeyValuePair<long, long[]>> VisibleCustomers { get; }
    bool RequiredMarginVisible { get; }
    string ActiveCustomer { get; }
    InstrumentData SelectedHeaderInstrument { get; }

	  ISymbolFilter CreateSymbolFilterFor(SymbolData symbol, bool isSummaryCalculation);

	  bool IsRealSymbolSelected { get; }
	  bool IsSummarySymbolSelected { get; }

    bool IncludeActual { get; }
    bool IncludeSimulated { get; }

    DoubleFormat DoubleFormat { get; }

    NearByCalculator GetCalculator();
  }
}
