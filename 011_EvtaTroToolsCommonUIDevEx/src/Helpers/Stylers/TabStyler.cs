/*
 * Styles a tab control by applying the common appearance to the control, its page headers and its
 * page client areas, then setting its look and feel.
 */
using DevExpress.XtraTab;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    internal class TabStyler : Styler<XtraTabControl>
    {
        protected override void ApplyStyleCore(XtraTabControl tabControl)
        {
            ApplyStyleToAppearance(tabControl.Appearance);
            ApplyStyleToAppearance(tabControl.AppearancePage.Header);
            ApplyStyleToAppearance(tabControl.AppearancePage.PageClient);

            SetLookAndFeel(tabControl, true);
        }
    }
}
