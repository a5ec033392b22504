/*
 * Derives the pricing values used to place nearby constant lines for one symbol, and does all of
 * the work in the constructor. It first gets the last price, the days to the target date and the
 * at-the-money strike. It then looks up a call quote at that strike on the next business-day
 * expiry and reads the quote's at-the-money volatility and mid interest rates. OptionQuoteHelper
 * turns these values into PricingIncrement and Center. After construction every field is readonly,
 * so GetDeviationPrice keeps working from that snapshot and never refreshes it.
 */
using System;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;

namespace EvtaTro.Tools.Common.Calculations
{
    /// <summary>
    /// Represents indicator used for volatility pricing model.
    /// NearByCalculator contains values usesfull for calculating nearby constant lines.
    /// </summary>
    public class NearByCalculator
    {
        private const double NEAR_BY_DAYS_TO_EXPIRE = 999;

        private readonly IEvtaTroTraderService m_Service;
        private readonly string m_Symbol;
        /// <summary>
        /// Target date; its days to expiry are counted from RunDate, not from the current time.
        /// </summary>
        private readonly DateTime m_Date;

        private readonly double m_ATMVol;
        private readonly double m_StrikeIncrement;
        private readonly double m_DtE;
        private readonly double m_DomesticInterest;
        private readonly double m_ForeignInterest;

        /// <summary>
        /// Last price of the target symbol.
        /// </summary>
        public readonly double Last;

        /// <summary>
        /// Center nearby calculated.
        /// </summary>
        public readonly double Center;

        /// <summary>
        /// Nearby price increment.
        /// </summary>
        public readonly double PricingIncrement;

        /// <summary>
        /// Date when calculation was performed.
        /// </summary>
        public readonly DateTime RunDate;

        /// <summary>
        /// Double format associated with this calculator.
        /// </summary>
        public DoubleFormat DoubleFormat { get; }

        /// <summary>
        /// Provides decimal places count that is used for double format.
        /// </summary>
        public readonly int DecimalPlaces;

        /// <summary>
        /// Uses four deviations when it computes the pricing increment.
        /// </summary>
        public NearByCalculator(IEvtaTroTraderService service, string symbol, DateTime date, double volatilityPercentAdjustment, DoubleFormat doubleFormat, int underlyingCount)
            : this(service, symbol, date, volatilityPercentAdjustment, doubleFormat, underlyingCount, 4)
        {
        }

        public NearByCalculator(IEvtaTroTraderService service, string symbol, DateTime date, double volatilityPercentAdjustment, DoubleFormat doubleFormat, int underlyingCount, double numberOfDeviations)
        {
            m_Service = service;
            m_Symbol = symbol;
            m_Date = date;
            DoubleFormat = doubleFormat;
            // RunDate must be set before the next call, because GetDtE subtracts it from the
            // target date.
            RunDate = m_Service.GetServerTime();

            // Last, m_DtE and m_StrikeIncrement are readonly fields, written here through out
            // parameters, which C# allows only in a constructor.
            FxBPricesInterfaces.IOptionQuote targetOptionQuote = CalculateAtTheMoneyQuote(out Last, out m_DtE, out m_StrikeIncrement);
            // If no quote is found (empty symbol, no calendar or no matching quote), m_ATMVol and
            // both interest rates stay 0 but are still passed to GetPricingIncrement.
            if (targetOptionQuote != null)
            {
                FxBPricesInterfaces.PriceValueTypes interestType = FxBPricesInterfaces.PriceValueTypes.pxMid;
                // The adjustment is given in percent points, so an ATM volatility of 0.10 with an
                // adjustment of 2 becomes 0.12.
                m_ATMVol = targetOptionQuote.OptionCalcData(FxBPricesInterfaces.OptionCalcValueTypes.octVolatilityAtm) + volatilityPercentAdjustment / 100;
                // A direct cast to the concrete COptionQuote is needed to reach IRUsed; any other
                // IOptionQuote implementation throws InvalidCastException here.
                FxBPrices.COptionQuote.InterestRates interestRates = ((FxBPrices.COptionQuote)targetOptionQuote).IRUsed(interestType);
                m_DomesticInterest = interestRates.Domestic;
                m_ForeignInterest = interestRates.Foreign;
            }

            // Computed before the next line because the decimal places are an input to
            // GetPricingIncrement.
            DecimalPlaces = FormatHelper.GetPrecisionsForNumericFormat(doubleFormat);

            // Center is passed by ref and has no other assignment, so its value is whatever
            // GetPricingIncrement writes into it.
            PricingIncrement = OptionQuoteHelper.GetPricingIncrement(numberOfDeviations, Last, m_ATMVol, m_DomesticInterest, m_ForeignInterest, m_DtE, underlyingCount, DecimalPlaces, ref Center, m_StrikeIncrement);
        }

        /// <summary>
        /// Returns deviation price for passed number of deviations.
        /// </summary>
        /// <param name="numberOfDeviations">Number of deviations.</param>
        public double GetDeviationPrice(int numberOfDeviations)
        {
            // Deviations are measured from Center, not from Last, with the volatility, rates and
            // days stored at construction.
            return OptionQuoteHelper.GetDeviationPrice(numberOfDeviations, Center, m_ATMVol, m_DomesticInterest, m_ForeignInterest, m_DtE);
        }

        /// <summary>
        /// With an empty symbol it returns zeros and null and makes no service call; otherwise it
        /// reads the price, the days and the strike, and discards the first out value of
        /// GetATMStrike.
        /// </summary>
        private FxBPricesInterfaces.IOptionQuote CalculateAtTheMoneyQuote(out double last, out double daysToExpire, out double strikeIncrement)
        {
            if (string.IsNullOrEmpty(m_Symbol))
            {
                last = 0;
                daysToExpire = 0;
                strikeIncrement = 0;
                return null;
            }

            last = m_Service.GetPricesService(m_Symbol).GetLast();
            daysToExpire = GetDtE(m_Date);
            double atTheMoney = OptionQuoteHelper.GetATMStrike(m_Symbol, m_Service, out _, out strikeIncrement);
            return GetNearByATMQuote(atTheMoney, daysToExpire, m_Symbol);
        }

        /// <summary>
        /// Returns fractional days, for example 2.5 for a target 60 hours after RunDate; a target
        /// on or before RunDate gives 1.
        /// </summary>
        private double GetDtE(DateTime targetDate)
        {
            double diff = targetDate.Subtract(RunDate).TotalDays;
            if (diff <= 0) return 1;
            return diff;
        }

        private FxBPricesInterfaces.IOptionQuote GetNearByATMQuote(double atTheMoneyStrike, double daysToExpire, string symbol)
        {
            // This reads the server time again instead of using RunDate, so the result can differ
            // slightly from the moment m_DtE was measured from.
            DateTime expiryDate = m_Service.GetServerTime().AddDays(daysToExpire);
            FxBPricesInterfaces.IFXCalendar pricesCalendar = null;
            FxBPrices.CSymbol symbolObj = null;
            FxBPricesInterfaces.IOptionQuote atTheMoneyQuote = null;

            FxBPricesInterfaces.ICompanyPrices cpObj = m_Service.GetCurrentPrice(m_Symbol);
            if (cpObj != null)
                symbolObj = cpObj.Symbol as FxBPrices.CSymbol;
            if (symbolObj != null)
            {
                FxBPricesInterfaces.IFxBPricesRemote2 pRemote = m_Service.GetPricesRemote();
                if (pRemote != null)
                    pricesCalendar = pRemote.Calendar;
            }
            // A calendar is available only when both the CSymbol cast and GetPricesRemote succeed;
            // without one the method returns null.
            if (pricesCalendar != null)
            {
                // Moves the expiry to a business day of the pair's two currencies before the quote
                // is requested.
                expiryDate = pricesCalendar.CurrentBusinessDay(expiryDate, symbolObj.CCY1, symbolObj.CCY2, true);
                // The quote is always a CALL, whichever line type the caller draws.
                atTheMoneyQuote = OptionQuoteHelper.GetQuote(atTheMoneyStrike, Types.CALL, symbol, expiryDate, m_Service);
            }
            return atTheMoneyQuote;
        }
    }
}
