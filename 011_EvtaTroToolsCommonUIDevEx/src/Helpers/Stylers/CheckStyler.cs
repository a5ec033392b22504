/*
 * Attaches the shared main style controller to a CheckEdit, which supplies window back color, font
 * and text color, then applies the look and feel.
 */
using DevExpress.XtraEditors;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    class CheckStyler : Styler<CheckEdit>
    {
        protected override void ApplyStyleCore(CheckEdit checkEdit)
        {
            checkEdit.StyleController = MainStyleController;
            SetLookAndFeel(checkEdit, true);
        }
    }
}
