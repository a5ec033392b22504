/*
 * Supplies the choices for the positions grid editors (types, buy/sell, symbols and tenors) and
 * also provides CreateSimulatedTenors.
 */
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.RiskManager.View.ViewModel
{
  public interface IPositionsTableInfoProvider
  {
    LookUpEditItem<Types>[] TypesItems { get; }
    LookUpEditItem<BuySell>[] BuySellItems { get; }
    SymbolData[] GridSymbols { get; }
    TenorData[] Tenors { get; }

		void CreateSimulatedTenors();
	}
}
