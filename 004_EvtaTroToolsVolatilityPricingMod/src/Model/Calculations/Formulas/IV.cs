/*
 * Finds the volatility at which the pricing library's theoretical price for a call or put equals a
 * given premium. It builds a price context for the symbol's expiration, fills it from the passed
 * Settings and the prices-settings service, and requests an option quote with the underlying
 * overridden. It then repeatedly sets the quote's volatility and reads TheoPrice, running a secant
 * search that restarts from a doubled seed until the result lies in [0, 10). An unknown type, a
 * null quote or any pricing exception gives 0.
 */
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.UI.Data;
using System;
using EvtaTro.Tools.Common.Services.FxPricesSettings;
using FxBPrices;
using FxBPricesInterfaces;

namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Formulas
{

    internal static class IV
    {
        #region Public Methods

        /// <summary>
        /// Result is 0 when no volatility is found; otherwise it is the secant estimate on the same
        /// scale as the OverrideVolatility values.
        /// </summary>
        public static double CalculateIV(Types type, double underlying, double strike, double dtE, double riskFreeRate,
            double fxRate, double premium, string symbol, string tenor, IEvtaTroTraderService evtaTroTraderService, Settings s)
        {
            // psS supplies the expiration date and minimum spread; every other setting comes from
            // s.
            IPricesSettingsService psS = evtaTroTraderService.GetPricesSettingsService(symbol, tenor);
            DateTime ExpirationDateValue;

            IFxBPricesRemote2 remote = evtaTroTraderService.GetPricesRemote();

            // The settings objects below are all built from companyPrices, so its symbol is set
            // first.
            ICompanyPrices companyPrices = new CCompanyPrices(ref remote);
            companyPrices.Prices.Symbol = symbol;

            ICompanySettings companySettings = new CCompanySettings(ref companyPrices);
            ICompanySettingsCollection companySettingsCollection = new CCompanySettingsCollection(ref companyPrices);
            IPricesSettings pricesSettings = new CPricesSettings(ref companyPrices);

            // This date is the key passed to each get_PricesSettings call below, so it is put on
            // pricesSettings before the Add.
            ExpirationDateValue = psS.GetExpirationDate();
            pricesSettings.ExpirationDate = ExpirationDateValue;

            companySettings.Add(pricesSettings);

            // Change Settings
            companySettings.get_PricesSettings(ExpirationDateValue).set_SettingsData(SettingValueTypes.STDomesticInterest, s.DomesticInterest);
            companySettings.get_PricesSettings(ExpirationDateValue).set_SettingsData(SettingValueTypes.STForeignInterest, s.ForeignInterest);
            companySettings.get_PricesSettings(ExpirationDateValue).set_SettingsData(SettingValueTypes.STCrux, s.Crux);
            companySettings.get_PricesSettings(ExpirationDateValue).set_SettingsData(SettingValueTypes.STStrikeIncrement, s.StrikeIncrement);
            companySettings.get_PricesSettings(ExpirationDateValue).set_SettingsData(SettingValueTypes.STSpread, s.Spread);
            companySettings.get_PricesSettings(ExpirationDateValue).set_SettingsData(SettingValueTypes.STSlopeLower, s.SlopeLower);
            companySettings.get_PricesSettings(ExpirationDateValue).set_SettingsData(SettingValueTypes.STSlopeUpper, s.SlopeUpper);
            companySettings.get_PricesSettings(ExpirationDateValue).set_SettingsData(SettingValueTypes.STCurveLower, s.CurveLower);
            companySettings.get_PricesSettings(ExpirationDateValue).set_SettingsData(SettingValueTypes.STCurveUpper, s.CurveUpper);
            companySettings.get_PricesSettings(ExpirationDateValue).set_SettingsData(SettingValueTypes.MinimumSpread, psS.GetMinimumSpread());
            companySettings.get_PricesSettings(ExpirationDateValue).set_SettingsData(SettingValueTypes.ATMVolatility, s.AtTheMoney);
            // Analytics and Enabled are fixed at 0 and 1 whatever s holds.
            companySettings.get_PricesSettings(ExpirationDateValue).set_SettingsData(SettingValueTypes.STAnalytics, 0);
            companySettings.get_PricesSettings(ExpirationDateValue).set_SettingsData(SettingValueTypes.Enabled, 1);

            companySettings.get_PricesSettings(ExpirationDateValue).ExpirationDate = psS.GetExpirationDate();
            companySettingsCollection.Add(companySettings);
            // The settings are attached before the quote is requested, so the quote is priced with
            // them.
            companyPrices.SettingsModels = companySettingsCollection;
            
            // create quote
            IOptionQuote option;
            // Only CALL and PUT are priced; any other type returns 0 without requesting a quote.
            switch (type)
            {
                case Types.CALL:
                    option = evtaTroTraderService.GetOptionQuote(ref companyPrices, ExpirationDateValue, fxbOptionType.Call, strike);
                    ((COptionQuote)option).OverrideUnderlyingValue = underlying;
                    break;

                case Types.PUT:
                    option = evtaTroTraderService.GetOptionQuote(ref companyPrices, ExpirationDateValue, fxbOptionType.Put, strike);
                    ((COptionQuote)option).OverrideUnderlyingValue = underlying;
                    break;

                default:
                    return 0;
            }

            if (option == null)
            {
                return 0;
            }

            // k and option are the same object, so each OverrideVolatility set through k changes
            // what option.PriceData returns.
            COptionQuote k = (COptionQuote)option;

            // declare variables
            double IV = 0.00;
            double newIV = 0.00;
            double takeQuoteValue = 0.00;

            // initialize quote
            k.SetOverrideFeeds("0");
            // A volatility of 1E-15 stands in for zero, giving the lowest theoretical price this
            // quote can reach.
            k.OverrideVolatility = 0.000000000000001;
            // calculate
            // -> get premium for IV = 1E-15
            try
            {
                // Any exception from the pricer is logged and the method gives 0, here and in both
                // loop calls.
                takeQuoteValue = option.PriceData(PriceValueTypes.TheoPrice);
            }
            catch (Exception e)
            {
                LoggingService.Instance.Log(e + "");
                return 0;
            }
            // -> check whether the premium is below the price at zero volatility
            if (takeQuoteValue - premium > 0)
            {
                // The premium is under the price at almost zero volatility, so 0 is returned; for
                // example a floor of 1.2 against a premium of 1.0 leaves 0.2 > 0.
                return IV;
            }

            // -> proceed
            double IVinput = 0.25;
            // IVinput seeds each outer pass; the inner search starts from xa = IVinput and xb = 5
            // × IVinput.
            bool strictCondition = false;

            while (!strictCondition)
            {
                // first volatility point
                double xa = IVinput;

                // second volatility point
                double xb = xa * 5;

                // error for first volatility input
                double xc = 1;

                // cycle until error is lower than threshold
                while (Math.Abs(xc) >= 0.0001)
                {
                    // error
                    double f1;
                    double f2;

                    // IVinput = xa
                    k.OverrideVolatility = xa;
                    try
                    {
                        takeQuoteValue = option.PriceData(PriceValueTypes.TheoPrice);
                    }
                    catch (Exception e)
                    {
                        LoggingService.Instance.Log(e + "");
                        return 0;
                    }
                    // f1 and f2 are the price errors at xa and xb; the search looks for a
                    // volatility where the error is zero.
                    f1 = takeQuoteValue - premium;

                    // IV input = xb
                    k.OverrideVolatility = xb;
                    try
                    {
                        takeQuoteValue = option.PriceData(PriceValueTypes.TheoPrice);
                    }
                    catch (Exception e)
                    {
                        LoggingService.Instance.Log(e + "");
                        return 0;
                    }
                    f2 = takeQuoteValue - premium;

                    // error check
                    if (f2 != f1)
                    {
                        // Secant step: the line through (xa, f1) and (xb, f2) crosses zero at
                        // newIV; with xa 0.25, f1 −2, xb 1.25, f2 3 it gives (0.75 + 2.5) / 5 =
                        // 0.65.
                        newIV = (f2 * xa - f1 * xb) / (f2 - f1);
                    }
                    else
                    {
                        // Equal errors would divide by zero, so the midpoint is taken instead,
                        // e.g. (0.25 + 1.25) / 2 = 0.75.
                        newIV = (xa + xb) / 2.0;
                    }

                    // calculate new error
                    xc = xb - newIV;

                    // set new iteration variables
                    xa = xb;
                    // The step xc = xb − newIV is taken before the shift; xb 0.65 and newIV
                    // 0.64995 give xc 0.00005, which ends the inner loop.
                    xb = newIV;
                }

                // set implied volatility
                IV = newIV;
                // A result above 100000 becomes 0, which then passes the range check below and is
                // returned.
                if (newIV > 100000)
                {
                    IV = 0;
                }

                // Results in [0, 10) end the search; anything else doubles the seed, 0.25 to 0.5
                // to 1.0, and reruns the secant search from it.
                if (IV >= 0 && IV < 10)
                    strictCondition = true;
                else
                    IVinput = 2 * IVinput;
            }

            return IV;
        }

        #endregion
    }

}
