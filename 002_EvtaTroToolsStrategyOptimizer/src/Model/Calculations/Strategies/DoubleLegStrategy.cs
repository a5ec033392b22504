/*
 * Base for two-leg strategies: subclasses declare whether each leg is long and whether it is a
 * call. CreateAndCheckResult builds an SOResult from the combined entry, risk and value plus the
 * entry of each leg. It fills leg 1 and then leg 2 with tenor, expiry, strike and those flags, and
 * passes the result to CheckSOResult. SetLeg1 and SetLeg2 are virtual so subclasses can add to a
 * leg. ThrowNotSupportedException lets a subclass block an overload, and its message names the
 * strategy type.
 */
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;
using System;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
	public abstract class DoubleLegStrategy : Strategy
	{
		protected abstract bool IsLeg1Long { get; }
		protected abstract bool IsLeg1Call { get; }
		protected abstract bool IsLeg2Long { get; }
		protected abstract bool IsLeg2Call { get; }

		protected virtual void CreateAndCheckResult(
			string leg1Tenor, DateTime leg1Expiry, double leg1Entry, double leg1Strike,
			string leg2Tenor, DateTime leg2Expiry, double leg2Entry, double leg2Strike,
			double entry, double risk, double value)
		{
			var result = CreateResult(leg1Entry, leg2Entry, entry, risk, value);
			SetLeg1(result, leg1Tenor, leg1Expiry, leg1Strike);
			SetLeg2(result, leg2Tenor, leg2Expiry, leg2Strike);
			CheckSOResult(result);
		}

		protected virtual void SetLeg1(SOResult result, string tenor, DateTime expirationDate, double strike)
		{
			result.SetLeg1(tenor, expirationDate, strike, IsLeg1Long, IsLeg1Call);
		}

		protected virtual void SetLeg2(SOResult result, string tenor, DateTime expirationDate, double strike)
		{
			result.SetLeg2(tenor, expirationDate, strike, IsLeg2Long, IsLeg2Call);
		}

		protected void ThrowNotSupportedException()
		{
			throw new NotSupportedException("Direct calls to this method are not supported for this strategy: " + StrategyType);
		}

		private SOResult CreateResult(double leg1Entry, double leg2Entry, double entry, double risk, double value)
		{
			// The base overload fills the combined figures; the per-leg entries are added on top.
			var r = CreateResult(entry, risk, value);
			r.EntryLeg1 = leg1Entry;
			r.EntryLeg2 = leg2Entry;
			return r;
		}
	}
}
