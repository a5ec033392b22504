/*
 * Narrows DoubleLegStrategy to spreads whose two legs share one tenor and one expiry. The
 * eleven-argument CreateAndCheckResult throws NotSupportedException. Subclasses call the
 * nine-argument overload, which passes the single tenor and expiry to both legs of the base
 * version. SetLeg1 also stores the shared tenor as the result's basic tenor label.
 */
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;
using System;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
	public abstract class ConstantExpirySpreadStrategy : DoubleLegStrategy
	{
		protected override void CreateAndCheckResult(string leg1Tenor,
			DateTime leg1Expiry,
			double leg1Entry,
			double leg1Strike,
			string leg2Tenor,
			DateTime leg2Expiry,
			double leg2Entry,
			double leg2Strike,
			double entry,
			double risk,
			double value)
		{
			ThrowNotSupportedException();
		}

		protected virtual void CreateAndCheckResult(string tenor,
			DateTime expirationDate,
			double leg1Entry,
			double leg1Strike,
			double leg2Entry,
			double leg2Strike,
			double entry,
			double risk,
			double value)
		{
			base.CreateAndCheckResult(tenor, expirationDate, leg1Entry, leg1Strike, tenor, expirationDate, leg2Entry, leg2Strike, entry, risk, value);
		}

		protected override void SetLeg1(SOResult result, string tenor, DateTime expirationDate, double strike)
		{
			base.SetLeg1(result, tenor, expirationDate, strike);
			result.TenorData.BasicValue = tenor;
		}
	}
}
