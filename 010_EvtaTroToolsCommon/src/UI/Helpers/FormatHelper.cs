using System;
using System.Globalization;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.Common.UI.Helpers
{
    /// <summary>
    /// Maps DoubleFormat values and digit counts to .NET numeric format strings. All formatting
    /// uses the current thread culture.
    /// </summary>
    public class FormatHelper
    {
        /// <summary>
        /// A '#' before the point drops the leading zero, so 0.5 with "#.00" gives ".50".
        /// </summary>
        protected const string CUSTOM_TWO = "#.00";
        protected const string CUSTOM_THREE = "#.000";
        protected const string CUSTOM_FOUR = "#.0000";
        protected const string CUSTOM_FIVE = "#.00000";
        protected const string CUSTOM_ZERO = "0";
        protected const string PERCENT = "p";
        protected const string CURRENCY = "c";
        /// <summary>
        /// The '$' is a literal, not the culture's currency symbol. The value is rounded to an
        /// integer, and '#' prints nothing for zero, so 0 gives "$".
        /// </summary>
        protected const string CURRENCY_ZERO = "$#;";
        /// <summary>
        /// Rounds to an integer with group separators, e.g. 1234567.8 gives "1,234,568" under
        /// en-US.
        /// </summary>
        protected const string THOUSAND_SEPARATOR = "#,0.";

        #region GetFormatString

        public static string GetFormatString(DoubleFormat format)
        {
            switch (format)
            {
                case DoubleFormat.FourDecimalDigits:
                    return CUSTOM_FOUR;
                case DoubleFormat.TwoDecimalDigits:
                    return CUSTOM_TWO;
                case DoubleFormat.ThreeDecimalDigits:
                    return CUSTOM_THREE;
                case DoubleFormat.Percent:
                    return PERCENT;
                case DoubleFormat.Currency:
                    return CURRENCY;
                case DoubleFormat.ZeroDecimalDigits:
                    return CUSTOM_ZERO;
                case DoubleFormat.FiveDecimalDigits:
                    return CUSTOM_FIVE;
                case DoubleFormat.Undefined:
                    return CUSTOM_TWO;
                case DoubleFormat.ZeroCurrency:
                    return CURRENCY_ZERO;
                case DoubleFormat.ThousandSeparator:
                    return THOUSAND_SEPARATOR;
                default:
                    // Undefined falls back to two decimals. Any format not listed throws.
                    throw new ApplicationException("Format not supported: " + format);
            }
        }

        /// <summary>
        /// 3 gives "#.000" and 0 gives "0". A negative count leaves "#." with no decimal digits.
        /// </summary>
        public static string GetFormatString(int decimalPlaces)
        {
            string format = "#.";
            if (decimalPlaces == 0)
            {
                format = CUSTOM_ZERO;
            }
            else
            {
                for (int i = 0; i < decimalPlaces; ++i)
                {
                    format += CUSTOM_ZERO;
                }
            }

            return format;
        }

        #endregion

        #region FormatDouble

        public static string FormatDouble(double value, DoubleFormat format)
        {
            return FormatDouble(value, GetFormatString(format));
        }

        public static double FormatDoubleToNumber(double value, DoubleFormat format)
        {
            NumberFormatInfo info = NumberFormatInfo.CurrentInfo;
            switch (format)
            {
                case DoubleFormat.Percent:
                    return Convert.ToDouble(FormatDouble(value, info.PercentDecimalDigits + 2));
                case DoubleFormat.Currency:
                    return Convert.ToDouble(FormatDouble(value, info.CurrencyDecimalDigits));
                case DoubleFormat.ZeroCurrency:
                    return Convert.ToDouble(FormatDouble(value, 0));
            }
            return Convert.ToDouble(FormatDouble(value, format));
        }

        #endregion
        #region FormatCurrency

        /// <summary>
        /// Used for the grid. Wraps the format string of the given format in a composite format item.
        /// </summary>
        /// <param name="doubleFormat"></param>
        /// <returns></returns>
        public static string GetCustomFormatString(DoubleFormat doubleFormat)
        {
            // For example, TwoDecimalDigits gives "{0:#.00}".
            return "{0:" + GetFormatString(doubleFormat) + "}";
        }

        #endregion

        #region FormatDouble

        public static string FormatDouble(double value, int decimalPlaces)
        {
            return FormatDouble(value, GetFormatString(decimalPlaces));
        }

        public static string FormatDouble(double value, string format)
        {
            return value.ToString(format);
        }

        #endregion
        #region GetPrecisionsForFormat

        /// <summary>
        /// This function can only be used, if the format has two, three, four or five decimal digits.
        /// All other format types will return a 0.
        /// </summary>
        /// <param name="doubleFormat">The format to retrieve the precision from.</param>
        /// <returns>The number of decimals that would represent the given input format, or 0.</returns>
        public static int GetPrecisionsForNumericFormat(DoubleFormat doubleFormat)
        {
            // ZeroDecimalDigits also lands in the default branch and returns 0.
            switch (doubleFormat)
            {
                case DoubleFormat.TwoDecimalDigits:
                    return 2;
                case DoubleFormat.FourDecimalDigits:
                    return 4;
                case DoubleFormat.ThreeDecimalDigits:
                    return 3;
                case DoubleFormat.FiveDecimalDigits:
                    return 5;
                default:
                    return 0;
            }
        }

        public static int GetPrecisionsForFactor(double factor)
        {
            // Non-powers of ten round to the nearest integer: 50 gives 2 and 0.01 gives -2.
            if (factor > 0)
                //and any powers of ten return the actual precision (i.e.: 100 --> 2 && 10000000 --> 7)
                return Convert.ToInt32(Math.Log(factor) / Math.Log(10));

            return 0;
        }

        public static DoubleFormat GetDoubleFormatForPrecision(int precision)
        {
            // Precision 1 and anything above 5 map to Undefined, which GetFormatString renders
            // with two decimals.
            switch (precision)
            {
                case 0:
                    return DoubleFormat.ZeroDecimalDigits;
                case 2:
                    return DoubleFormat.TwoDecimalDigits;
                case 3:
                    return DoubleFormat.ThreeDecimalDigits;
                case 4:
                    return DoubleFormat.FourDecimalDigits;
                case 5:
                    return DoubleFormat.FiveDecimalDigits;
                default:
                    return DoubleFormat.Undefined;
            }
        }
        #endregion

        #region UseSymbolDecimalFormat

        /// <summary>
        /// This rule is used to deal with small values that are rounded to zero when converted to their
        /// decimal representation, for example our strikes/strategy price will commonly have a large number
        /// of decimal placed (i.e. 0.000000000023), when converted to a string this will become zero and some 
        /// logic will fail because zero indicates: not yet quoted (ie. a lazy strike, we'll prefix with a '~')
        /// </summary>
        /// <param name="value">the value to check</param>
        /// <param name="tolerance">a multiplier of the maximum supported number of decimal digits before we perform symbol-specific formatting</param>
        /// <returns>true to use symbol-specific, false otherwise</returns>
        public static bool UseSymbolDecimalFormat(double value, int tolerance = 100)
        {
            // Example: 0.000000000023 gives true. 0 gives false, and so does 150 with the default
            // tolerance.
            return Math.Abs(value) < tolerance && value != 0;
        }

        #endregion
    }
}
