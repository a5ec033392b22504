/*
 * Gives each of seven upper pane input controls a distinct enum value.
 */
namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls.UpperPane {

    /// <summary>
    /// Values run from 0 to 6 in declaration order, so reordering renumbers them.
    /// </summary>
    public enum UpperPaneControl {
        VolatilityTextBox,
        DateTimePicker,
        LastCheckBox,
        TenorCombo,
        InstrumentCombo,
        TradeCombo,
        CustomerCombo,
    }
}
