/*
 * Identifies which pricing setting an input refers to; AtTheMoney is an alias of
 * AtTheMoneyVolatility, not a separate value.
 */
namespace EvtaTro.Tools.Common.UI.Controls.Settings
{
    public enum SettingsInput
    {
        NotSpecified,
        Crux,
        AtTheMoneyVolatility,
        StrikeIncrement,
        Spread,
        DomesticInterest,
        ForeignInterest,
        SlopeLower,
        SlopeUpper,
        CurveLower,
        CurveUpper,
        AtTheMoney = AtTheMoneyVolatility
    }
}
