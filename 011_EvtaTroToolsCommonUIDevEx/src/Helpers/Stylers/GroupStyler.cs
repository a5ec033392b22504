/*
 * Applies window back color, font and text color to both the caption and body appearances of a
 * GroupControl, then the configured look and feel.
 */
using DevExpress.XtraEditors;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    class GroupStyler : Styler<GroupControl>
    {
        protected override void ApplyStyleCore(GroupControl control)
        {
            ApplyStyleToAppearance(control.AppearanceCaption);
            ApplyStyleToAppearance(control.Appearance);
            SetLookAndFeel(control, true);
        }
    }
}
