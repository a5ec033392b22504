/*
 * Fills positions-table rows from Position objects: an actual totals row, a single position in
 * full or short form, and simulated and combined totals built from the info provider's totals. In
 * the total rows, usePlatformValues switches between the Platform-suffixed figures and the plain
 * ones. Their greeks are set to null unless the provider reports a real symbol as selected.
 * Symbols are turned into indexes through the provider's header symbols.
 */
using System;
using System.Linq;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;
using EvtaTro.Tools.RiskManager.Model.Data;
using EvtaTro.Tools.RiskManager.Model.Data.Positions;

namespace EvtaTro.Tools.RiskManager.View.Utils
{
    public class PositionsTableRowUpdater
    {
        private readonly IRiskManagerInfoProvider m_Info;

        public PositionsTableRowUpdater(IRiskManagerInfoProvider infoProvider)
        {
            m_Info = infoProvider;
        }

        #region Actual Totals Row

        /// <summary>
        /// Doesn't clear the row, so each field it assigns is overwritten in place. For example,
        /// usePlatformValues true copies DeltaPlatform and false copies Delta.
        /// </summary>
        public void UpdateActualTotalsRow(PositionsTableSummaryRow totalRow, Position position, bool usePlatformValues)
        {
            totalRow.Quantity = position.Qty;

            // With no real symbol selected, the greeks become null, so those cells show nothing.
            // Premium, intrinsic and P/L below are still filled.
            if (m_Info.IsRealSymbolSelected) 
            {
                totalRow.Delta = usePlatformValues ? position.DeltaPlatform : position.Delta;
                totalRow.Gamma = usePlatformValues ? position.GammaPlatform : position.Gamma;
                totalRow.Theta = usePlatformValues ? position.ThetaPlatform : position.Theta;
                totalRow.Vega = usePlatformValues ? position.VegaPlatform : position.Vega;
            } 
            else 
            {
                totalRow.Delta = null;
                totalRow.Gamma = null;
                totalRow.Vega = null;
                totalRow.Theta = null;
            }

            totalRow.Premium = usePlatformValues ? position.PremiumPlatform : position.Premium;
            totalRow.Intrinsic = usePlatformValues ? position.IntrinsicPlatform : position.Intrinsic;
            totalRow.PL = usePlatformValues ? position.ProfitLossPlatform : position.ProfitLoss;
        }

        #endregion

        #region Single Position Row

        /// <summary>
        /// Short form: copies quantity, all greeks, premium, intrinsic and P/L whatever the
        /// position type, unlike UpdatePositionsTableRow.
        /// </summary>
        public void UpdatePositionsTableRowSummary(PositionsTableRow row, Position position)
        {
            row.Clear();
            row.Symbol = GetSymbolIndex(position.Symbol);

            // Convert.ToInt32 throws OverflowException if the quantity lies outside the int range.
            row.Quantity = Convert.ToInt32(position.Qty);

            row.Delta = position.Delta;
            row.Gamma = position.Gamma;
            row.Theta = position.Theta;
            row.Vega = position.Vega;
            row.Premium = position.Premium;
            row.Intrinsic = position.Intrinsic;
            row.PL = position.ProfitLoss;
        }

        /// <summary>
        /// Full form: after clearing, fills only the fields that fit the position's kind and order
        /// state, leaving the rest as Clear left them.
        /// </summary>
        public void UpdatePositionsTableRow(PositionsTableRow row, Position position, ILanguageService langService)
        {
            row.Clear();

            // Options get tenor text, expiry, strike and option-only figures, and forwards get
            // just the expiry. Other kinds get neither.
            if (position.IsOption())
            {
                row.Tenor = langService.FormatDate(position.Expiry, langService.GetString("other.format.option.sheet.date.pattern"));
                row.Expiry = position.Expiry;
                row.Strike = position.Strike;
                row.Gamma = position.Gamma;
                row.Theta = position.Theta;
                row.Vega = position.Vega;
                row.Premium = position.Premium;
                row.Intrinsic = position.Intrinsic;
            }
            else if (position.IsForward())
            {
                row.Expiry = position.Expiry;
            }

            // Error flag, delta and the price and strike decimal places are set for every kind of
            // position.
            row.HasErrors = position.HasErrors;
            row.Delta = position.Delta;
            row.SymbolPriceDecimalPlaces = position.SymbolPriceDecimalPlaces;
            row.SymbolStrikeDecimalPlaces = position.SymbolStrikeDecimalPlaces;

            row.Symbol = GetSymbolIndex(position.Symbol);

            // Buy/sell and type are set only when the position reports them as convertible;
            // otherwise they stay cleared.
            if (position.IsBuySellConvertable())
                row.BS = position.GetBuySellConverted();

            if (position.IsPosTypeConvertable())
                row.Type = position.GetPosTypeConverted();

            // A zero quantity leaves the cell cleared instead of showing 0.
            if (position.Qty != 0)
                row.Quantity = Convert.ToInt32(position.Qty);

            // A pending order shows its order price and limit/stop kind. Otherwise the row shows
            // the fill price and, if non-zero, the offset.
            if (position.Pending)
            {
                row.LimitStop = LimitStop.Undefined;
                if (position.Limit)
                    row.LimitStop = LimitStop.Limit;
                // Stop is tested after Limit, so a position flagged both ways ends up as Stop.
                // With neither flag it stays Undefined.
                if (position.Stop)
                    row.LimitStop = LimitStop.Stop;
                row.Filled = position.OrderPrice;
            }
            else
            {
                row.Filled = position.FilledPrice;
                if (position.Offset != 0)
                {
                    row.Offset = position.Offset;
                    row.OffsetType = position.OffsetType;
                }
            }

            row.PL = position.ProfitLoss;
        }

        #endregion

        #region Simulated & Combined Total Row

        /// <summary>
        /// Sets the simulated row to the simulated figures alone and the combined row to actual
        /// plus simulated, without clearing first. For example, actual Delta 1.5 and simulated
        /// Delta -0.5 give combined 1.0 and simulated -0.5.
        /// </summary>
        public void UpdateSimulatedAndCombinedTotalRows(PositionsTableSummaryRow simulatedTotalRow, PositionsTableSummaryRow combinedTotalRow, bool usePlatformValues)
        {
            var actual = m_Info.Positions.ActualTotal;
            var simulated = m_Info.Positions.SimulatedTotal;

            // Without a real symbol selected, the greeks are nulled in both rows.
            if (m_Info.IsRealSymbolSelected)
            {
                if (usePlatformValues)
                {
                    combinedTotalRow.Delta = actual.DeltaPlatform + simulated.DeltaPlatform;
                    combinedTotalRow.Gamma = actual.GammaPlatform + simulated.GammaPlatform;
                    combinedTotalRow.Theta = actual.ThetaPlatform + simulated.ThetaPlatform;
                    combinedTotalRow.Vega = actual.VegaPlatform + simulated.VegaPlatform;

                    simulatedTotalRow.Delta = simulated.DeltaPlatform;
                    simulatedTotalRow.Gamma = simulated.GammaPlatform;
                    simulatedTotalRow.Theta = simulated.ThetaPlatform;
                    simulatedTotalRow.Vega = simulated.VegaPlatform;
                }
                else
                {
                    combinedTotalRow.Delta = actual.Delta + simulated.Delta;
                    combinedTotalRow.Gamma = actual.Gamma + simulated.Gamma;
                    combinedTotalRow.Theta = actual.Theta + simulated.Theta;
                    combinedTotalRow.Vega = actual.Vega + simulated.Vega;

                    simulatedTotalRow.Delta = simulated.Delta;
                    simulatedTotalRow.Gamma = simulated.Gamma;
                    simulatedTotalRow.Theta = simulated.Theta;
                    simulatedTotalRow.Vega = simulated.Vega;
                }
            }
            else
            {
                simulatedTotalRow.Delta = null;
                simulatedTotalRow.Gamma = null;
                simulatedTotalRow.Vega = null;
                simulatedTotalRow.Theta = null;

                combinedTotalRow.Delta = null;
                combinedTotalRow.Gamma = null;
                combinedTotalRow.Vega = null;
                combinedTotalRow.Theta = null;
            }

            // Premium, intrinsic and P/L are filled whatever the symbol selection.
            if (usePlatformValues)
            {
                combinedTotalRow.Premium = actual.PremiumPlatform + simulated.PremiumPlatform;
                combinedTotalRow.Intrinsic = actual.IntrinsicPlatform + simulated.IntrinsicPlatform;
                combinedTotalRow.PL = actual.ProfitLossPlatform + simulated.ProfitLossPlatform;

                simulatedTotalRow.Premium = simulated.PremiumPlatform;
                simulatedTotalRow.Intrinsic = simulated.IntrinsicPlatform;
                simulatedTotalRow.PL = simulated.ProfitLossPlatform;
            }
            else
            {
                combinedTotalRow.Premium = actual.Premium + simulated.Premium;
                combinedTotalRow.Intrinsic = actual.Intrinsic + simulated.Intrinsic;
                combinedTotalRow.PL = actual.ProfitLoss + simulated.ProfitLoss;

                simulatedTotalRow.Premium = simulated.Premium;
                simulatedTotalRow.Intrinsic = simulated.Intrinsic;
                simulatedTotalRow.PL = simulated.ProfitLoss;
            }

            // For example, actual 10 and simulated -4 give a combined quantity of 6.
            combinedTotalRow.Quantity = actual.Qty + simulated.Qty;

            // Only a positive simulated quantity is shown. In the example above, -4 shows as null
            // here, though it still counts in the combined 6.
            simulatedTotalRow.Quantity = simulated.Qty > 0 ? simulated.Qty : (long?)null;
        }

        #endregion

        #region Privates

        /// <summary>
        /// Maps a symbol to the Value of its entry in the provider's header symbols. A null or
        /// empty symbol gives null.
        /// </summary>
        private int? GetSymbolIndex(string symbol)
        {
            if (string.IsNullOrEmpty(symbol))
                return null;

            // Single throws InvalidOperationException when no entry matches or more than one does,
            // so each non-empty symbol must appear exactly once.
            return
                (from s in m_Info.HeaderSymbols
                    where s.Symbol == symbol
                    select s.Value).Single();
        }

        #endregion
    }
}
