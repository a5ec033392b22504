/*
 * Time spreads record each leg's tenor as well as its strike: after the inherited setup, leg 1
 * fills the Plus slots and leg 2 the Minus slots of TenorData and StrikeData.
 */
using System;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
    public abstract class TimeSpreadStrategy : DoubleLegStrategy
    {
        protected override void SetLeg1(SOResult result, string tenor, DateTime expirationDate, double strike)
        {
            base.SetLeg1(result, tenor, expirationDate, strike);
            result.TenorData.PlusValue = tenor;
            result.StrikeData.PlusValue = strike;
        }

        protected override void SetLeg2(SOResult result, string tenor, DateTime expirationDate, double strike)
        {
            base.SetLeg2(result, tenor, expirationDate, strike);
            result.TenorData.MinusValue = tenor;
            result.StrikeData.MinusValue = strike;
        }
    }
}
