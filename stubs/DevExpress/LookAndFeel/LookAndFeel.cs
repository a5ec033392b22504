// Stand-in for DevExpress.LookAndFeel of the DevExpress WinForms library (not the vendor's code): look-and-feel settings are kept, never painted.
using System;
using System.Drawing;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors.Drawing;

namespace DevExpress.LookAndFeel
{
    public enum LookAndFeelStyle { Flat, UltraFlat, Style3D, Office2003, Skin }
    public enum ActiveLookAndFeelStyle { Flat, UltraFlat, Style3D, Office2003, WindowsXP, Skin }

    public class UserLookAndFeel
    {
        public bool UseDefaultLookAndFeel { get; set; } = true;
        public bool UseWindowsXPTheme { get; set; }
        public LookAndFeelStyle Style { get; set; } = LookAndFeelStyle.Skin;
        /// <summary>
        /// The skin name is ignored and Style only becomes Skin; DevExpress switches to the named
        /// skin.
        /// </summary>
        public void SetSkinStyle(string skinName) => Style = LookAndFeelStyle.Skin;
        public UserLookAndFeel ActiveLookAndFeel => this;
        public ActiveLookAndFeelStyle ActiveStyle => UseWindowsXPTheme ? ActiveLookAndFeelStyle.WindowsXP : (ActiveLookAndFeelStyle)Enum.Parse(typeof(ActiveLookAndFeelStyle), Style.ToString());
    }

    public interface ISupportLookAndFeel
    {
        UserLookAndFeel LookAndFeel { get; }
    }

    public class BaseLookAndFeelPainters
    {
        public EditorButtonPainter Button { get; } = new EditorButtonPainter();
    }

    public static class LookAndFeelPainterHelper
    {
        static readonly BaseLookAndFeelPainters painters = new BaseLookAndFeelPainters();
        public static BaseLookAndFeelPainters GetPainter(ActiveLookAndFeelStyle style) => painters;
    }
}
