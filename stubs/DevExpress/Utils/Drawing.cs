// Stand-in for DevExpress.Utils.Drawing of the DevExpress WinForms library (not the vendor's code): drawing arguments and caches.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace DevExpress.Utils.Drawing
{
    public enum ObjectState { Normal = 0, Hot = 1, Pressed = 2, Disabled = 4, Selected = 8 }

    public class GraphicsCache : IDisposable
    {
        public GraphicsCache(Graphics g) { Graphics = g; }
        public GraphicsCache(System.Windows.Forms.PaintEventArgs e) { Graphics = e.Graphics; }
        public Graphics Graphics { get; set; }
        public void DrawString(string s, Font font, Brush brush, Rectangle r, StringFormat sf) => Graphics.DrawString(s, font, brush, r, sf);
        public void FillRectangle(Brush brush, Rectangle r) => Graphics.FillRectangle(brush, r);
        /// <summary>
        /// A new brush on every call; the DevExpress cache instead hands out a brush that it keeps
        /// and owns.
        /// </summary>
        public Brush GetSolidBrush(Color color) => new SolidBrush(color);
        public Pen GetPen(Color color) => new Pen(color);
        // Fonts are made once for each font and style and shared by every cache.
        static readonly Dictionary<Tuple<Font, FontStyle>, Font> fonts = new Dictionary<Tuple<Font, FontStyle>, Font>();
        public Font GetFont(Font font, FontStyle style)
        {
            lock (fonts)
            {
                var key = Tuple.Create(font, style);
                if (!fonts.TryGetValue(key, out var made)) fonts[key] = made = new Font(font, style);
                return made;
            }
        }
        public void Dispose() { }
    }

    public class GraphicsInfo
    {
        Bitmap bmp;
        Graphics g;
        public Graphics AddGraphics(Graphics graphics)
        {
            if (graphics != null) return g = graphics;
            bmp = new Bitmap(1, 1);
            return g = Graphics.FromImage(bmp);
        }
        public void ReleaseGraphics() { if (bmp != null) { g.Dispose(); bmp.Dispose(); bmp = null; } g = null; }
    }

    public class ObjectInfoArgs
    {
        public ObjectInfoArgs() { }
        public ObjectInfoArgs(GraphicsCache cache) { Cache = cache; }
        public GraphicsCache Cache { get; set; }
        public Graphics Graphics { get => Cache?.Graphics; set { if (Cache == null) Cache = new GraphicsCache(value); else Cache.Graphics = value; } }
        public Rectangle Bounds { get; set; }
        public ObjectState State { get; set; }
    }

    public class ObjectPainter
    {
        /// <summary>
        /// Draws nothing in this stub, whereas DevExpress painters draw the object within e.Bounds.
        /// </summary>
        public virtual void DrawObject(ObjectInfoArgs e) { }
        public virtual Rectangle CalcBoundsByClientRectangle(ObjectInfoArgs e) => Rectangle.Inflate(e.Bounds, 2, 2);
    }

    public class BorderPainter : ObjectPainter { }

    public static class BackgroundPaintHelper
    {
        public static Color DefaultDisabledColor { get; set; } = SystemColors.Control;
    }
}
