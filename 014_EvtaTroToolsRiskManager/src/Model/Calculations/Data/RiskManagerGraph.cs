/*
 * Bundles what one risk chart needs: actual, simulated and combined series, each with a today
 * variant, plus a scale, a currency flag and reference lines at one, two and three deviations
 * either side of a central spot line. The constructor creates every series empty and gives each
 * line its localisation token as a title, so callers only fill in points and line values. Series
 * can be replaced through their setters, but the line objects and the scale stay fixed for the
 * graph's lifetime.
 */
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;

namespace EvtaTro.Tools.RiskManager.Model.Calculations.Data
{
  public class RiskManagerGraph
  {
    readonly ConstantLinePair m_StdDevLinePair;
    readonly ConstantLinePair m_TwoDevLinePair;
    readonly ConstantLinePair m_ThreeDevLinePair;
    readonly ConstantLine m_CentralSpotLine;

    /// <summary>
    /// The initializer value 1 never survives, because the only constructor overwrites it with its
    /// argument.
    /// </summary>
    readonly double m_scale = 1;

    /// <summary>
    /// These are title tokens to be looked up, not display text.
    /// </summary>
    readonly string m_CentralPriceToken = "lbl.last";
    readonly string m_StdDevToken = "label.deviation.titlecase";
    readonly string m_TwoDevToken = "label.two.deviations.titlecase";
    readonly string m_ThreeDevToken = "label.three.deviations.titlecase";
    
    public RiskManagerGraph(double scale)
    {
      m_scale = scale;
      ActualSeries = new ChartSeries<ChartSeriesPoint>();
      CombinedSeries = new ChartSeries<ChartSeriesPoint>();
      SimulatedSeries = new ChartSeries<ChartSeriesPoint>();
      ActualTodaySeries = new ChartSeries<ChartSeriesPoint>();
      CombinedTodaySeries = new ChartSeries<ChartSeriesPoint>();
      SimulatedTodaySeries = new ChartSeries<ChartSeriesPoint>();

      // The left and right lines of each pair get the same token, so both sides of a deviation
      // band carry one label.
      m_ThreeDevLinePair = new ConstantLinePair();
      m_ThreeDevLinePair.Left.SetTitleToken(m_ThreeDevToken);
      m_ThreeDevLinePair.Right.SetTitleToken(m_ThreeDevToken);

      m_TwoDevLinePair = new ConstantLinePair();
      m_TwoDevLinePair.Left.SetTitleToken(m_TwoDevToken);
      m_TwoDevLinePair.Right.SetTitleToken(m_TwoDevToken);

      m_StdDevLinePair = new ConstantLinePair();
      m_StdDevLinePair.Left.SetTitleToken(m_StdDevToken);
      m_StdDevLinePair.Right.SetTitleToken(m_StdDevToken);

      m_CentralSpotLine = new ConstantLine(m_CentralPriceToken);
    }

    public ChartSeries<ChartSeriesPoint> ActualSeries { get; set; }

    public ChartSeries<ChartSeriesPoint> SimulatedSeries { get; set; }

    public ChartSeries<ChartSeriesPoint> CombinedSeries { get; set; }

    public ChartSeries<ChartSeriesPoint> ActualTodaySeries { get; set; }

    public ChartSeries<ChartSeriesPoint> SimulatedTodaySeries { get; set; }

    public ChartSeries<ChartSeriesPoint> CombinedTodaySeries { get; set; }

    public bool IsValueCurrency { get; set; }

    /// <summary>
    /// Each getter returns the instance created in the constructor, so changes made through it
    /// persist on the graph.
    /// </summary>
    public ConstantLinePair ThreeSigmaLinePair { get { return m_ThreeDevLinePair; } }
    public ConstantLinePair TwoSigmaLinePair { get { return m_TwoDevLinePair; } }
    public ConstantLinePair OneSigmaLinePair { get { return m_StdDevLinePair; } }
    public ConstantLine CentralSpotLine { get { return m_CentralSpotLine; } }
    public double Scale { get { return m_scale; } }
  }

}
