/*
 * Lets one-option strategies turn a priced candidate into a result and offer it to the shared
 * ranking; subclasses only state whether the option is long and whether it is a call.
 */
using System;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
    public abstract class SingleLegStrategy : Strategy
    {
        protected abstract bool IsLong { get; }
        protected abstract bool IsCall { get; }

        protected void CreateAndCheckResult(string tenor, DateTime expirationDate, double strike, double entry, double risk, double value)
        {
            SOResult result = CreateResult(entry, risk, value);

            // Leg 1 entry is signed: the entry as given when long, negated when short.
            result.EntryLeg1 = IsLong ? entry : -entry;
            result.TenorData.BasicValue = tenor;
            result.StrikeData.BasicValue = strike;
            result.SetLeg1(tenor, expirationDate, strike, IsLong, IsCall);

            CheckSOResult(result);
        }
    }
}
