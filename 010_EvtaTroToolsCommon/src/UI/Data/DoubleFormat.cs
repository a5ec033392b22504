/*
 * Number formats for displaying doubles. Only the eleven members up to PricesInScientificNotation
 * have distinct values, and every later name is an alias of one of them, so a switch or comparison
 * treats an alias exactly as its target.
 */
namespace EvtaTro.Tools.Common.UI.Data
{
    public enum DoubleFormat
    {
        Undefined,
        TwoDecimalDigits,
        ThreeDecimalDigits,
        FourDecimalDigits,
        Percent,
        Currency,
        ZeroCurrency,
        ZeroDecimalDigits,
        FiveDecimalDigits,
        ThousandSeparator,
        PricesInScientificNotation,
        Default = Undefined, Decimal = TwoDecimalDigits, Double3 = ThreeDecimalDigits, Pips = FourDecimalDigits, Double5 = FiveDecimalDigits,
        /// <summary>
        /// All three percent names share one value, so the value cannot tell one decimal place from
        /// two.
        /// </summary>
        Percentage = Percent, PercentTwoPlaces = Percent, PercentOnePlace = Percent, Money = ZeroCurrency,
        Integer = ThousandSeparator, IntegerWithoutDigitGrouping = ZeroDecimalDigits,
        TwoDecimalPlaces = TwoDecimalDigits, TwoDecimalPoints = TwoDecimalDigits, Decimal2 = TwoDecimalDigits,
        Precision3 = ThreeDecimalDigits, _3Digits = ThreeDecimalDigits, F3 = ThreeDecimalDigits,
        FourDecimalPlaces = FourDecimalDigits, FourDecimals = FourDecimalDigits, Precision4 = FourDecimalDigits, Decimal4 = FourDecimalDigits,
        Format4DecimalPlaces = FourDecimalDigits, Pip = FourDecimalDigits,
        /// <summary>
        /// NDigitsWithExponent equals FourDecimalDigits, not PricesInScientificNotation.
        /// </summary>
        FiveDecimalPoints = FiveDecimalDigits, Fx5Digits = FiveDecimalDigits, NDigitsWithExponent = FourDecimalDigits,
        QtySize = ThousandSeparator, NoFormat = Undefined
    }
}
