// Stand-in for Software FX ChartFX 7 for WinForms (ChartFX.WinForms): a control that keeps its data and settings; the chart itself is not drawn.
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml.Linq;
using ChartFX.WinForms.Adornments;

namespace ChartFX.WinForms
{
    [Flags] public enum ChartStyles { None = 0, GroupLabels = 1 }
    [Flags] public enum AxisStyles { None = 0, Break = 1, ShowAdjacent = 2 }
    public enum AxisFormat { None, Date, DateTime, Time }
    public enum MarkerShape { None }
    public enum FieldUsage { XValue, Value, Groups }
    public enum FileFormat { Xml, Bitmap, Metafile, Text }
    [Flags] public enum FileContents { All = 0xFFFF }
    public enum HitType { ChartArea, Patch, CustomGridLine, AxisY, ChartDockable }

    public class ValueFormat
    {
        public AxisFormat Format { get; set; }
        public int Decimals { get; set; }
    }

    public class CustomGridLine
    {
        public CustomGridLine() { }
        public CustomGridLine(double value, string text) { Value = value; Text = text; }
        public double Value { get; set; }
        public string Text { get; set; }
        public bool ShowLine { get; set; } = true;
        public bool ShowText { get; set; } = true;
    }

    public class Axis
    {
        internal Chart Owner;
        public bool Visible { get; set; } = true;
        public Color TextColor { get; set; }
        public ValueFormat LabelsFormat { get; } = new ValueFormat();
        public ValueFormat DataFormat { get; } = new ValueFormat();
        public AxisStyles Style { get; set; }
        public bool ForceZero { get; set; } = true;
        public List<CustomGridLine> CustomGridLines { get; } = new List<CustomGridLine>();
    }

    public class AxisX : Axis
    {
        /// <summary>Pixels per point across the main pane.</summary>
        public double PixelsPerUnit => Owner.MainPane.BoundingRectangle.Width / (double)Math.Max(1, Owner.Data.Points);
    }

    public class AxisY : Axis
    {
        /// <summary>Value at a pixel row of the main pane, scaled over the lowest and highest value in the data.</summary>
        public double PixelToValue(int pixel)
        {
            // In this stub the pixel is mapped linearly between the lowest and highest value in
            // the bound data, not over the axis scale that ChartFX lays out, so ForceZero, custom
            // minimum and maximum and axis breaks play no part. An empty table gives the range 0
            // to 1.
            var r = Owner.MainPane.BoundingRectangle;
            var (min, max) = Owner.Data.Range();
            return max - (pixel - r.Y) * (max - min) / Math.Max(1, r.Height);
        }
    }

    public class Pane
    {
        internal Chart Owner;
        public double Proportion { get; set; }
        public bool Visible { get; set; } = true;
        public Rectangle BoundingRectangle
        {
            // This stub takes the plot area as the client rectangle less fixed margins (50 pixels
            // left and right, 30 top and bottom), where ChartFX computes it from its titles, axes,
            // legend and other docked elements.
            get { var c = Owner.ClientRectangle; return new Rectangle(c.X + 50, c.Y + 30, Math.Max(0, c.Width - 100), Math.Max(0, c.Height - 60)); }
        }
    }

    public class TitleDockable
    {
        public string Text { get; set; }
        public Font Font { get; set; }
        public Color TextColor { get; set; }
    }

    public class FieldMap
    {
        public FieldMap(string name, FieldUsage usage) { Name = name; Usage = usage; }
        public string Name { get; }
        public FieldUsage Usage { get; }
    }

    public class DataSourceSettings
    {
        public List<FieldMap> Fields { get; } = new List<FieldMap>();
    }

    public class RandomData
    {
        public int Points { get; set; }
        public int Series { get; set; }
    }

    public class Element
    {
        public bool Visible { get; set; }
        public Color TextColor { get; set; }
    }

    public class AllSeries
    {
        public MarkerShape MarkerShape { get; set; }
    }

    /// <summary>Chart values read from the bound table through its field maps; X values of dates are OLE Automation dates.</summary>
    public class ChartData
    {
        readonly Chart owner;
        internal ChartData(Chart owner) { this.owner = owner; }

        DataTable Table => owner.DataSource as DataTable;
        IEnumerable<DataRow> Rows => Table?.Rows.Cast<DataRow>().Where(r => r.RowState != DataRowState.Deleted) ?? Enumerable.Empty<DataRow>();
        string[] Fields(FieldUsage u) => owner.DataSourceSettings.Fields.Where(f => f.Usage == u).Select(f => f.Name).ToArray();

        public int Points => Rows.Count();

        public double X(int series, int point)
        {
            var name = Fields(FieldUsage.XValue).FirstOrDefault();
            var v = name == null ? (object)point : Rows.ElementAt(point)[name];
            return v is DateTime d ? d.ToOADate() : Convert.ToDouble(v);
        }

        internal (double, double) Range()
        {
            var values = Rows.SelectMany(r => Fields(FieldUsage.Value).Select(f => r[f])).Where(v => v != DBNull.Value).Select(Convert.ToDouble).ToList();
            return values.Count == 0 ? (0, 1) : (values.Min(), values.Max());
        }

        internal string AsText()
        {
            var sb = new StringBuilder();
            var cols = owner.DataSourceSettings.Fields.Where(f => f.Usage != FieldUsage.Groups).Select(f => f.Name).ToArray();
            sb.AppendLine(string.Join("\t", cols));
            foreach (var r in Rows) sb.AppendLine(string.Join("\t", cols.Select(c => r[c])));
            return sb.ToString();
        }
    }

    public class Printer
    {
        readonly Chart owner;
        readonly PageSettings settings = new PageSettings();
        internal Printer(Chart owner) { this.owner = owner; }

        PrintDocument Document()
        {
            var doc = new PrintDocument { DefaultPageSettings = settings };
            doc.PrintPage += (s, e) => { using (var b = owner.Snapshot()) e.Graphics.DrawImage(b, e.MarginBounds.Location); };
            return doc;
        }

        public void Print() => Document().Print();
        public void PageSetup() { using (var d = new PageSetupDialog { PageSettings = settings }) d.ShowDialog(owner); }
        public void PrintPreview() { using (var d = new PrintPreviewDialog { Document = Document() }) d.ShowDialog(owner); }
        public void PrintDialog()
        {
            var doc = Document();
            using (var d = new System.Windows.Forms.PrintDialog { Document = doc }) if (d.ShowDialog(owner) == DialogResult.OK) doc.Print();
        }
    }

    public class HitTestEventArgs : MouseEventArgs
    {
        public HitTestEventArgs(MouseEventArgs e, HitType hitType, object obj, Point absoluteLocation) : base(e.Button, e.Clicks, e.X, e.Y, e.Delta)
        {
            HitType = hitType; Object = obj; AbsoluteLocation = absoluteLocation;
        }
        public HitType HitType { get; }
        public object Object { get; }
        public Point AbsoluteLocation { get; }
    }

    /// <summary>
    /// Chart control: keeps data source, field maps, axes, titles and extensions as set; paints only its first title
    /// and message text. Mouse events carry a hit test that tells the plot area (ChartArea) from the rest.
    /// </summary>
    public class Chart : Control, System.ComponentModel.ISupportInitialize
    {
        readonly Dictionary<string, string> messages = new Dictionary<string, string>();

        public Chart()
        {
            Data = new ChartData(this);
            AxisX = new AxisX { Owner = this };
            AxisY = new AxisY { Owner = this };
            MainPane = new Pane { Owner = this };
            Printer = new Printer(this);
            SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
        }

        public object DataSource { get; set; }
        public DataSourceSettings DataSourceSettings { get; } = new DataSourceSettings();
        public ChartData Data { get; }
        public RandomData RandomData { get; } = new RandomData();
        public AxisX AxisX { get; }
        public AxisY AxisY { get; }
        public Pane MainPane { get; }
        public IEnumerable<Pane> Panes => new[] { MainPane };
        public List<TitleDockable> Titles { get; } = new List<TitleDockable>();
        public List<object> Extensions { get; } = new List<object>();
        public AllSeries AllSeries { get; } = new AllSeries();
        public Element LegendBox { get; } = new Element { Visible = true };
        public Element DataGrid { get; } = new Element();
        public Element ToolBar { get; } = new Element();
        public Printer Printer { get; }
        public ChartStyles ExtraStyle { get; set; }
        public FileContents FileContents { get; set; } = FileContents.All;
        public GradientBackground Background { get; set; }
        public SimpleBorder Border { get; set; }
        public Color PlotAreaColor { get; set; }
        public string Palette { get; set; }
        public bool Zoom { get; set; }
        public bool ContextMenus { get; set; } = true;

        internal event Action<XElement> Exporting, Importing;

        public void BeginInit() { }
        public void EndInit() { }
        public void SetMessageText(string id, string text) { messages[id] = text; Invalidate(); }

        /// <summary>Copies the chart to the clipboard: its data as text, or a picture of the control.</summary>
        public void Export(FileFormat format)
        {
            if (format == FileFormat.Text) Clipboard.SetText(Data.AsText());
            else using (var b = Snapshot()) Clipboard.SetImage(b);
        }

        /// <summary>Writes the chart's settings, and those its extensions add, as XML; Import reads them back.</summary>
        public void Export(FileFormat format, Stream stream)
        {
            // This stub saves only the legend and data grid visibility, plus whatever Exporting
            // handlers add, and ignores the format argument; ChartFX writes the whole chart in the
            // chosen format.
            var root = new XElement("Chart", new XAttribute("LegendBox", LegendBox.Visible), new XAttribute("DataGrid", DataGrid.Visible));
            Exporting?.Invoke(root);
            var w = new StreamWriter(stream);
            new XDocument(root).Save(w);
            w.Flush();
        }

        public void Import(FileFormat format, Stream stream)
        {
            var root = XDocument.Load(stream).Root;
            LegendBox.Visible = (bool?)root.Attribute("LegendBox") ?? LegendBox.Visible;
            DataGrid.Visible = (bool?)root.Attribute("DataGrid") ?? DataGrid.Visible;
            Importing?.Invoke(root);
            Invalidate();
        }

        internal Bitmap Snapshot()
        {
            var b = new Bitmap(Math.Max(1, Width), Math.Max(1, Height));
            DrawToBitmap(b, new Rectangle(0, 0, b.Width, b.Height));
            return b;
        }

        /// <summary>
        /// This stub draws no series, axes, gridlines or legend, unlike ChartFX. It paints only the
        /// first title at the top-left and, when the bound table has no rows and a "NoData" message
        /// was set, that message centred, so printing and snapshots show no more than this.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var title = Titles.FirstOrDefault();
            if (title?.Text != null) TextRenderer.DrawText(e.Graphics, title.Text, title.Font ?? Font, new Point(4, 4), title.TextColor.IsEmpty ? ForeColor : title.TextColor);
            if (Data.Points == 0 && messages.TryGetValue("NoData", out var msg))
                TextRenderer.DrawText(e.Graphics, msg, Font, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
        }

        HitTestEventArgs Hit(MouseEventArgs e)
        {
            var grid = CustomGridLinesHit(e.Y);
            var type = grid != null ? HitType.CustomGridLine : MainPane.BoundingRectangle.Contains(e.Location) ? HitType.ChartArea
                : e.X < MainPane.BoundingRectangle.X ? HitType.AxisY : HitType.ChartDockable;
            return new HitTestEventArgs(e, type, grid ?? (type == HitType.AxisY ? (object)AxisY : null), e.Location);
        }

        CustomGridLine CustomGridLinesHit(int y)
        {
            if (Data.Points == 0) return null;
            double lo = AxisY.PixelToValue(y + 3), hi = AxisY.PixelToValue(y - 3);
            return AxisY.CustomGridLines.FirstOrDefault(g => g.ShowLine && g.Value >= lo && g.Value <= hi);
        }

        public new event EventHandler<HitTestEventArgs> MouseDown, MouseUp, MouseMove;
        protected override void OnMouseDown(MouseEventArgs e) { base.OnMouseDown(e); MouseDown?.Invoke(this, Hit(e)); }
        protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); MouseUp?.Invoke(this, Hit(e)); }
        protected override void OnMouseMove(MouseEventArgs e) { base.OnMouseMove(e); MouseMove?.Invoke(this, Hit(e)); }
    }
}

namespace ChartFX.WinForms.Adornments
{
    public enum GradientType { VerticalCenter }
    public enum SimpleBorderType { Simple }

    public class GradientBackground
    {
        public GradientBackground(GradientType type) { Type = type; }
        public GradientType Type { get; }
        public Color[] Colors { get; } = new Color[2];
        public float[] Position { get; } = new float[3];
    }

    public class SimpleBorder
    {
        public SimpleBorder(SimpleBorderType type, Color color) { Type = type; Color = color; }
        public SimpleBorderType Type { get; }
        public Color Color { get; }
    }
}

namespace ChartFX.WinForms.Annotation
{
    public class AnnotationObject
    {
        public bool Visible { get; set; } = true;
        public bool AllowMove { get; set; } = true;
        public bool AllowModify { get; set; } = true;
        public Rectangle Bounds { get; set; }
    }

    public class AnnotationBalloon : AnnotationObject
    {
        public string Text { get; set; }
    }

    /// <summary>Chart extension holding annotation objects.</summary>
    public class Annotations
    {
        public List<AnnotationObject> List { get; } = new List<AnnotationObject>();
        public bool EnableUI { get; set; }
        public AnnotationObject HitTest(int x, int y) => List.LastOrDefault(a => a.Visible && a.Bounds.Contains(x, y));
    }
}
