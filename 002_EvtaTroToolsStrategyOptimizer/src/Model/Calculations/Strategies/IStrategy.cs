/*
 * Contract whose Optimize searches an option quote collection for strategy candidates matching the
 * optimizer input.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
	public interface IStrategy
	{
		void Optimize(Data.SOInput input, OptionQuoteParameterCollection optionQuoteCollection);
	}
}
