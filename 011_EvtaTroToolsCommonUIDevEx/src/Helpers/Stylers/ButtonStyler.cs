/*
 * Gives a SimpleButton the common window font and text color, then applies the configured look and
 * feel.
 */
using DevExpress.XtraEditors;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    class ButtonStyler : Styler<SimpleButton>
    {
        protected override void ApplyStyleCore(SimpleButton button)
        {
            button.Font = CommonStyle.styles.window.font.ToCLRFont();
            button.ForeColor = CommonStyle.styles.window.font.foreColor.ToCLRColor();
            SetLookAndFeel(button, true);
        }
    }
}
