/*
 * Integer heights of the guide view's seven blocks, from the strategy view block down to the
 * comment block.
 */
namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	public interface IGuideDimensions
	{
		int StrategyViewBlockHeight { get; }
		int StrategyImplementationBlockHeight { get; }
		int UpsidePotentialBlockHeight { get; }
		int BreakevenPointAtExpiryBlockHeight { get; }
		int DownSideRiskBlockHeight { get; }
		int MarginBlockHeight { get; }
		int CommentBlockHeight { get; }
	}
}
