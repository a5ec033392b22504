/*
 * Reads the pricing settings for one symbol at a tenor or expiry: the expiry date, the interest
 * rates, the crux, slope and curve parameters, the strike increment and the spread.
 */
using System;

namespace EvtaTro.Tools.Common.Services.FxPricesSettings
{
    /// <summary>
    /// Provides prices data for certain symbol.
    /// </summary>
    public interface IPricesSettingsService
    {
        DateTime GetExpirationDate();
        double GetDomesticInterest();
        double GetForeignInterest();
        double GetCrux();
        double GetAtTheMoney();
        double GetSlopeLower();
        double GetSlopeUpper();
        double GetCurveLower();
        double GetCurveUpper();
        double GetStrikeIncrement();
        double GetMinimumSpread();

        /// <summary>
        /// Unlike the other getters, this one takes a server time to count the days from.
        /// </summary>
        double GetDaysToExpire(DateTime serverTime);
    }
}
