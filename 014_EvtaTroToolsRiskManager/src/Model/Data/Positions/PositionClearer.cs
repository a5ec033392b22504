/*
 * Resets Position objects to blank or zero values at different scopes. One method resets every
 * descriptive field for a slot that is being reused. The others zero only the risk figures (delta,
 * gamma, theta, vega, premium, P&L) in their base, Platform and Today variants. Callers pick the
 * method that matches the set of figures they are about to recompute.
 * SetAllZerosForScenarioPosition is built from the three scenario group methods plus a few extra
 * fields.
 */
using System;
using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.RiskManager.Model.Data.Positions
{
    public static class PositionClearer
    {
        /// <summary>
        /// Blanks a position so it can be reused as an empty row, but not every field becomes zero:
        /// OrderDate becomes MAX_DATE, Expiry becomes DateTime.MinValue and the decimal places
        /// become -1. Most strings become "", while TenorName and the BT references become null.
        /// The Platform and Today figures, and RequiredMargin, are not touched here.
        /// </summary>
        public static void SetZerosForPosition(Position position)
        {
            position.Pending = false;
            position.OrderDate = PositionConstants.MAX_DATE;
            // The literal has the same value as PositionConstants.DEFAULT_NUMBER, but it is
            // written out, so changing the constant does not change this line.
            position.ContractSize = 999.99;
            position.Delta = 0;
            position.DollarDelta = 0;
            position.FilledPrice = 0;
            position.Gamma = 0;
            position.IncPL = 0;
            position.IncPremium = 0;
            position.Intrinsic = 0;
            position.Offset = 0;
            position.OpeningExchRate = PositionConstants.DEFAULT_NUMBER;
            position.Premium = 0;
            position.ProfitLoss = 0;
            position.Strike = 0;
            position.Theta = 0;
            position.TotalCost = 0;
            position.TotalFees = 0;
            position.Vega = 0;
            position.Volatility = 0;
            position.Expiry = DateTime.MinValue;
            position.CustomerNumber = 0;
            position.Qty = 0;
            position.BuySell = "";
            position.Tenor = "";
            // TenorName becomes null here, not "", whereas SetTenorName(string) in
            // PositionExtensions never stores null.
            position.TenorName = null;
            position.OffsetType = "";
            position.PosType = "";
            position.SortKey = "";
            position.Symbol = "";
            position.SymbolPriceDecimalPlaces = -1;
            position.SymbolStrikeDecimalPlaces = -1;
            position.BTOpenPosition = null;
            position.BTOrder = null;
        }

        /// <summary>
        /// Always zeros the base figures, Intrinsic and Qty; the two flags add the Platform set and
        /// the Today set. For example, (p, false, true) clears the base and Today values but leaves
        /// every Platform value as it was. Intrinsic is included in each group here, unlike in the
        /// scenario helpers.
        /// </summary>
        public static void SetZerosForTotalPosition(Position position, bool setPlatformToZero, bool setTodayToZero)
        {
            position.Delta = 0;
            position.Gamma = 0;
            position.Theta = 0;
            position.Vega = 0;
            position.Premium = 0;
            position.Intrinsic = 0;
            position.ProfitLoss = 0;
            position.Qty = 0;
            if (setPlatformToZero)
            {
                position.DeltaPlatform = 0;
                position.GammaPlatform = 0;
                position.ThetaPlatform = 0;
                position.VegaPlatform = 0;
                position.PremiumPlatform = 0;
                position.IntrinsicPlatform = 0;
                position.ProfitLossPlatform = 0;
            }
            if (setTodayToZero)
            {
                position.DeltaToday = 0;
                position.GammaToday = 0;
                position.ThetaToday = 0;
                position.VegaToday = 0;
                position.PremiumToday = 0;
                position.IntrinsicToday = 0;
                position.ProfitLossToday = 0;
            }
        }

        /// <summary>
        /// Runs the three group clears first, then zeros Intrinsic in all three variants and
        /// RequiredMargin, which none of the group methods touch. Qty and the descriptive fields
        /// are kept.
        /// </summary>
        public static void SetAllZerosForScenarioPosition(Position scenario)
        {
            SetZerosForScenarioPosition(scenario);
            SetTodayZerosForScenarioPosition(scenario);
            SetPlatformZerosForScenarioPosition(scenario);
            scenario.Intrinsic = 0;
            scenario.IntrinsicToday = 0;
            scenario.IntrinsicPlatform = 0;
            scenario.RequiredMargin = 0;
        }

        /// <summary>
        /// Clears only the six base figures; Intrinsic and Qty are left unchanged.
        /// </summary>
        public static void SetZerosForScenarioPosition(Position scenario)
        {
            scenario.Delta = 0;
            scenario.Gamma = 0;
            scenario.Theta = 0;
            scenario.Vega = 0;
            scenario.Premium = 0;
            scenario.ProfitLoss = 0;
        }

        public static void SetTodayZerosForScenarioPosition(Position scenario)
        {
            scenario.DeltaToday = 0;
            scenario.GammaToday = 0;
            scenario.ThetaToday = 0;
            scenario.VegaToday = 0;
            scenario.PremiumToday = 0;
            scenario.ProfitLossToday = 0;
        }

        public static void SetPlatformZerosForScenarioPosition(Position scenario)
        {
            scenario.DeltaPlatform = 0;
            scenario.GammaPlatform = 0;
            scenario.ThetaPlatform = 0;
            scenario.VegaPlatform = 0;
            scenario.PremiumPlatform = 0;
            scenario.ProfitLossPlatform = 0;
        }

        /// <summary>
        /// Gives the same result as calling the three scenario group methods in turn: the six
        /// figures in all three variants. Intrinsic, Qty, RequiredMargin and the descriptive fields
        /// stay as they are.
        /// </summary>
        public static void SetZerosForEmptyEntryPricePosition(Position position)
        {
            position.Delta = 0;
            position.Gamma = 0;
            position.Theta = 0;
            position.Vega = 0;
            position.Premium = 0;
            position.ProfitLoss = 0;
            position.DeltaPlatform = 0;
            position.GammaPlatform = 0;
            position.ThetaPlatform = 0;
            position.VegaPlatform = 0;
            position.PremiumPlatform = 0;
            position.ProfitLossPlatform = 0;
            position.DeltaToday = 0;
            position.GammaToday = 0;
            position.ThetaToday = 0;
            position.VegaToday = 0;
            position.PremiumToday = 0;
            position.ProfitLossToday = 0;
        }
    }

}
