/*
 * Stands in for unregistered strategy types: Optimize does nothing, so no results are produced,
 * and it reports LongCall as its type.
 */
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
    public class NullStrategy : Strategy
    {
        public override StrategyType StrategyType
        {
            get { return StrategyType.LongCall; }
        }

        public override void Optimize(SOInput input, OptionQuoteParameterCollection optionQuoteCollection)
        {
        }
    }
}
