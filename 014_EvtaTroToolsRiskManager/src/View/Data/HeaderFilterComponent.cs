/*
 * Identifies the header controls that filter the view. The short names after RiskDataTypeCombo are
 * aliases with the same values as the control names, so a switch statement cannot list both forms
 * as separate case labels.
 */
namespace EvtaTro.Tools.RiskManager.View.Data
{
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
    RiskDataTypeCombo,
    Volatility = VolatilityTextBox, Date = DateTimePicker, Last = LastCheckBox, Tenor = TenorCombo, Instrument = InstrumentCombo,
    Trade = TradeCombo, Customer = CustomerCombo, Office = OfficeCombo, Pending = PendingCheckBox, RiskDataType = RiskDataTypeCombo
  }

}
