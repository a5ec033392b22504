/*
 * Strangles pair a call as leg 1 with a put as leg 2. After the inherited leg setup, the call's
 * strike is stored as StrikeData.RightValue and the put's as StrikeData.LeftValue; subclasses
 * choose long or short.
 */
using System;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
    public abstract class StrangleStrategy : ConstantExpirySpreadStrategy
    {
        protected override bool IsLeg1Call
        {
            get { return true; }
        }

        protected override bool IsLeg2Call
        {
            get { return false; }
        }

        protected override void SetLeg1(SOResult result, string tenor, DateTime expirationDate, double strike)
        {
            base.SetLeg1(result, tenor, expirationDate, strike);
            result.StrikeData.RightValue = strike;
        }

        protected override void SetLeg2(SOResult result, string tenor, DateTime expirationDate, double strike)
        {
            base.SetLeg2(result, tenor, expirationDate, strike);
            result.StrikeData.LeftValue = strike;
        }

    }
}
