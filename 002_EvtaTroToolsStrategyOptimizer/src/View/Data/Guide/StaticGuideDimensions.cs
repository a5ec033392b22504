/*
 * Holds seven fixed block heights, one per guide section, set once in the constructor and exposed
 * read-only through the IGuideDimensions properties.
 */
namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	public class StaticGuideDimensions : IGuideDimensions
	{
		private readonly int m_strategyImplementationBlockHeight;
		private readonly int m_upsidePotentialBlockHeight;
		private readonly int m_breakevenPointAtExpiryBlockHeight;
		private readonly int m_downsideRiskBlockHeight;
		private readonly int m_marginBlockHeight;
		private readonly int m_commentBlockeight;
		private readonly int m_StrategyViewBlockHeight;

		/// <summary>
		/// Arguments run in section order, strategy view first and comment last, which differs from
		/// the field declaration order; swapping two ints still compiles, so callers must match
		/// this order.
		/// </summary>
		public StaticGuideDimensions(int strategyViewBlockHeight, int strategyImplementationBlockHeight,
		                             int upsidePotentialBlockHeight, int breakevenPointAtExpiryBlockHeight,
		                             int downsideRiskBlockHeight, int marginBlockHeight, int commentBlockeight)
		{
			m_StrategyViewBlockHeight = strategyViewBlockHeight;
			m_strategyImplementationBlockHeight = strategyImplementationBlockHeight;
			m_upsidePotentialBlockHeight = upsidePotentialBlockHeight;
			m_breakevenPointAtExpiryBlockHeight = breakevenPointAtExpiryBlockHeight;
			m_downsideRiskBlockHeight = downsideRiskBlockHeight;
			m_marginBlockHeight = marginBlockHeight;
			m_commentBlockeight = commentBlockeight;
		}

		public int StrategyViewBlockHeight => m_StrategyViewBlockHeight;

		public int StrategyImplementationBlockHeight => m_strategyImplementationBlockHeight;

		public int UpsidePotentialBlockHeight => m_upsidePotentialBlockHeight;

		public int BreakevenPointAtExpiryBlockHeight => m_breakevenPointAtExpiryBlockHeight;

		/// <summary>
		/// Named DownSideRiskBlockHeight with a capital S; it returns the downsideRiskBlockHeight
		/// argument.
		/// </summary>
		public int DownSideRiskBlockHeight => m_downsideRiskBlockHeight;

		public int MarginBlockHeight => m_marginBlockHeight;

		/// <summary>
		/// Returns the commentBlockeight argument, the last constructor parameter.
		/// </summary>
		public int CommentBlockHeight => m_commentBlockeight;
	}
}
