/*
 * Plain container of six numeric values with no logic of its own; every property starts at zero.
 */
namespace EvtaTro.Tools.StrategyOptimizer.View.ViewModel
{
    public class StrategyOptimizerViewModelState
    {
        public double Last { get; set; }
        public double StrikeIncrement { get; set; }
        public double AtTheMoneyStrike { get; set; }
        public double Domestic { get; set; }
        public double Foreign { get; set; }
        public double Factor { get; set; }
    }
}
