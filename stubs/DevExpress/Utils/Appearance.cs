// Stand-in for the DevExpress.Utils part of the DevExpress WinForms library (not the vendor's code): appearances, formats, enums.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using DevExpress.Utils.Drawing;

namespace DevExpress.Utils
{
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum WordWrap { Default, Wrap, NoWrap }
    public enum Trimming { Default, None, Character, Word, EllipsisCharacter, EllipsisWord, EllipsisPath }
    public enum DefaultBoolean { True, False, Default }
    public enum FormatType { None, Numeric, DateTime, Custom }
    public enum EditorShowMode { Default, MouseDown, MouseUp, Click, MouseDownFocused }

    public class AppearanceOptions
    {
        internal AppearanceObject Owner;
        bool back, fore, font, text, border;
        void Set(ref bool f, bool v) { f = v; Owner?.OnChanged(); }
        public bool UseBackColor { get => back; set => Set(ref back, value); }
        public bool UseForeColor { get => fore; set => Set(ref fore, value); }
        public bool UseFont { get => font; set => Set(ref font, value); }
        public bool UseTextOptions { get => text; set => Set(ref text, value); }
        public bool UseBorderColor { get => border; set => Set(ref border, value); }
    }

    public class TextOptions
    {
        internal AppearanceObject Owner;
        HorzAlignment h; Trimming t; WordWrap w;
        public HorzAlignment HAlignment { get => h; set { h = value; Owner?.OnChanged(); } }
        public WordWrap WordWrap { get => w; set { w = value; Owner?.OnChanged(); } }
        public Trimming Trimming { get => t; set { t = value; Owner?.OnChanged(); } }

        /// <summary>
        /// WordWrap is not used, and every Trimming except None becomes EllipsisCharacter;
        /// DevExpress honours the chosen wrapping and trimming.
        /// </summary>
        internal StringFormat GetStringFormat() => new StringFormat
        {
            Alignment = h == HorzAlignment.Far ? StringAlignment.Far : h == HorzAlignment.Center ? StringAlignment.Center : StringAlignment.Near,
            LineAlignment = StringAlignment.Center,
            Trimming = t == Trimming.None ? StringTrimming.None : StringTrimming.EllipsisCharacter,
        };
    }

    /// <summary>Colours, font and text layout of one visual element; Changed tells the owner to reapply.</summary>
    public class AppearanceObject
    {
        Color back = Color.Empty, back2 = Color.Empty, fore = Color.Empty, border = Color.Empty;
        Font font;
        LinearGradientMode gradient;
        public event EventHandler Changed;

        public AppearanceObject()
        {
            Options = new AppearanceOptions { Owner = this };
            TextOptions = new TextOptions { Owner = this };
        }

        internal void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);

        public AppearanceOptions Options { get; }
        public TextOptions TextOptions { get; }
        public Color BackColor { get => back; set { back = value; OnChanged(); } }
        public Color BackColor2 { get => back2; set { back2 = value; OnChanged(); } }
        public Color ForeColor { get => fore; set { fore = value; OnChanged(); } }
        public Color BorderColor { get => border; set { border = value; OnChanged(); } }
        public Font Font { get => font ?? System.Windows.Forms.Control.DefaultFont; set { font = value; OnChanged(); } }
        public LinearGradientMode GradientMode { get => gradient; set { gradient = value; OnChanged(); } }
        public Brush GetForeBrush(GraphicsCache cache) => cache.GetSolidBrush(fore.IsEmpty ? SystemColors.ControlText : fore);
        public Brush GetBackBrush(GraphicsCache cache) => cache.GetSolidBrush(back.IsEmpty ? SystemColors.Window : back);
        public Pen GetBackPen(GraphicsCache cache) => cache.GetPen(back.IsEmpty ? SystemColors.ControlDark : back);
        public Font GetFont() => Font;

        public void Assign(AppearanceObject source)
        {
            back = source.back; back2 = source.back2; fore = source.fore; border = source.border; font = source.font; gradient = source.gradient;
            Options.UseBackColor = source.Options.UseBackColor; Options.UseForeColor = source.Options.UseForeColor;
            Options.UseFont = source.Options.UseFont; Options.UseTextOptions = source.Options.UseTextOptions;
            Options.UseBorderColor = source.Options.UseBorderColor;
            TextOptions.HAlignment = source.TextOptions.HAlignment; TextOptions.Trimming = source.TextOptions.Trimming;
            OnChanged();
        }

        public void FillRectangle(GraphicsCache cache, Rectangle bounds)
        {
            if (back.IsEmpty) return;
            using (Brush b = back2.IsEmpty || bounds.Width <= 0 || bounds.Height <= 0 ? (Brush)new SolidBrush(back) : new LinearGradientBrush(bounds, back, back2, gradient))
                cache.Graphics.FillRectangle(b, bounds);
        }

        public void DrawString(GraphicsCache cache, string text, Rectangle bounds) => DrawString(cache, text, bounds, GetForeBrush(cache));

        public void DrawString(GraphicsCache cache, string text, Rectangle bounds, Brush foreBrush)
        {
            using (var sf = TextOptions.GetStringFormat()) cache.Graphics.DrawString(text, Font, foreBrush, bounds, sf);
        }
    }

    public class FormatInfo
    {
        FormatType formatType;
        string formatString = "";
        internal event EventHandler Changed;
        public FormatType FormatType { get => formatType; set { formatType = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public string FormatString { get => formatString; set { formatString = value ?? ""; Changed?.Invoke(this, EventArgs.Empty); } }
        public IFormatProvider Format { get; set; }

        public string GetDisplayText(object value)
        {
            if (value == null || value is DBNull) return "";
            if (FormatType == FormatType.None || string.IsNullOrEmpty(FormatString)) return Convert.ToString(value);
            string f = FormatString.Contains("{") ? FormatString : "{0:" + FormatString + "}";
            try { return string.Format(Format ?? System.Globalization.CultureInfo.CurrentCulture, f, value); } catch (FormatException) { return Convert.ToString(value); }
        }
    }

    public class DXMouseEventArgs : System.Windows.Forms.MouseEventArgs
    {
        public DXMouseEventArgs(System.Windows.Forms.MouseButtons buttons, int clicks, int x, int y, int delta) : base(buttons, clicks, x, y, delta) { }
        public bool Handled { get; set; }
        public static DXMouseEventArgs GetMouseArgs(System.Windows.Forms.MouseEventArgs e) => e as DXMouseEventArgs ?? new DXMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta);
    }

    public class ToolTipController : System.ComponentModel.Component
    {
        /// <summary>
        /// Does nothing here; DevExpress's ToolTipController hides the hint it is showing.
        /// </summary>
        public void HideHint() { }
    }
}

namespace DevExpress.Utils.Paint
{
    /// <summary>Only imported by callers; it anchors the namespace.</summary>
    public static class XPaint { }
}

namespace DevExpress.Utils
{
    public class ImageCollection : System.ComponentModel.Component
    {
        public System.Collections.Generic.List<System.Drawing.Image> Images { get; } = new System.Collections.Generic.List<System.Drawing.Image>();
    }
}
