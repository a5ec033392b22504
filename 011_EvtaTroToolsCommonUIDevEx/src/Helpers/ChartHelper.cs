/*
 * Builds DevExpress chart series and sets up XY diagram titles, axes, gridlines, zooming, constant
 * lines and strips. The series factories hide labels and use a numeric argument scale, and they
 * produce line, spline or point views. Line and spline series bind to a data source through
 * argument and value member names, while point series are filled from ChartSeriesPoint arrays
 * through UpdateSeries. Several axis setups take their grid spacing or decimal precision from the
 * axis range, which GetMaxMinDifference reads as doubles and reports as 0 when it cannot. Most
 * diagram methods cast to XYDiagram, and GetChartDiagram can force a diagram to exist by adding a
 * blank series. Order matters: SetupGridLines resets both axes to Number format, so it overwrites
 * a format that SetupAxisFormating set earlier.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DevExpress.Utils;
using DevExpress.XtraCharts;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;
using Color = System.Drawing.Color;
using ConstantLine = DevExpress.XtraCharts.ConstantLine;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    public static class ChartHelper
    {
        /// <summary>
        /// Gives a solid, straight line bound to dataSource, with the view colour left unset.
        /// </summary>
        public static Series GetLineViewSeries(string argumentMember, string valueMember, object dataSource)
        {
            return GetLineViewSeries(argumentMember, valueMember, dataSource, DashStyle.Solid, false);
        }

        /// <summary>
        /// Gives an unbound line series for callers that add points later, for example through
        /// UpdateSeries. GetChartDiagram also uses it to make a chart create its diagram.
        /// </summary>
        public static Series GetLineViewSeries()
        {
            return new Series {View = GetLineView(), Label = {Visible = false}};
        }

        public static Series GetLineViewSeries(Color color)
        {
            var series = GetLineViewSeries();
            series.View.Color = color;
            return series;
        }

        /// <summary>
        /// Clears the points first, so repeated calls replace the points instead of adding to them.
        /// Each X becomes the argument and each Y the value, so (2, 5.5) plots 5.5 at argument 2.
        /// </summary>
        public static void UpdateSeries(Series series, ChartSeriesPoint[] points)
        {
            series.Points.Clear();
            series.Points.AddRange(points.Select(p => new SeriesPoint(p.X, p.Y)).ToArray());
        }

        /// <summary>
        /// The colour goes onto the view after the shared builder creates it, because that builder
        /// leaves the colour unset.
        /// </summary>
        public static Series GetLineViewSeries(string argumentMember, string valueMember, object dataSource, Color color)
        {
            var series = GetLineViewSeries(argumentMember, valueMember, dataSource);
            series.View.Color = color;
            return series;
        }

        public static Series GetLineViewSeries(string argumentMember, string valueMember, object dataSource,
            Color color, DashStyle dashStyle)
        {
            var series = GetLineViewSeries(argumentMember, valueMember, dataSource, dashStyle, false);
            series.View.Color = color;
            return series;
        }

        /// <summary>
        /// Works like the coloured line overload, but isSpline is true, so the view is a
        /// SplineSeriesView with the same thickness and marker settings.
        /// </summary>
        public static Series GetSplineViewSeries(string argumentMember, string valueMember, object dataSource,
            Color color, DashStyle dashStyle)
        {
            var series = GetLineViewSeries(argumentMember, valueMember, dataSource, dashStyle, true);
            series.View.Color = color;
            return series;
        }

        /// <summary>
        /// No DataSource is set here. The points are copied in once through UpdateSeries, so later
        /// changes to the array need another UpdateSeries call.
        /// </summary>
        public static Series GetPointViewSeries(string argumentMember, string valueMember,
            ChartSeriesPoint[] points,
            Color color)
        {
            var series = new Series
                             {
                                 View = GetPointView(color),
                                 ArgumentScaleType = ScaleType.Numerical,
                                 ArgumentDataMember = argumentMember,
                                 Label = {Visible = false},
                             };

            series.ValueDataMembers.AddRange(new[] {valueMember});

            UpdateSeries(series, points);

            return series;
        }

        /// <summary>
        /// Shared builder for every bound line and spline series: it sets one argument member and
        /// one value member on a numeric scale.
        /// </summary>
        private static Series GetLineViewSeries(string argumentMember, string valueMember, object dataSource,
            DashStyle dashStyle, bool isSpline)
        {
            var series = new Series
                             {
                                 View = GetLineView(dashStyle, isSpline),
                                 Label = {Visible = false},
                                 ArgumentScaleType = ScaleType.Numerical,
                                 ArgumentDataMember = argumentMember,
                                 DataSource = dataSource
                             };

            series.ValueDataMembers.AddRange(new[] {valueMember});

            return series;
        }

        private static LineSeriesView GetLineView()
        {
            return GetLineView(DashStyle.Solid, false);
        }

        private static LineSeriesView GetLineView(DashStyle dashStyle, bool isSpline)
        {
            // The cast gives both branches one type; SplineSeriesView converts to LineSeriesView,
            // so the settings below apply to either view.
            var view = isSpline ? (LineSeriesView) new SplineSeriesView() : new LineSeriesView();
            view.LineStyle.DashStyle = dashStyle;
            // A thickness of 3 and hidden markers give each line built here the same plain look.
            view.LineStyle.Thickness = 3;
            view.LineMarkerOptions.Visible = false;
            return view;
        }

        private static PointSeriesView GetPointView(Color borderColor)
        {
            var view = new PointSeriesView();
            view.PointMarkerOptions.BorderVisible = true;
            // Goes through SetPointBorderColor, whose type check passes here because the view is a
            // PointSeriesView.
            SetPointBorderColor(view, borderColor);
            view.PointMarkerOptions.FillStyle.FillMode = FillMode.Solid;

            // The series colour is transparent while the marker border carries the given colour;
            // the markers are circles of size 20.
            view.Color = Color.Transparent;
            view.PointMarkerOptions.Kind = MarkerKind.Circle;
            view.PointMarkerOptions.Size = 20;
            return view;
        }

        public static void SetupChartTitle(this ChartControl chart, string text)
        {
            // Needs an XYDiagram, because the cast throws for any other diagram type. The new
            // title copies the X axis title font and colour.
            var diagram = (XYDiagram) chart.Diagram;
            var chartTitle = new ChartTitle
                                 {
                                     Visible = true,
                                     Text = text,
                                     Font = diagram.AxisX.Title.Font,
                                     TextColor = diagram.AxisX.Title.TextColor
                                 };
            // Each call adds another title, but UpdateChartTitle changes only the first one.
            chart.Titles.Add(chartTitle);
        }

        public static void UpdateChartTitle(this ChartControl chart, string text)
        {
            // A chart with no titles is left unchanged instead of failing.
            if (chart.Titles.Count > 0)
            {
                chart.Titles[0].Text = text;
            }
        }

        private static XYDiagram GetChartDiagram(ChartControl control)
        {
            // If there is no XY diagram yet, a blank line series is added and the diagram is read
            // again. The result can still be null, and the blank series stays in the chart.
            var diagram = control.Diagram as XYDiagram;
            if (diagram == null)
            {
                var series = GetLineViewSeries();
                control.Series.Add(series);
                diagram = control.Diagram as XYDiagram;
            }
            return diagram;
        }

        public static void SetupChartAreaGradient(ChartControl control, Color color1, Color color2)
        {
            // When no XY diagram could be obtained, nothing is changed.
            var diagram = GetChartDiagram(control);
            if (diagram != null)
            {
                // The fill mode is set to gradient before Options is read, so the cast below sees
                // gradient options. color1 starts the gradient at the top left and color2 ends it
                // at the bottom right.
                diagram.DefaultPane.FillStyle.FillMode = FillMode.Gradient;
                diagram.DefaultPane.BackColor = color1;
                var fillOptions = (RectangleGradientFillOptions) diagram.DefaultPane.FillStyle.Options;
                fillOptions.Color2 = color2;
                fillOptions.GradientMode = RectangleGradientMode.TopLeftToBottomRight;
            }
        }

        public static void SetupAxesTitles(this XYDiagram xyDiagram, string xAxisTitle, string yAxisTitle)
        {
            xyDiagram.AxisX.Title.Visible = true;
            xyDiagram.AxisX.Title.Text = xAxisTitle;
            // Only the exact empty string hides the Y title. A null value goes to the else branch
            // and sets null text on a visible title.
            if (yAxisTitle == string.Empty)
            {
                xyDiagram.AxisY.Title.Visible = false;
            }
            else
            {
                xyDiagram.AxisY.Title.Visible = true;
                xyDiagram.AxisY.Title.Text = yAxisTitle;
            }
        }

        public static void SetupZeroLevelVisibility(this ChartControl chart, bool alwaysShowZeroLevel)
        {
            // The cast throws unless the chart's diagram is an XYDiagram.
            var xyDiagram = (XYDiagram) chart.Diagram;
            xyDiagram.AxisY.Range.AlwaysShowZeroLevel = alwaysShowZeroLevel;
        }

        public static void SetupAxes(this XYDiagram xyDiagram)
        {
            xyDiagram.AxisX.Tickmarks.MinorVisible = false;
            // Rotates the X labels by 45 degrees; minor tickmarks are hidden on both axes.
            xyDiagram.AxisX.Label.Angle = 45;
            xyDiagram.AxisY.Tickmarks.MinorVisible = false;
        }

        /// <summary>
        /// A range narrower than 1 gets the caller's fixed spacing, so a range of 0.4 with
        /// gridSpacing 0.1 gives four intervals. Wider ranges go back to automatic spacing. An
        /// unreadable range counts as 0 and so takes the fixed spacing.
        /// </summary>
        public static void SetupAxisSpacing(AxisBase axis, double gridSpacing)
        {
            if (GetMaxMinDifference(axis) < 1.0)
            {
                axis.GridSpacingAuto = false;
                axis.GridSpacing = gridSpacing;
            }
            else
            {
                axis.GridSpacingAuto = true;
            }
        }

        /// <summary>
        /// For Integer format the spacing is a whole number that leaves at least rangeThreshold
        /// intervals: a range of 250 with a threshold of 20 gives Floor(12.5) = 12. A range at or
        /// below the threshold, or an unreadable range (0), steps by 1. Other formats use automatic
        /// spacing.
        /// </summary>
        public static void SetupUnderlyingAxisSpacing(this AxisBase axis, DoubleFormat doubleFormat, int rangeThreshold)
        {
            if (doubleFormat == DoubleFormat.Integer)
            {
                axis.GridSpacingAuto = false;
                var difference = GetMaxMinDifference(axis);
                if (difference > rangeThreshold)
                {
                    axis.GridSpacing = Math.Floor(difference / rangeThreshold);
                }
                else
                {
                    axis.GridSpacing = 1.0;
                }
            }
            else
            {
                axis.GridSpacingAuto = true;
            }
        }

        public static void SetupGridLines(this XYDiagram xyDiagram, bool showAxisXGridLines, bool showAxisYGridLines)
        {
            xyDiagram.AxisX.GridLines.Visible = showAxisXGridLines;
            xyDiagram.AxisY.GridLines.Visible = showAxisYGridLines;
            // Also resets both axes to Number format, which replaces any format set earlier by
            // SetupAxisFormating.
            xyDiagram.AxisX.NumericOptions.Format = NumericFormat.Number;
            xyDiagram.AxisY.NumericOptions.Format = NumericFormat.Number;
        }

        /// <summary>
        /// Does nothing for views that are not point views, so any series view can be passed.
        /// </summary>
        public static void SetPointBorderColor(SeriesViewBase series, Color borderColor)
        {
            var pointView = series as PointSeriesView;
            if (pointView == null)
            {
                return;
            }
            pointView.PointMarkerOptions.BorderColor = borderColor;
        }

        public static void AddConstantLineForXAxis(this XYDiagram xyDiagram, double lineValue, ConstantLineStyle style,
            Color lineColor)
        {
            // Passes an empty title, so the line gets no label.
            AddConstantLineForXAxis(xyDiagram, lineValue, "", style, lineColor);
        }

        public static void AddConstantLineForXAxis(this XYDiagram xyDiagram, double lineValue, string title,
            ConstantLineStyle style, Color lineColor)
        {
            var line = GetLine(lineValue, lineColor, style);

            // Adds the line only when the collection does not already contain the new object.
            // Whether a freshly built line counts as contained depends on how ConstantLine
            // compares.
            if (xyDiagram.AxisX.ConstantLines.Contains(line) == false)
            {
                // The title argument only decides whether a label is shown. The label text is the
                // line value in the current culture, so 1.5 shows as "1.5", placed at the near end
                // below the line.
                if (!string.IsNullOrEmpty(title))
                {
                    line.Title.Text = string.Format("{0}", lineValue);
                    line.Title.Alignment = ConstantLineTitleAlignment.Near;
                    line.Title.ShowBelowLine = true;
                }
                xyDiagram.AxisX.ConstantLines.Add(line);
            }
        }

        public static void AddStripForXAxis(this XYDiagram xyDiagram, string title, double minValue, double maxValue,
            Color stripColor)
        {
            var strip = new Strip(title, minValue, maxValue) {Color = stripColor};

            if (xyDiagram.AxisX.Strips.Contains(strip) == false)
            {
                // A strip without a title is kept out of the legend.
                if (string.IsNullOrEmpty(title))
                {
                    strip.ShowInLegend = false;
                }
                xyDiagram.AxisX.Strips.Add(strip);
            }
        }

        /// <summary>
        /// Removes every X constant line, including lines not added through these helpers.
        /// </summary>
        public static void ClearConstantLinesForXAxis(this XYDiagram xyDiagram)
        {
            xyDiagram.AxisX.ConstantLines.Clear();
        }

        public static void ClearStripsForXAxis(this XYDiagram xyDiagram)
        {
            // Removes every X strip, whatever added it.
            xyDiagram.AxisX.Strips.Clear();
        }


        /// <summary>
        /// Works like the X variant, but there is no title option, so Y lines never get a label.
        /// </summary>
        public static void AddConstantLineForYAxis(this XYDiagram xyDiagram, double lineValue, ConstantLineStyle style,
            Color lineColor)
        {
            var line = GetLine(lineValue, lineColor, style);

            if (xyDiagram.AxisY.ConstantLines.Contains(line) == false)
            {
                xyDiagram.AxisY.ConstantLines.Add(line);
            }
        }

        public static void SetupAxisFormating(this Axis axis, DoubleFormat doubleFormat)
        {
            // Money maps to Currency and Percentage to Percent here. The precision comes from
            // GetPrecisionsForNumericFormat for the same DoubleFormat.
            var numericFormat = FormatHelper.GetNumericFormat(doubleFormat);
            var precision = DevEx.Helpers.FormatHelper.GetPrecisionsForNumericFormat(doubleFormat);
            axis.NumericOptions.Format = numericFormat;
            axis.NumericOptions.Precision = precision;
        }

        /// <summary>
        /// Precision depends on how far the range is from a whole number. Each check overwrites the
        /// one before it. Example: 12.05 is 0.05 away, so the 0.09 check sets 2 and 0.009 does not
        /// apply. A whole-number range gets 0.
        /// </summary>
        public static void SetupAxisFormating(AxisBase axis)
        {
            // The precision is derived from the axis range as it stands now, so the range must
            // already be set.
            axis.NumericOptions.Format = NumericFormat.FixedPoint;
            var difference = GetMaxMinDifference(axis);
            // Math.Round leaves a gap of at most 0.5 (12.6 rounds to 13, a gap of 0.4), so the 0.9
            // check applies to every range that is not whole.
            var difference_int = (int) Math.Round(difference);
            if (Math.Abs(difference - difference_int) < 0.9) axis.NumericOptions.Precision = 1;
            if (Math.Abs(difference - difference_int) < 0.09) axis.NumericOptions.Precision = 2;
            if (Math.Abs(difference - difference_int) < 0.009) axis.NumericOptions.Precision = 3;
            if (Math.Abs(difference - difference_int) == 0) axis.NumericOptions.Precision = 0;
        }

        public static void SetupZooming(this XYDiagram xyDiagram, bool enableZoom)
        {
            // One flag switches zooming on or off for both axes together.
            xyDiagram.EnableAxisXZooming = enableZoom;
            xyDiagram.EnableAxisYZooming = enableZoom;
        }

        private static ConstantLine GetLine(double lineValue, Color lineColor, ConstantLineStyle style)
        {
            // The line is hidden from the legend and drawn behind the series.
            var line = new ConstantLine
                           {
                               ShowInLegend = false,
                               ShowBehind = true,
                               AxisValue = lineValue,
                               Color = lineColor,
                           };
            // The styles map as written: StandardDash is solid, StandardDashBold is solid at
            // thickness 2, Dot is dashed and Thin is dotted. Any other value keeps the default
            // dash style.
            switch (style)
            {
                case ConstantLineStyle.StandardDash:
                    line.LineStyle.DashStyle = DashStyle.Solid;
                    break;
                case ConstantLineStyle.StandardDashBold:
                    line.LineStyle.DashStyle = DashStyle.Solid;
                    line.LineStyle.Thickness = 2;
                    break;
                case ConstantLineStyle.Dot:
                    line.LineStyle.DashStyle = DashStyle.Dash;
                    break;
                case ConstantLineStyle.Thin:
                    line.LineStyle.DashStyle = DashStyle.Dot;
                    break;
            }
            return line;
        }
        public static void ResetZoom(this XYDiagram xyDiagram)
        {
            // Switching both axes back to an automatic range drops any fixed range, such as one
            // left behind by zooming.
            xyDiagram.AxisX.Range.Auto = true;
            xyDiagram.AxisY.Range.Auto = true;
        }

        /// <summary>
        /// Each range limit is turned into a double by ToString and then TryParse in the current
        /// culture. If either conversion fails the result is 0. A minimum of 2 and a maximum of 7.5
        /// give 5.5. Callers treat 0 as a narrow range with a whole-number span.
        /// </summary>
        public static double GetMaxMinDifference(AxisBase axis)
        {
            double minvalue;
            if (!double.TryParse(axis.Range.MinValue.ToString(), out minvalue))
            {
                return 0;
            }
            double maxValue;
            if (!double.TryParse(axis.Range.MaxValue.ToString(), out maxValue))
            {
                return 0;
            }
            // The absolute value keeps the span positive even if the limits are reversed.
            return Math.Abs(maxValue - minvalue);
        }
    }
}
