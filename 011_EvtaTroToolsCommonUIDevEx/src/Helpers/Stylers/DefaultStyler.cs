/*
 * Styles any DevExpress BaseControl with the basic style controller, which sets font and text
 * color but no background, plus the configured look and feel.
 */
using DevExpress.XtraEditors;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    class DefaultStyler : Styler<BaseControl>
    {
        protected override void ApplyStyleCore(BaseControl baseControl)
        {
            baseControl.StyleController = BasicStyleController;
            SetLookAndFeel(baseControl, true);
        }
    }
}
