/*
 * Makes a TextEdit read-only and keeps a white background in its read-only appearance.
 */
using System.Drawing;
using DevExpress.XtraEditors;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    public static class TextBoxHelper
    {
        public static void SetReadOnly(TextEdit textEdit)
        {
            textEdit.Properties.ReadOnly = true;
            textEdit.Properties.AppearanceReadOnly.Options.UseBackColor = true;
            textEdit.Properties.AppearanceReadOnly.BackColor = Color.White;
        }
    }
}
