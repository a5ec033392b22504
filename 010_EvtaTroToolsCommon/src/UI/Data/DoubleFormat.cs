namespace EvtaTro.Tools.Common.UI.Data
{
    /// <summary>
    /// Decimal places for numeric display are derived from this format.
    /// </summary>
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
        ThousandSeparator
    }
}
