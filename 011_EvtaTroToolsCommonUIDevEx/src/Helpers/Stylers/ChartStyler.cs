/*
 * Styles a ChartControl whose diagram is an XYDiagram. The titles and labels of both axes get the
 * common main font and main color. The chart area then gets a gradient between the two configured
 * chart colors through ChartHelper.
 */
using System.Drawing;
using DevExpress.XtraCharts;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    class ChartStyler : Styler<ChartControl>
    {
        protected override void ApplyStyleCore(ChartControl chartControl)
        {
            // A safe cast, so a diagram that is not an XYDiagram is skipped.
            // A missing diagram is skipped as well.
            var xyDiagram = chartControl.Diagram as XYDiagram;

            if (xyDiagram == null)
            {
                return;
            }

            // Titles and labels are styled before the area gradient is set.
            SetupChartTitle(xyDiagram);
            SetupChartLabels(xyDiagram);
            ChartHelper.SetupChartAreaGradient(chartControl, ToolsCommonStyle.chartColor1.ToCLRColor(),
            ToolsCommonStyle.chartColor2.ToCLRColor());
        }

        private void SetupChartLabels(XYDiagram xyDiagram)
        {
            // Each axis gets its own new Font built from mainFont with the same style, so no two
            // axes share one Font instance.
            xyDiagram.AxisX.Label.Font = new Font(CommonStyle.mainFont, CommonStyle.mainFont.Style);
            xyDiagram.AxisY.Label.Font = new Font(CommonStyle.mainFont, CommonStyle.mainFont.Style);
            xyDiagram.AxisX.Label.TextColor = CommonStyle.mainColor.ToCLRColor();
            xyDiagram.AxisY.Label.TextColor = CommonStyle.mainColor.ToCLRColor();
        }

        private void SetupChartTitle(XYDiagram xyDiagram)
        {
            xyDiagram.AxisX.Title.Font = new Font(CommonStyle.mainFont, CommonStyle.mainFont.Style);
            xyDiagram.AxisY.Title.Font = new Font(CommonStyle.mainFont, CommonStyle.mainFont.Style);
            xyDiagram.AxisX.Title.TextColor = CommonStyle.mainColor.ToCLRColor();
            xyDiagram.AxisY.Title.TextColor = CommonStyle.mainColor.ToCLRColor();
        }
    }
}
