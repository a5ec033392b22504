/*
 * Straddles pair a call as leg 1 with a put as leg 2 at one strike. The nine-argument overload is
 * overridden to call ThrowNotSupportedException, so subclasses use the single-strike overload,
 * which passes the same strike for both legs. Leg 1 setup also stores that strike as
 * StrikeData.BasicValue.
 */
using System;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
    public abstract class StraddleStrategy : ConstantExpirySpreadStrategy
    {
        protected override bool IsLeg1Call
        {
            get { return true; }
        }

        protected override bool IsLeg2Call
        {
            get { return false; }
        }

        protected override void CreateAndCheckResult(string tenor, DateTime expirationDate, double leg1Entry, double leg1Strike, double leg2Entry, double leg2Strike, double entry, double risk, double value)
        {
            ThrowNotSupportedException();
        }

        protected void CreateAndCheckResult(string tenor, DateTime expirationDate, double strike, double leg1Entry, double leg2Entry, double entry, double risk, double value)
        {
            // Calls base explicitly, since this class's own override of the nine-argument overload
            // throws.
            base.CreateAndCheckResult(tenor, expirationDate, leg1Entry, strike, leg2Entry, strike, entry, risk, value);
        }

        protected override void SetLeg1(SOResult result, string tenor, DateTime expirationDate, double strike)
        {
            base.SetLeg1(result, tenor, expirationDate, strike);
            result.StrikeData.BasicValue = strike;
        }
    }
}
