// Stands in for the DevExpress XtraCharts vendor library: a control that keeps its diagram, series, points, lines and titles; no chart is rendered.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.XtraCharts
{
    public enum DashStyle { Empty, Solid, Dash, Dot }
    public enum ScaleType { Numerical, Auto }
    public enum NumericFormat { General, FixedPoint, Number, Currency, Percent }
    public enum FillMode { Empty, Solid, Gradient }
    public enum RectangleGradientMode { TopLeftToBottomRight }
    public enum MarkerKind { Circle }
    public enum ConstantLineTitleAlignment { Near }

    public class LineStyle { public DashStyle DashStyle { get; set; } = DashStyle.Solid; public int Thickness { get; set; } = 1; }
    public class FillOptionsBase { }
    public class RectangleGradientFillOptions : FillOptionsBase { public RectangleGradientMode GradientMode { get; set; } public Color Color2 { get; set; } }
    public class FillStyle
    {
        FillMode mode;
        public FillMode FillMode { get => mode; set { mode = value; Options = value == FillMode.Gradient ? new RectangleGradientFillOptions() : new FillOptionsBase(); } }
        public FillOptionsBase Options { get; private set; } = new FillOptionsBase();
    }
    public class XYDiagramPane { public Color BackColor { get; set; } public FillStyle FillStyle { get; } = new FillStyle(); }
    public class NumericOptions { public NumericFormat Format { get; set; } public int Precision { get; set; } = 2; }
    public class AxisLabel { public int Angle { get; set; } public Font Font { get; set; } = Control.DefaultFont; public Color TextColor { get; set; } }
    public class AxisTitle { public bool Visible { get; set; } public string Text { get; set; } = ""; public Font Font { get; set; } = Control.DefaultFont; public Color TextColor { get; set; } }
    public class Tickmarks { public bool MinorVisible { get; set; } = true; }
    public class GridLines { public bool Visible { get; set; } }

    public class AxisRange
    {
        readonly AxisBase axis;
        object min, max;
        internal AxisRange(AxisBase axis) { this.axis = axis; }
        public bool Auto { get; set; } = true;
        public bool AlwaysShowZeroLevel { get; set; } = true;
        public object MinValue { get => Auto ? axis.DataRange(true) : min; set { min = value; Auto = false; } }
        public object MaxValue { get => Auto ? axis.DataRange(false) : max; set { max = value; Auto = false; } }
    }

    public class ConstantLineTitle { public string Text { get; set; } = ""; public ConstantLineTitleAlignment Alignment { get; set; } public bool ShowBelowLine { get; set; } }

    public class ConstantLine
    {
        public object AxisValue { get; set; }
        public Color Color { get; set; }
        public bool ShowInLegend { get; set; } = true;
        public bool ShowBehind { get; set; }
        public LineStyle LineStyle { get; } = new LineStyle();
        public ConstantLineTitle Title { get; } = new ConstantLineTitle();
    }

    public class Strip
    {
        public Strip(string name, object minValue, object maxValue) { Name = name; MinLimit = minValue; MaxLimit = maxValue; }
        public string Name { get; }
        public object MinLimit { get; }
        public object MaxLimit { get; }
        public Color Color { get; set; }
        public bool ShowInLegend { get; set; } = true;
    }

    public class ChartCollection<T> : List<T>
    {
        public new int Add(T item) { base.Add(item); return Count - 1; }
        public void AddRange(T[] items) => base.AddRange(items);
    }
    public class ConstantLineCollection : ChartCollection<ConstantLine> { }
    public class StripCollection : ChartCollection<Strip> { }

    public abstract class AxisBase
    {
        internal XYDiagram Diagram;
        internal AxisBase() { Range = new AxisRange(this); }
        public AxisRange Range { get; }
        public NumericOptions NumericOptions { get; } = new NumericOptions();
        public AxisLabel Label { get; } = new AxisLabel();
        public AxisTitle Title { get; } = new AxisTitle();
        public Tickmarks Tickmarks { get; } = new Tickmarks();
        public GridLines GridLines { get; } = new GridLines();
        public ConstantLineCollection ConstantLines { get; } = new ConstantLineCollection();
        public StripCollection Strips { get; } = new StripCollection();
        public double GridSpacing { get; set; } = 1;
        public bool GridSpacingAuto { get; set; } = true;
        internal abstract bool IsArgument { get; }
        internal object DataRange(bool min)
        {
            var values = Diagram?.Chart?.Series.SelectMany(s => s.AllPoints()).Select(p => IsArgument ? p.NumericalArgument : p.Values.FirstOrDefault()).ToList();
            if (values == null || values.Count == 0) return 0.0;
            double r = min ? values.Min() : values.Max();
            if (!IsArgument && Range.AlwaysShowZeroLevel) r = min ? Math.Min(r, 0) : Math.Max(r, 0);
            return r;
        }
    }
    public abstract class Axis : AxisBase { }
    public class AxisX : Axis { internal override bool IsArgument => true; }
    public class AxisY : Axis { internal override bool IsArgument => false; }

    public class Diagram { internal ChartControl Chart; }

    public class XYDiagram : Diagram
    {
        public XYDiagram() { AxisX.Diagram = this; AxisY.Diagram = this; }
        public AxisX AxisX { get; } = new AxisX();
        public AxisY AxisY { get; } = new AxisY();
        public XYDiagramPane DefaultPane { get; } = new XYDiagramPane();
        /// <summary>
        /// Only stored; no zooming happens in this stub, unlike DevExpress, where these flags let
        /// the user zoom along the axis.
        /// </summary>
        public bool EnableAxisXZooming { get; set; }
        public bool EnableAxisYZooming { get; set; }
    }

    public class SeriesViewBase : ISupportInitialize { public Color Color { get; set; } public void BeginInit() { } public void EndInit() { } }
    public class MarkerOptions
    {
        public bool Visible { get; set; } = true;
        public bool BorderVisible { get; set; }
        public Color BorderColor { get; set; }
        public FillStyle FillStyle { get; } = new FillStyle();
        public MarkerKind Kind { get; set; }
        public int Size { get; set; } = 8;
    }
    public class PointSeriesView : SeriesViewBase { public MarkerOptions PointMarkerOptions { get; } = new MarkerOptions(); }
    public class LineSeriesView : PointSeriesView { public LineStyle LineStyle { get; } = new LineStyle(); public MarkerOptions LineMarkerOptions => PointMarkerOptions; }
    public class SplineSeriesView : LineSeriesView { }

    public class SeriesLabelBase : ISupportInitialize
    {
        public bool Visible { get; set; } = true;
        public bool LineVisible { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }
    public class PointSeriesLabel : SeriesLabelBase { }
    public class SideBySideBarSeriesLabel : SeriesLabelBase { }

    public class SeriesPoint
    {
        public SeriesPoint() { }
        public SeriesPoint(object argument, params double[] values) { Argument = Convert.ToString(argument, System.Globalization.CultureInfo.InvariantCulture); ArgumentValue = argument; Values = values; }
        public string Argument { get; set; } = "";
        public object ArgumentValue { get; set; }
        public double[] Values { get; set; } = new double[0];
        public double NumericalArgument => ArgumentValue is IConvertible c && !(ArgumentValue is string) ? c.ToDouble(null) : double.TryParse(Argument, out var d) ? d : 0;
    }

    public class SeriesPointCollection : ChartCollection<SeriesPoint> { }
    public class ValueDataMemberCollection : ChartCollection<string> { }

    public class Series : ISupportInitialize
    {
        SeriesViewBase view = new LineSeriesView();
        public Series() { }
        public SeriesViewBase View { get => view; set => view = value ?? new LineSeriesView(); }
        public SeriesLabelBase Label { get; set; } = new PointSeriesLabel();
        public ScaleType ArgumentScaleType { get; set; } = ScaleType.Auto;
        public string ArgumentDataMember { get; set; } = "";
        public object DataSource { get; set; }
        public ValueDataMemberCollection ValueDataMembers { get; } = new ValueDataMemberCollection();
        public SeriesPointCollection Points { get; } = new SeriesPointCollection();
        public void BeginInit() { }
        public void EndInit() { }

        internal IEnumerable<SeriesPoint> AllPoints()
        {
            if (DataSource == null || ValueDataMembers.Count == 0) return Points;
            var list = (DataSource as IListSource)?.GetList() ?? DataSource as IList;
            if (list == null) return Points;
            var props = ListBindingHelper.GetListItemProperties(list);
            var arg = props.Find(ArgumentDataMember, true);
            var vals = ValueDataMembers.Select(m => props.Find(m, true)).ToArray();
            if (arg == null || vals.Any(v => v == null)) return Points;
            return list.Cast<object>().Select(r => new SeriesPoint(arg.GetValue(r), vals.Select(v => Convert.ToDouble(v.GetValue(r))).ToArray()));
        }
    }

    public class SeriesCollection : ChartCollection<Series>
    {
        readonly ChartControl chart;
        internal SeriesCollection(ChartControl chart) { this.chart = chart; }
        public new int Add(Series s) { int i = base.Add(s); chart.OnSeriesAdded(s); return i; }
        public new void AddRange(Series[] s) { foreach (var x in s) Add(x); }
        /// <summary>
        /// Holds nothing back in this stub, unlike DevExpress, where changes wait for EndUpdate;
        /// EndUpdate here only invalidates the control.
        /// </summary>
        public void BeginUpdate() { }
        public void EndUpdate() => chart.Invalidate();
    }

    public class ChartTitle
    {
        public string Text { get; set; } = "";
        public Font Font { get; set; } = Control.DefaultFont;
        public Color TextColor { get; set; }
        public bool Visible { get; set; } = true;
    }
    public class ChartTitleCollection : ChartCollection<ChartTitle> { }

    public class Legend { public bool Visible { get; set; } = true; }

    public class AxisLabelItem
    {
        internal AxisLabelItem(AxisBase axis, object value, string text) { Axis = axis; AxisValue = value; Text = text; }
        public AxisBase Axis { get; }
        public object AxisValue { get; }
        public string Text { get; set; }
        public Color TextColor { get; set; }
    }

    public class CustomDrawAxisLabelEventArgs : EventArgs
    {
        public CustomDrawAxisLabelEventArgs(AxisLabelItem item) { Item = item; }
        public AxisLabelItem Item { get; }
    }
    public delegate void CustomDrawAxisLabelEventHandler(object sender, CustomDrawAxisLabelEventArgs e);

    public class ChartControl : Control, ISupportInitialize
    {
        Diagram diagram;
        public ChartControl() { Series = new SeriesCollection(this); }
        public SeriesCollection Series { get; }
        public Series SeriesTemplate { get; } = new Series();
        public Series[] SeriesSerializable { get => Series.ToArray(); set { Series.Clear(); if (value != null) Series.AddRange(value); } }
        public ChartTitleCollection Titles { get; } = new ChartTitleCollection();
        public Legend Legend { get; } = new Legend();
        public Diagram Diagram { get => diagram; set { diagram = value; if (value != null) value.Chart = this; } }
        /// <summary>
        /// Never raised in this stub; DevExpress raises it for each axis label it draws, so
        /// handlers can change the label's Text and TextColor.
        /// </summary>
        public event CustomDrawAxisLabelEventHandler CustomDrawAxisLabel;

        internal void OnSeriesAdded(Series s)
        {
            // Any first series with a view gets an XYDiagram here, whereas DevExpress picks the
            // diagram type that suits the series view.
            if (diagram == null && !(s.View is null)) Diagram = new XYDiagram();
            Invalidate();
        }

        /// <summary>
        /// Both do nothing in this stub; DevExpress's ChartControl defers its updates between
        /// BeginInit and EndInit.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
    }
}
