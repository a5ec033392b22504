/*
 * Holds the number formats for the positions grid as static fields. They are not readonly, so
 * assigning one changes the format for every reader.
 */
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.RiskManager.View.Utils
{
    public class PositionsGridFormatInfo
    {
        /// <summary>
        /// Strike, filled and offset use three-digit formatting and quantity uses integer
        /// formatting. All greeks, premium, intrinsic and P/L use five decimal digits.
        /// </summary>
        public static DoubleFormat StrikeFormat = DoubleFormat._3Digits;
        public static DoubleFormat QuantityFormat = DoubleFormat.Integer;
        public static DoubleFormat FilledFormat = DoubleFormat._3Digits;
        public static DoubleFormat OffsetFormat = DoubleFormat._3Digits;
        public static DoubleFormat DeltaFormat = DoubleFormat.FiveDecimalDigits;
        public static DoubleFormat GammaFormat = DoubleFormat.FiveDecimalDigits;
        public static DoubleFormat ThetaFormat = DoubleFormat.FiveDecimalDigits;
        public static DoubleFormat VegaFormat = DoubleFormat.FiveDecimalDigits;
        public static DoubleFormat PremiumFormat = DoubleFormat.FiveDecimalDigits;
        public static DoubleFormat IntrinsicFormat = DoubleFormat.FiveDecimalDigits;
        public static DoubleFormat PLFormat = DoubleFormat.FiveDecimalDigits;
    }
}
