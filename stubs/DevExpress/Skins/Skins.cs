// Stand-in for DevExpress.Skins of the DevExpress WinForms library (not the vendor's code): skins are empty, painting a skin element draws nothing.
using System.Collections.Generic;
using System.Drawing;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;

namespace DevExpress.Skins
{
    public class SkinImage
    {
        /// <summary>
        /// This always gives an empty collection; in DevExpress it holds the images the skin
        /// defines for the element.
        /// </summary>
        public ImageCollection GetImages() => new ImageCollection();
    }

    public class SkinElement
    {
        public SkinImage Image { get; } = new SkinImage();
    }

    public class Skin
    {
        readonly Dictionary<string, SkinElement> elements = new Dictionary<string, SkinElement>();
        public SkinElement this[string name] => elements.TryGetValue(name, out var e) ? e : elements[name] = new SkinElement();
    }

    public static class GridSkins
    {
        public const string SkinSmartFilterButton = "SmartFilterButton";
        public const string SkinSortShape = "SortShape";
        static readonly Skin skin = new Skin();
        public static Skin GetSkin(UserLookAndFeel lookAndFeel) => skin;
    }

    public class SkinElementInfo : ObjectInfoArgs
    {
        public SkinElementInfo(SkinElement element, Rectangle bounds) { Element = element; Bounds = bounds; }
        public SkinElement Element { get; }
        public int ImageIndex { get; set; }
    }

    public class SkinElementPainter : ObjectPainter
    {
        public static SkinElementPainter Default { get; } = new SkinElementPainter();
    }
}
