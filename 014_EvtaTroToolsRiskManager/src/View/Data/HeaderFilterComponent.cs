namespace EvtaTro.Tools.RiskManager.View.Data
{
  /// <summary>
  /// Header controls that filter the view.
  /// </summary>
  public enum HeaderFilterComponent
  {
    VolatilityTextBox,
    DateTimePicker,
    LastCheckBox,
    TenorCombo,
    InstrumentCombo,
    TradeCombo,
    CustomerCombo,
    OfficeCombo,
    PendingCheckBox,
    RiskDataTypeCombo
  }

}
