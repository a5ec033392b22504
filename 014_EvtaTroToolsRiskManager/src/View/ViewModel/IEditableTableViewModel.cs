/*
 * Declares the view model behind the editable positions grid. Its change handlers receive a row
 * index and the new cell value, and property changes are reported through INotifyPropertyChanged.
 * CanEditColumn and CanEditRowCell decide whether editing is allowed, and CanEditRowCell also
 * returns editor properties and an optional column to focus. TenorEditMode chooses how the tenor
 * editor behaves for a given row.
 */
using System;
using System.ComponentModel;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;
using EvtaTro.Tools.RiskManager.View.Data;

namespace EvtaTro.Tools.RiskManager.View.ViewModel
{
  public interface IEditableTableViewModel : INotifyPropertyChanged
  {
    bool IsEditable { get; }

    void OnBuySellChanged(int rowIndex, BuySell buySell);
    void OnSymbolChanged(int rowIndex, SymbolData symbol);
    void OnTenorChanged(int rowIndex, TenorData tenor);
    void OnTenorChanged(int rowIndex, DateTime tenor);
    void OnTypeChanged(int rowIndex, Types type);
    void OnQuantityChanged(int rowIndex, int quantity);
    void OnFilledPriceChanged(int rowIndex, double filled);
    void OnStrikeChanged(int rowIndex, double strike);

    bool CanEditColumn(PositionsTableColumns column);
    bool CanEditRowCell(
      PositionsTableRow row,
      PositionsTableColumns column, 
      out EditorProperties properties,
      out PositionsTableColumns? columnToFocus);
    LookUpDateEditMode TenorEditMode(int rowIndex);
  }

}
