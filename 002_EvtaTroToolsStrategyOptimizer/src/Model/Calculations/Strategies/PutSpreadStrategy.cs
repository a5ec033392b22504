/*
 * Fixes the leg shape for put spreads: both legs are puts, leg 1 is long and leg 2 is short;
 * SimpleSpreadStrategy records leg 1's strike as Plus and leg 2's as Minus.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
    public abstract class PutSpreadStrategy : SimpleSpreadStrategy
    {
        protected override bool IsLeg1Long
        {
            get { return true; }
        }

        protected override bool IsLeg1Call
        {
            get { return false; }
        }

        protected override bool IsLeg2Long
        {
            get { return false; }
        }

        protected override bool IsLeg2Call
        {
            get { return false; }
        }
    }
}
