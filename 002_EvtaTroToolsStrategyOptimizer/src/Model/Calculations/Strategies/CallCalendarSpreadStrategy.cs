/*
 * Pins the leg shape of a call calendar spread on top of TimeSpreadStrategy: leg 1 is a long call
 * and leg 2 a short call.
 */
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
	public abstract class CallCalendarSpreadStrategy : TimeSpreadStrategy
	{
		protected override bool IsLeg1Long { get { return true; } }
		protected override bool IsLeg1Call { get { return true; } }
		protected override bool IsLeg2Long { get { return false; } }
		protected override bool IsLeg2Call { get { return true; } }
	}
}
