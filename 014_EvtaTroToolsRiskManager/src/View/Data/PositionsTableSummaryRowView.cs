/*
 * Formats one totals row of the positions table for display: the header, with an optional count,
 * and each figure of RowData as text. Delta, gamma, theta and vega can switch to the symbol's
 * precision, as FormatHelper.UseSymbolDecimalFormat decides with the argument 100. When
 * IsSimulatedTotal is set, theta and vega show blank, while quantity, delta, gamma, premium,
 * intrinsic and P&L still show.
 */
using System.Drawing;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;
using EvtaTro.Tools.RiskManager.View.Utils;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public class PositionsTableSummaryRowView
    {
        public PositionsTableSummaryRowView()
        {
            IsSimulatedTotal = false;
        }

        /// <summary>
        /// PositionsTableView.Resize sets this; while it is null the header is just the prefix.
        /// </summary>
        internal int? Count { get; set; }

        public string HeaderPrefix { get; set; }

        public string Header
        {
            get
            {
                // For example, prefix "Total" with Count 5 gives "Total (5)".
                return Count == null
                           ? HeaderPrefix
                           : string.Format("{0} ({1})", HeaderPrefix, Count.Value);
            }
        }

        public Color HeaderColor { get; set; }

        public int SymbolDecimalPlaces { get; set; }

        public PositionsTableSummaryRow RowData { get; set; }

        public bool IsSimulatedTotal { get; set; }

        public string QtyText
        {
            // Quantity is never blanked for the simulated total; a null value gives "".
            get { return Format(RowData.Quantity); }
        }

        public string DeltaText
        {
            get { return FormatGreekValue(RowData.Delta, PositionsGridFormatInfo.DeltaFormat, false); }
        }

        public string GammaText
        {
            get { return FormatGreekValue(RowData.Gamma, PositionsGridFormatInfo.GammaFormat, false); }
        }

        public string ThetaText
        {
            get { return FormatGreekValue(RowData.Theta, PositionsGridFormatInfo.ThetaFormat); }
        }
            
        public string VegaText
        {
            get { return FormatGreekValue(RowData.Vega, PositionsGridFormatInfo.VegaFormat); }
        }

        public string PremiumText
        {
            get { return Format(RowData.Premium, PositionsGridFormatInfo.PremiumFormat, false); }
        }

        public string IntrinsicText
        {
            get { return Format(RowData.Intrinsic, PositionsGridFormatInfo.IntrinsicFormat, false); }
        }

        public string PLText
        {
            get { return Format(RowData.PL, PositionsGridFormatInfo.PLFormat, false); }
        }

        string FormatGreekValue(double? value, DoubleFormat defaultFormat)
        {
            return FormatGreekValue(value, defaultFormat, true);
        }

        string FormatGreekValue(double? value, DoubleFormat defaultFormat, bool checkWhetherSimulatedTotal)
        {
            var format = defaultFormat;
            // The symbol precision replaces the column's default format only for a non-null value
            // that the helper accepts.
            if (value != null && FormatHelper.UseSymbolDecimalFormat(value.Value, 100))
            {
                format = FormatHelper.GetDoubleFormatForPrecision(SymbolDecimalPlaces);
            }
            return Format(value, format, checkWhetherSimulatedTotal);
        }

        string Format(long? value)
        {
            if (value == null) { return string.Empty; }
            return value.Value.ToString();
        }

        string Format(double? value, DoubleFormat format)
        {
            return Format(value, format, true);
        }

        string Format(double? value, DoubleFormat format, bool checkWhetherSimulatedTotal)
        {
            // Returns "" when the check is requested on a simulated total, or when the value is
            // null.
            if (checkWhetherSimulatedTotal && IsSimulatedTotal) { return string.Empty; }
            if (value == null) { return string.Empty; }
            return FormatHelper.FormatDouble(value.Value, format);
        }
    }
}
