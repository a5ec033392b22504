// Stand-in for Software FX ChartFX 7 financial extension (ChartFX.WinForms.Financial): keeps price display, studies and drawings; computes and draws nothing.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Xml.Linq;

namespace ChartFX.WinForms.Financial
{
    public enum PriceDisplay { Line, HighLowClose, OpenHighLowClose, Candlestick, HiLowClose = HighLowClose, OpenHiLowClose = OpenHighLowClose }
    public enum ShowPanesTitle { WhenMultiPane }

    public enum AnalyticalStudy
    {
        AverageTrueRange, BollingerBands, CommodityChannelIndex, DetrendedPriceOscillator, Envelope, MassIndex, Momentum,
        MovingAverage, MovingAverageMedium, MovingAverageLong, MovingAverageConvergenceDivergence, PercentualRateOfVariation,
        Performance, RateOfVariation, RelativeStrengthIndex, StandardDeviation, Stochastic, Trix, VerticalHorizontalFilter,
        VolatilityChaikins, WilliamsR,
        PercentualRateOfChange = PercentualRateOfVariation, RateOfChange = RateOfVariation, Stochastics = Stochastic, ChaikinsVolatility = VolatilityChaikins,
    }

    public enum AnalyticalDrawing
    {
        Gann, FibonacciArcs, FibonacciFan, FibonacciRetracements, FibonacciTimeZones, MidpointTirone, MeanTirone,
        SpeedResistanceLines, QuadrantLines, TrendLine,
    }

    public class Study
    {
        internal Study(AnalyticalStudy type) { Type = type; }
        public AnalyticalStudy Type { get; }
        public bool Visible { get; set; } = true;
        public Axis AxisY { get; } = new Axis();
    }

    public class Studies
    {
        readonly List<Study> list = new List<Study>();
        public Study Add(AnalyticalStudy type) { var s = new Study(type); list.Add(s); return s; }
        public Study FindStudy(AnalyticalStudy type) => list.FirstOrDefault(s => s.Type == type);
        public void Remove(Study study) => list.Remove(study);
        internal IEnumerable<Study> All => list;
        internal void Clear() => list.Clear();
    }

    public class LineAttributes
    {
        public Color Color { get; set; }
    }

    public class DrawingFeature
    {
        internal DrawingFeature(AnalyticalDrawing type) { Type = type; }
        public AnalyticalDrawing Type { get; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public LineAttributes Line { get; } = new LineAttributes();
    }

    public class Drawings
    {
        readonly List<DrawingFeature> list = new List<DrawingFeature>();
        public DrawingFeature Add(AnalyticalDrawing type) { var d = new DrawingFeature(type); list.Add(d); return d; }
        public void Clear() => list.Clear();
    }

    public class Analytical
    {
        public Studies Studies { get; } = new Studies();
        public Drawings Drawings { get; } = new Drawings();
        public PriceDisplay PriceDisplay { get; set; } = PriceDisplay.Candlestick;
        public string PriceTitleMask { get; set; }
    }

    public class Gallery
    {
        public Analytical Analytical { get; } = new Analytical();
    }

    public class DataBindingSettings
    {
        public int OpenSeries { get; set; }
        public int HighSeries { get; set; }
        public int LowSeries { get; set; }
        public int CloseSeries { get; set; }
        public bool Default4SeriesHaveVolume { get; set; }
    }

    /// <summary>Financial extension of a chart; its price display and studies go into the chart's XML export and come back on import.</summary>
    public class Financial
    {
        Chart chart;
        public Gallery Gallery { get; } = new Gallery();
        public DataBindingSettings DataBindingSettings { get; } = new DataBindingSettings();
        public ShowPanesTitle ShowPanesTitle { get; set; }

        public Chart Chart
        {
            get => chart;
            set
            {
                if (chart != null) { chart.Exporting -= Save; chart.Importing -= Load; }
                chart = value;
                if (chart != null) { chart.Exporting += Save; chart.Importing += Load; }
            }
        }

        void Save(XElement root) => root.Add(new XElement("Financial", new XAttribute("PriceDisplay", Gallery.Analytical.PriceDisplay),
            Gallery.Analytical.Studies.All.Select(s => new XElement("Study", new XAttribute("Type", s.Type), new XAttribute("Visible", s.Visible)))));

        void Load(XElement root)
        {
            var f = root.Element("Financial");
            if (f == null) return;
            var a = Gallery.Analytical;
            a.PriceDisplay = (PriceDisplay)Enum.Parse(typeof(PriceDisplay), (string)f.Attribute("PriceDisplay"));
            a.Studies.Clear();
            foreach (var s in f.Elements("Study"))
                a.Studies.Add((AnalyticalStudy)Enum.Parse(typeof(AnalyticalStudy), (string)s.Attribute("Type"))).Visible = (bool)s.Attribute("Visible");
        }
    }
}
