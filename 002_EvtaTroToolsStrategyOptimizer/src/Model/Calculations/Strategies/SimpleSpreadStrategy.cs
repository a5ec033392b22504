/*
 * Extends the inherited leg setup with strike labelling: after the base call runs, leg 1's strike
 * is stored as StrikeData.PlusValue and leg 2's as StrikeData.MinusValue, and subclasses choose
 * the side and option type of each leg.
 */
using System;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
    public abstract class SimpleSpreadStrategy : ConstantExpirySpreadStrategy
    {
        protected override void SetLeg1(SOResult result, string tenor, DateTime expirationDate, double strike)
        {
            base.SetLeg1(result, tenor, expirationDate, strike);
            result.StrikeData.PlusValue = strike;
        }

        protected override void SetLeg2(SOResult result, string tenor, DateTime expirationDate, double strike)
        {
            base.SetLeg2(result, tenor, expirationDate, strike);
            result.StrikeData.MinusValue = strike;
        }

    }
}
