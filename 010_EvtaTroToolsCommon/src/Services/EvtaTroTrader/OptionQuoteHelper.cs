/*
 * Static helpers around the trader service's option analytics. The GetQuote overloads map CALL or
 * PUT to the pricing library's option type and fetch a quote by expiry date or tenor string. Some
 * overloads then set an override underlying value, an override option date, or both on the
 * concrete COptionQuote; every failure is logged and turns into null. The grid helpers build a
 * lognormal band, four standard deviations by default, turn its width into a price increment,
 * locate an at-the-money strike and add strike points to a list.
 */
using System;
using System.Collections.Generic;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;
using FxBPricesInterfaces;
using FxBPrices;
using System.Linq;

namespace EvtaTro.Tools.Common.Services.EvtaTroTrader
{
    public static class OptionQuoteHelper
    {
        /// <summary>
        /// Default number of standard deviations used by the GetPricingRadius and
        /// GetPricingIncrement overloads that take no count.
        /// </summary>
        public const int NUMBER_OF_DEVIATIONS = 4;
        /// <summary>
        /// Divisor that turns daysToExpire into the year fraction used by the standard deviation
        /// and the log-center drift.
        /// </summary>
        public const double DAYS_PER_YEAR = 252;

        /// <summary>
        /// Only CALL and PUT map to an option type and return true; for any other type the out
        /// value stays at the call default and must be ignored.
        /// </summary>
        private static bool IsOptionType(Types type, out fxbOptionType optionType)
        {
            optionType = fxbOptionType.fxOptCall;
            var isOptionType = false;

            switch (type)
            {
                case Types.CALL:
                case Types.PUT:
                    isOptionType = true;
                    optionType = type == Types.PUT ? fxbOptionType.fxOptPut : fxbOptionType.fxOptCall;
                    break;
            }
            return isOptionType;
        }

        /// <summary>
        /// Fetches option quote based on the Strike specified.
        /// </summary>
        /// <param name="strike">Strike to fetch the option quote</param>
        /// <param name="type">Call/Put</param>
        /// <param name="symbol">Product to fetch the quote for</param>
        /// <param name="expiry">Tenor for the product</param>
        /// <returns>OptionQuote</returns>
        public static IOptionQuote GetQuote(double strike, Types type, string symbol, DateTime expiry, IEvtaTroTraderService evtaTroTraderService)
        {
            fxbOptionType optionType;
            // A non-option type is logged and yields null before the service is called. A service
            // exception is also logged and yields null, so null covers both errors and the service
            // returning no quote.
            if (!IsOptionType(type, out optionType))
            {
                LoggingService.Instance.Log("Invalid type passed.");
                return null;
            }

            IOptionQuote quote = null;
            try
            {
                quote = evtaTroTraderService.GetOptionQuote(symbol, expiry, optionType, strike);
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
            }
            return quote;
        }

        /// <summary>
        /// Fetches option quote based on the Strike, Underlying and OptionDateTime specified.
        /// </summary>
        /// <param name="strike">Strike to fetch the option quote</param>
        /// <param name="type">Call/Put</param>
        /// <param name="symbol">Product to fetch the quote for</param>
        /// <param name="expiry">Tenor for the product</param>
        /// <param name="underlying">Custom underlying to be used by analytics engine</param>
        /// <returns>OptionQuote</returns>
        public static IOptionQuote GetQuote(double strike, Types type, string symbol, DateTime expiry,
            IEvtaTroTraderService evtaTroTraderService, double underlying)
        {
            try
            {
                // The cast assumes the service returns a COptionQuote; any other implementation
                // throws InvalidCastException, which is caught below, logged and turned into null.
                var optionQuote = GetQuote(strike, type, symbol, expiry, evtaTroTraderService);
                if (optionQuote == null)
                {
                    return null;
                }
                ((COptionQuote) optionQuote).OverrideUnderlyingValue = underlying;
                return optionQuote;
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
                return null;
            }
        }

        /// <summary>
        /// Fetches option quote based on the Strike and OptionDateTime specified.
        /// </summary>
        /// <param name="strike">Strike to fetch the option quote</param>
        /// <param name="type">Call/Put</param>
        /// <param name="symbol">Product to fetch the quote for</param>
        /// <param name="expiry">Tenor for the product</param>
        /// <param name="optionDateTime">Custom DateTime for to be used by analytics engine</param>
        /// <returns>OptionQuote</returns>
        public static IOptionQuote GetQuote(double strike, Types type, string symbol, DateTime expiry,
            IEvtaTroTraderService evtaTroTraderService, DateTime optionDateTime)
        {
            try
            {
                // Same pattern as the underlying overload, but sets OverrideDateOfOption; a quote
                // of another concrete type also ends in a logged null.
                var optionQuote = GetQuote(strike, type, symbol, expiry, evtaTroTraderService);
                if (optionQuote == null)
                {
                    return null;
                }
                ((COptionQuote) optionQuote).OverrideDateOfOption = optionDateTime;
                return optionQuote;
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
                return null;
            }
        }

        /// <summary>
        /// Fetches option quote based on the Strike specified.
        /// </summary>
        /// <param name="strike">Strike to fetch the option quote</param>
        /// <param name="type">Call/Put</param>
        /// <param name="symbol">Product to fetch the quote for</param>
        /// <param name="tenor">Tenor for the product</param>
        /// <returns>OptionQuote</returns>
        public static IOptionQuote GetQuote(double strike, Types type, string symbol, string tenor, IEvtaTroTraderService evtaTroTraderService)
        {
            fxbOptionType optionType;
            // Identical to the expiry overload except that the service is asked by tenor string
            // rather than by expiry date.
            if (!IsOptionType(type, out optionType))
            {
                LoggingService.Instance.Log("Invalid type passed.");
                return null;
            }

            IOptionQuote quote = null;
            try
            {
                quote = evtaTroTraderService.GetOptionQuote(symbol, tenor, optionType, strike);
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
            }
            return quote;
        }

        /// <summary>
        /// Fetches option quote based on the Strike and Underlying specified.
        /// </summary>
        /// <param name="strike">Strike to fetch the option quote</param>
        /// <param name="type">Call/Put</param>
        /// <param name="symbol">Product to fetch the quote for</param>
        /// <param name="tenor">Tenor for the product</param>
        /// <param name="underlying">Custom underlying to be used by analytics engine</param>
        /// <returns>OptionQuote</returns>
        public static IOptionQuote GetQuote(double strike, Types type, string symbol, string tenor,
            IEvtaTroTraderService evtaTroTraderService, double underlying)
        {
            try
            {
                // Chains to the plain tenor overload and then sets the underlying override on the
                // concrete quote.
                var optionQuote = GetQuote(strike, type, symbol, tenor, evtaTroTraderService);
                if (optionQuote == null)
                {
                    return null;
                }
                ((COptionQuote) optionQuote).OverrideUnderlyingValue = underlying;
                return optionQuote;
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
                return null;
            }
        }

        /// <summary>
        /// Applies both overrides in order: the date overload fetches the quote and sets
        /// OverrideDateOfOption, then this method adds OverrideUnderlyingValue; a failure in either
        /// step yields null.
        /// </summary>
        public static IOptionQuote GetQuote(double strike, Types type, string symbol, string tenor,
            IEvtaTroTraderService evtaTroTraderService, double underlying, DateTime optionDateTime)
        {
            try
            {
                var optionQuote = GetQuote(strike, type, symbol, tenor, evtaTroTraderService, optionDateTime);
                if (optionQuote == null)
                {
                    return null;
                }
                ((COptionQuote) optionQuote).OverrideUnderlyingValue = underlying;
                return optionQuote;
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
                return null;
            }
        }

        /// <summary>
        /// Expiry-date counterpart of the combined tenor overload above, with the same order: date
        /// override first, then underlying.
        /// </summary>
        public static IOptionQuote GetQuote(double strike, Types type, string symbol, DateTime expiry,
            IEvtaTroTraderService evtaTroTraderService, double underlying, DateTime optionDateTime)
        {
            try
            {
                var optionQuote = GetQuote(strike, type, symbol, expiry, evtaTroTraderService, optionDateTime);
                if (optionQuote == null)
                {
                    return null;
                }
                ((COptionQuote) optionQuote).OverrideUnderlyingValue = underlying;
                return optionQuote;
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
                return null;
            }
        }

        /// <summary>
        /// Fetches option quote based on the Strike specified.
        /// </summary>
        /// <param name="strike">Strike to fetch the option quote</param>
        /// <param name="type">Call/Put</param>
        /// <param name="symbol">Product to fetch the quote for</param>
        /// <param name="tenor">Tenor for the product</param>
        /// <param name="optionDateTime">Custom DateTime for to be used by analytics engine</param>
        /// <returns>OptionQuote</returns>
        public static IOptionQuote GetQuote(double strike, Types type, string symbol, string tenor,
            IEvtaTroTraderService evtaTroTraderService, DateTime optionDateTime)
        {
            try
            {
                // Fetches through the plain tenor overload, then sets the date override; the
                // combined tenor overload builds on this one.
                var optionQuote = GetQuote(strike, type, symbol, tenor, evtaTroTraderService);
                if (optionQuote == null)
                {
                    return null;
                }
                ((COptionQuote) optionQuote).OverrideDateOfOption = optionDateTime;
                return optionQuote;
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
                return null;
            }
        }

        /// <summary>
        /// Volatility scaled by the square root of the year fraction, e.g. volatility 0.1 over 63
        /// days gives 0.1 * sqrt(0.25) = 0.05.
        /// </summary>
        public static double GetStandardDeviation(double volatility, double daysToExpire)
        {
            return volatility*Math.Sqrt(daysToExpire/DAYS_PER_YEAR);
        }

        /// <summary>
        /// Gets the price at the specified number of deviations.
        /// </summary>
        public static double GetDeviationPrice(double numberOfDeviations, double underlying, double volatility,
            double domesticInterest, double foreignInterest, double daysToExpire, ref double center)
        {
            // Computes the log center ln(underlying) + (domestic - foreign - volatility²/2) * days
            // / 252, reports its exp through center, and returns the price numberOfDeviations
            // standard deviations away in log space. Example: underlying 1.0, volatility 0.1, both
            // rates 0, 63 days give log center -0.00125, center 0.99875, and 4 deviations give
            // exp(0.19875) ≈ 1.2199. A negative underlying returns 0 and leaves center untouched;
            // an underlying of 0 gives center 0 and result 0 because Log(0) is negative infinity.
            if (underlying < 0) return 0;
            var logCenter = GetLogPricingCenter(underlying, volatility, domesticInterest, foreignInterest, daysToExpire);
            center = Math.Exp(logCenter);
            var logDeviationPrice = GetLogDeviationPrice(numberOfDeviations, logCenter, volatility, domesticInterest,
                foreignInterest, daysToExpire);
            return Math.Exp(logDeviationPrice);
        }

        /// <summary>
        /// Variant for a known center: it works from ln(center) and skips the drift step, and a
        /// center of 0 or less returns 0. Calls passing an int count and no ref center resolve
        /// here.
        /// </summary>
        public static double GetDeviationPrice(int numberOfDeviations, double center, double volatility,
            double domesticInterest, double foreignInterest, double daysToExpire)
        {
            if (center <= 0) return 0;
            var logDeviationPrice = GetLogDeviationPrice(numberOfDeviations, Math.Log(center), volatility,
                domesticInterest, foreignInterest, daysToExpire);
            return Math.Exp(logDeviationPrice);
        }

        /// <summary>
        /// Shifts the log center by numberOfDeviations standard deviations; a negative count moves
        /// below the center.
        /// </summary>
        private static double GetLogDeviationPrice(double numberOfDeviations, double logCenter, double volatility,
            double domesticInterest, double foreignInterest, double daysToExpire)
        {
            return logCenter + numberOfDeviations*GetStandardDeviation(volatility, daysToExpire);
        }

        /// <summary>
        /// Log of the underlying plus the drift (domestic - foreign - volatility²/2) over the year
        /// fraction.
        /// </summary>
        private static double GetLogPricingCenter(double underlying, double volatility, double domesticInterest,
            double foreignInterest, double daysToExpire)
        {
            return Math.Log(underlying) +
                   (domesticInterest - foreignInterest - 0.5*Math.Pow(volatility, 2))*daysToExpire/DAYS_PER_YEAR;
        }

        /// <summary>
        /// Distance from center to the price four standard deviations above it, e.g. 1.2199 -
        /// 0.99875 ≈ 0.2211 with the example numbers above; center receives the computed center.
        /// </summary>
        public static double GetPricingRadius(double underlying, double volatility, double domesticInterest,
            double foreignInterest, double daysToExpire, ref double center)
        {
            return GetPricingRadius(NUMBER_OF_DEVIATIONS, underlying, volatility, domesticInterest, foreignInterest,
                daysToExpire, ref center);
        }

        private static double GetPricingRadius(double numberOfDeviations, double underlying, double volatility,
            double domesticInterest, double foreignInterest, double daysToExpire, ref double center)
        {
            // A negative underlying returns a radius of 0 and leaves center unchanged, which makes
            // GetPricingIncrement fall back to its default.
            if (underlying < 0) return 0;
            var firstPrice = GetDeviationPrice(numberOfDeviations, underlying, volatility, domesticInterest, foreignInterest, daysToExpire, ref center);
            return firstPrice - center;
        }

        /// <summary>
        /// Derives the increment from the at-the-money call quote for the symbol: its volatility
        /// plus volIncrement, its days to expiry, bid underlying and mid domestic and foreign
        /// rates. Without a quote the default increment is returned and center is not set.
        /// Exceptions from GetATMStrike or from the COptionQuote cast are not caught here and reach
        /// the caller.
        /// </summary>
        public static double GetPricingIncrement(string symbol, double volIncrement, DateTime expiry,
            int numberOfDataPoints, int digits, ref double center, double defaultPriceIncrement, IEvtaTroTraderService evtaTroTraderService)
        {
            var atmCallOptionQuote = GetATMCallOptionQuote(symbol, expiry, evtaTroTraderService);
            if (atmCallOptionQuote != null)
            {
                var volatility = atmCallOptionQuote.OptionCalcData(OptionCalcValueTypes.fxOptCalcVol) + volIncrement;
                var daysToExpire = atmCallOptionQuote.DaysToExpire;
                var underlying = atmCallOptionQuote.UnderlyingValue(PriceValueTypes.fxBid);
                var interestRate = ((COptionQuote) atmCallOptionQuote).IRUsed(PriceValueTypes.fxMid);
                var domestic = interestRate.Domestic;
                var foreign = interestRate.Foreign;
                return GetPricingIncrement(underlying, volatility, domestic, foreign, daysToExpire,
                    numberOfDataPoints, digits, ref center, defaultPriceIncrement);
            }
            return defaultPriceIncrement;
        }

        /// <summary>
        /// Rounds the last price to the nearest multiple of the strike increment configured for the
        /// fixed root tenor. Example: last 1.2345 with increment 0.005 gives 246.9, rounded to 247,
        /// so the strike is 1.235. Convert.ToInt32 rounds halves to even, and a zero increment
        /// makes the quotient infinite or NaN, so the conversion throws OverflowException.
        /// </summary>
        public static double GetATMStrike(string symbol, IEvtaTroTraderService evtaTroTraderService, out double last, out double strikeIncrement)
        {
            last = evtaTroTraderService.GetPricesService(symbol).GetLast();
            const string rootTenor = "1MF";
            strikeIncrement = evtaTroTraderService.GetPricesSettingsService(symbol, rootTenor).GetStrikeIncrement();
            return Convert.ToInt32(last/strikeIncrement)*strikeIncrement;
        }

        /// <summary>
        /// Default-width overload that passes NUMBER_OF_DEVIATIONS.
        /// </summary>
        public static double GetPricingIncrement(double last, double volatility, double domesticInterest,
            double foreignInterest, double daysToExpire, int numberOfDataPoints,
            int digits, ref double center, double defaultPriceIncrement)
        {
            return GetPricingIncrement(NUMBER_OF_DEVIATIONS, last, volatility, domesticInterest, foreignInterest,
                daysToExpire, numberOfDataPoints, digits, ref center, defaultPriceIncrement);
        }

        /// <summary>
        /// Spreads twice the radius across numberOfDataPoints - 1 gaps, rounded to digits. Example:
        /// radius 0.2211, 21 points and 4 digits give 0.4422 / 20 = 0.02211, rounded to 0.0221. A
        /// radius of 0 or less returns defaultPriceIncrement, and with one data point the division
        /// is by zero and yields infinity.
        /// </summary>
        public static double GetPricingIncrement(double numberOfDeviations, double last, double volatility,
            double domesticInterest, double foreignInterest, double daysToExpire, int numberOfDataPoints,
            int digits, ref double center, double defaultPriceIncrement)
        {
            var pricingRadius = GetPricingRadius(numberOfDeviations, last, volatility, domesticInterest, foreignInterest,
                daysToExpire, ref center);

            if (pricingRadius > 0)
                return Math.Round((2*pricingRadius)/(numberOfDataPoints - 1), digits);
            return defaultPriceIncrement;
        }

        /// <summary>
        /// Fetches the call quote at the strike from GetATMStrike; its last price and strike
        /// increment outputs are discarded.
        /// </summary>
        private static IOptionQuote GetATMCallOptionQuote(string symbol, DateTime expiry,
            IEvtaTroTraderService evtaTroTraderService)
        {
            double last, strikeIncrement;
            var strike = GetATMStrike(symbol, evtaTroTraderService, out last, out strikeIncrement);
            return GetQuote(strike, Types.CALL, symbol, expiry, evtaTroTraderService);
        }

        /// <summary>
        /// Places point index on a grid centered on strike. (numberOfDataPoints - 1)/2 is integer
        /// division: with 21 points, index 0 gives strike - 10 * increment and index 10 gives
        /// strike, while with 20 points the middle offset is 9, so the grid sits half a step off
        /// center. Values below 0 are clamped to 0.
        /// </summary>
        public static double GetUnderlying(int index, double increment, double strike, int numberOfDataPoints)
        {
            var value = strike + (index - (numberOfDataPoints - 1)/2)*increment;

            if (value < 0)
                return 0;

            return value;
        }

        public static void AddStrikePoints(List<double> strikeList, double newStrike, int digits,
            Action<double> addAction, double increment,
            double minUnderlying, double maxUnderlying)
        {
            // Format Undefined makes the main overload derive the format from digits.
            AddStrikePoints(strikeList, newStrike, digits, addAction, increment,minUnderlying, maxUnderlying, DoubleFormat.Undefined);
        }

        /// <summary>
        /// Adds candidate strikes only through addAction and never modifies strikeList directly;
        /// strikeList serves for default bounds and duplicate checks.
        /// </summary>
        public static void AddStrikePoints(List<double> strikeList, double newStrike, int digits,
            Action<double> addAction, double increment,
            double minUnderlying, double maxUnderlying, DoubleFormat format)
        {
            if (DoubleFormat.Undefined == format)
                format = FormatHelper.GetDoubleFormatForPrecision(digits);

            // A negative bound means the list's own minimum or maximum is used, which needs a
            // non-empty list because Min and Max throw InvalidOperationException on an empty one.
            if (minUnderlying < 0) minUnderlying = strikeList.Min();
            if (maxUnderlying < 0) maxUnderlying = strikeList.Max();

            if (increment > 0)
            {
                // When the new strike lies outside the range and increment is positive, the grid
                // is extended from the nearer bound toward it by ceil(diff / increment) + 3 steps,
                // i.e. three steps past the first point at or beyond the new strike. Example: max
                // 1.30, new strike 1.3125, increment 0.01: diff 0.0125 needs 2 steps plus 3,
                // adding 1.31 through 1.35.
                if (newStrike < minUnderlying || newStrike > maxUnderlying)
                {
                    var diff = 0.0;
                    var withUnderlying = 0.0;
                    var multiplier = 1;

                    if (newStrike < minUnderlying)
                    {
                        diff = minUnderlying - newStrike;
                        withUnderlying = minUnderlying;
                        multiplier = -1;
                    }
                    else
                    {
                        diff = newStrike - maxUnderlying;
                        withUnderlying = maxUnderlying;
                    }
                    var numberOfPoints = (int) Math.Ceiling(diff/increment) + 3;

                    for (var i = 1; i <= numberOfPoints; i++)
                    {
                        // Each point is normalised through FormatHelper with the chosen format and
                        // rounded to digits before the exact equality check; points of 0 or below,
                        // or already in the list, are skipped.
                        var finalStrike =
                            Math.Round(
                                FormatHelper.FormatDoubleToNumber(withUnderlying + multiplier*i*increment, format),
                                digits);
                        if (finalStrike > 0 && !strikeList.Contains(finalStrike))
                        {
                            addAction(finalStrike);
                        }
                    }
                }
            }

            // Independently of the range, adds the values one unit of the last digit above and
            // below the new strike, e.g. 1.3126 and 1.3124 for 1.3125 at 4 digits. The new strike
            // itself reaches addAction only if it coincides with a grid point, and a negative
            // digits value skips this step.
            if (newStrike > 0 && digits >= 0)
            {
                var multiplier = 1/Math.Pow(10, digits);
                var upPoint = Math.Round(newStrike + multiplier, digits);
                var dnPoint = Math.Round(newStrike - multiplier, digits);

                if (!strikeList.Contains(upPoint))
                {
                    addAction(upPoint);
                }

                if (dnPoint > 0 && !strikeList.Contains(dnPoint))
                {
                    addAction(dnPoint);
                }
            }
        }
    }
}
