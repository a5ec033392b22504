/*
 * Bundles the chart content for the optimizer: five data series reached by index, three pairs of
 * sigma lines and a central spot line. The constructor creates every series and line and gives
 * each line a title token. The class itself assigns no data points or line positions; callers
 * reach the series and lines through the indexer and properties.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
	#region Using Directives

	using System;
	using System.Collections.Generic;

	using EvtaTro.Tools.Common.UI.Data;

	#endregion

	public class StrategyOptimizerGraph
	{
		#region "Public fields"

		/// <summary>
		/// Shared instance built by the same constructor, so it also has five series and titled
		/// lines.
		/// </summary>
		public static readonly StrategyOptimizerGraph Empty = new StrategyOptimizerGraph();

		#endregion

		#region "const"

		/// <summary>
		/// Sets how many series the constructor creates and so the valid indexer range.
		/// </summary>
		public const int NUM_SERIES = 5;

		#endregion

		#region "Private fields"

		readonly ConstantLinePair m_StdDevLinePair;
		readonly ConstantLinePair m_TwoDevLinePair;
		readonly ConstantLinePair m_ThreeDevLinePair;
		readonly ConstantLine m_CentralSpotLine;

		/// <summary>
		/// These tokens become the titles of the lines built below.
		/// </summary>
		readonly String m_CentralPriceToken = "lbl.last";
		readonly String m_StdDevToken = "label.deviation.titlecase";
		readonly String m_TwoDevToken = "label.two.deviations.titlecase";
		readonly String m_ThreeDevToken = "label.three.deviations.titlecase";

		readonly IList<ChartSeries<ChartSeriesPoint>> m_Series = new List<ChartSeries<ChartSeriesPoint>>();

		#endregion 

		#region "Constructor"

		public StrategyOptimizerGraph()
		{
			for(int i=0;i<NUM_SERIES;i++)
				m_Series.Add(new ChartSeries<ChartSeriesPoint>());

			// The left and right lines of each pair share one title token.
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
		#endregion

		#region "Public Properties"
		
		/// <summary>
		/// Valid indexes run from 0 to NUM_SERIES - 1; any other index throws
		/// ArgumentOutOfRangeException from the list.
		/// </summary>
		public ChartSeries<ChartSeriesPoint> this[int index]
		{
			get { return m_Series[index]; }
		}

		public bool IsEmpty
		{
			get
			{
				return (m_Series.Count == 0);
			}
		}
		/// <summary>
		/// This is the line pair for
		/// the three sigma area
		/// </summary>
		public ConstantLinePair ThreeSigmaLinePair
		{
			get
			{
				return m_ThreeDevLinePair;
			}
		}
		/// <summary>
		/// This is the line pair for
		/// the two sigma area
		/// </summary>
		public ConstantLinePair TwoSigmaLinePair
		{
			get
			{
				return m_TwoDevLinePair;
			}
		}
		/// <summary>
		/// This is the line pair for
		/// the one sigma area
		/// </summary>
		public ConstantLinePair OneSigmaLinePair
		{
			get
			{
				return m_StdDevLinePair;
			}
		}
		/// <summary>
		/// The central spot auxiliary line
		/// </summary>
		public ConstantLine CentralSpotLine
		{
			get
			{
				return m_CentralSpotLine;
			}
		}

		#endregion
	}
}
