/*
 * Editor kind for a setting; the other names alias TextEdit or SpinEdit.
 */
namespace EvtaTro.Tools.Common.UI.Controls.Settings
{
    public enum SettingsInputMode
    {
        NotSpecified,
        TextEdit,
        SpinEdit,
        DataBinding = TextEdit, Static = TextEdit,
        Value = SpinEdit, FocusedValues = SpinEdit
    }
}
