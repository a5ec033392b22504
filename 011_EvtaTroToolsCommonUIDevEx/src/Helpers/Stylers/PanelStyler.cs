/*
 * Applies window back color, font and text color to a PanelControl's appearance, then the
 * configured look and feel.
 */
using DevExpress.XtraEditors;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    class PanelStyler : Styler<PanelControl>
    {
        protected override void ApplyStyleCore(PanelControl panelControl)
        {
            ApplyStyleToAppearance(panelControl.Appearance);
            SetLookAndFeel(panelControl, true);
        }
    }
}
