/*
 * Attaches the shared main style controller to a LabelControl and applies the configured look and
 * feel.
 */
using DevExpress.XtraEditors;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    class LabelStyler : Styler<LabelControl>
    {
        protected override void ApplyStyleCore(LabelControl control)
        {
            control.StyleController = MainStyleController;
            SetLookAndFeel(control, true);
        }
    }
}
