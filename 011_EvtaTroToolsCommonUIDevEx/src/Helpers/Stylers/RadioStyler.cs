/*
 * Applies window back color, font and text color to a RadioGroup's editor appearance, then the
 * configured look and feel.
 */
using DevExpress.XtraEditors;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    class RadioStyler : Styler<RadioGroup>
    {
        protected override void ApplyStyleCore(RadioGroup radioControl)
        {
            ApplyStyleToAppearance(radioControl.Properties.Appearance);
            SetLookAndFeel(radioControl, true);
        }
    }
}
