/*
 * Builds and enforces a strike grid around the at-the-money strike of one symbol. ATMStrike rounds
 * the live last price to a multiple of the strike increment. The standard grid has 60 strikes
 * spaced one increment apart, starting 19 steps below ATM for calls (ATM−19 to ATM+40) and 39
 * steps below for puts (ATM−39 to ATM+20). When the ANY_STRIKE_PRICE_VALID check in the base class
 * allows custom strikes, limits widen to 0 and decimal.MaxValue and strikes only snap to the
 * increment; otherwise they snap to the grid. The increment is read once and cached, while ATM is
 * re-read from the price service on every access.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.FxPrices;
using EvtaTro.Tools.Common.Services.FxPricesSettings;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.Common.Calculations
{
    public class StrikeCalculator : CalculatorBase
    {
        private readonly IPricesSettingsService m_Settings;
        private readonly IPricesService m_Prices;
        /// <summary>
        /// Null until StrikeIncrement is first read; after that the settings service is not
        /// consulted again.
        /// </summary>
        private double? m_StrikeIncrement;
        private int m_Precision;

        private const double StrikeCountAbove = 19;
        private const double StrikeCountBelow = 39;
        private const double StrikeCount = 60;

        /// <summary>
        /// Rejects a null or empty symbol with ArgumentException. The public constructors then add
        /// the settings service and the strike precision, looked up by tenor or by expiry.
        /// </summary>
        private StrikeCalculator(IEvtaTroTraderService evtaTroTraderService, string symbol)
            : base(evtaTroTraderService, symbol, "PRODUCT_SETTINGS", "ANY_STRIKE_PRICE_VALID")
        {
            if (string.IsNullOrEmpty(symbol))
            {
                throw new ArgumentException("Product identifier must not be null or blank.", nameof(symbol));
            }

            m_Prices = evtaTroTraderService.GetPricesService(symbol);
        }

        public StrikeCalculator(IEvtaTroTraderService evtaTroTraderService, string symbol, string tenor)
            : this(evtaTroTraderService, symbol)
        {
            m_Settings = evtaTroTraderService.GetPricesSettingsService(symbol, tenor);
            m_Precision = evtaTroTraderService.FinancialDataFormats.GetStrikeDecimalPlaces(symbol, tenor);
        }

        public StrikeCalculator(IEvtaTroTraderService evtaTroTraderService, string symbol, DateTime expiry)
            : this(evtaTroTraderService, symbol)
        {
            m_Settings = evtaTroTraderService.GetPricesSettingsService(symbol, expiry);
            m_Precision = evtaTroTraderService.FinancialDataFormats.GetStrikeDecimalPlaces(symbol, expiry);
        }

        public double StrikeIncrement
        {
            get
            {
                if (!m_StrikeIncrement.HasValue)
                {
                    // GetStrikeIncrement replaces a zero setting with 1, which keeps the division
                    // in NearestStrikeIncrement and the grid step nonzero.
                    m_StrikeIncrement = GetStrikeIncrement();
                }

                return m_StrikeIncrement.Value;
            }
        }

        public double ATMStrike
        {
            get
            {
                double last = m_Prices.GetLast();
                // A zero last price becomes 1, so ATM rounds from 1; with an increment of 0.5 that
                // gives 1.0.
                if (last == 0)
                    last = 1;
                return NearestStrikeIncrement(last);
            }
        }

        public bool IsCustomStrikeEnabled(int account, long quantity)
        {
            return IsCustomValueEnabled(account, quantity, 0);
        }

        /// <summary>
        /// A zero oldStrike starts from ATM. With custom strikes the value snaps to the nearest
        /// increment. Otherwise a positive strike moves down to the largest grid strike at or below
        /// it: with grid 1.10 and 1.15, 1.13 becomes 1.10, not the nearer 1.15. A negative strike
        /// is returned unchanged.
        /// </summary>
        public double NearestValidStrike(int account, double oldStrike, long quantity, Types type)
        {
            double newStrike = oldStrike == 0 ? ATMStrike : oldStrike;
            if (IsCustomStrikeEnabled(account, quantity))
            {
                newStrike = NearestStrikeIncrement(newStrike);
            }
            else if (oldStrike > 0)
            {
                double[] strikes = CalculateStandardStrikes(type);
                IEnumerable<double> lowerStrikes = strikes.Where(s => s <= oldStrike);
                IEnumerable<double> higherStrikes = strikes.Where(s => s >= oldStrike);
                double? targetStrike = null;
                if (lowerStrikes != null && lowerStrikes.Count() > 0)
                {
                    targetStrike = lowerStrikes.Max();
                }
                else if (higherStrikes != null && higherStrikes.Count() > 0)
                {
                    targetStrike = higherStrikes.Min();
                }

                if (targetStrike.HasValue && targetStrike != oldStrike)
                {
                    newStrike = targetStrike.Value;
                }
            }
            return newStrike;
        }

        public StrikeRangeProperties StrikeProperties(int account, long quantity, Types type, double defaultValue)
        {
            // MinStrike and MaxStrike each re-read the last price through ATMStrike.
            decimal minimum = Convert.ToDecimal(MinStrike(type));
            decimal maximum = Convert.ToDecimal(MaxStrike(type));
            // With custom strikes enabled, the type's grid limits are replaced by the widest
            // range.
            if (IsCustomStrikeEnabled(account, quantity))
            {
                minimum = 0.0M;
                maximum = decimal.MaxValue;
            }
            return new StrikeRangeProperties(StrikeIncrement, minimum, maximum, defaultValue, m_Precision);
        }

        /// <summary>
        /// Generates array of valid strikes for specified type.
        /// </summary>
        /// <param name="type">Option type.</param>
        /// <returns>Array of valid strikes.</returns>
        public double[] CalculateStandardStrikes(Types type)
        {
            // Each strike is computed as base + i × increment instead of by repeated addition, so
            // rounding error does not build up along the 60 entries.
            double[] strikes = new double[(int)StrikeCount];
            double baseStrike = MinStrike(type);
            for (int i = 0; i < strikes.Length; i++)
            {
                strikes[i] = baseStrike + i * StrikeIncrement;
            }

            return strikes;
        }

        /// <summary>
        /// Keeps the current strike only when its value exactly equals a grid value. Otherwise it
        /// picks index 19 for a call or 39 for a put; both indexes sit on the ATM strike.
        /// </summary>
        public StrikeData[] CalculateStandardStrikes(Types type, StrikeData currentStrike, out StrikeData newStrike)
        {
            StrikeData[] strikes = ConvertToStrikeDataArray(CalculateStandardStrikes(type));
            newStrike = null;
            if (currentStrike != null)
            {
                // Exact double equality is used, so a strike from an earlier grid built on a
                // different ATM does not match and falls back to the default.
                newStrike = strikes.Where(s => s.Value == currentStrike.Value).SingleOrDefault();
            }

            if (newStrike == null)
            {
                switch (type)
                {
                    case Types.CALL:
                        newStrike = strikes.Where(s => s.Index == StrikeCountAbove).Single();

                        break;
                    case Types.PUT:
                        newStrike = strikes.Where(s => s.Index == StrikeCountBelow).Single();

                        break;
                    default:
                        throw new ArgumentException($"Type {type} not supported.", nameof(type));
                }
            }
            return strikes;
        }

        /// <summary>
        /// Each StrikeData index equals its position in the array, which is what the index checks
        /// for 19 and 39 depend on.
        /// </summary>
        private static StrikeData[] ConvertToStrikeDataArray(double[] strikes)
        {
            IList<StrikeData> strikesList = new List<StrikeData>();
            for (int i = 0; i < strikes.Length; i++)
            {
                strikesList.Add(new StrikeData(i, strikes[i]));
            }
            return strikesList.ToArray();
        }

        private double GetStrikeIncrement()
        {
            double strikeIncrement = m_Settings.GetStrikeIncrement();
            if (strikeIncrement == 0)
                strikeIncrement = 1;
            return strikeIncrement;
        }

        private double MinStrike(Types type)
        {
            switch (type)
            {
                case Types.CALL:
                    return ATMStrike - StrikeCountAbove * StrikeIncrement;
                case Types.PUT:
                    return ATMStrike - StrikeCountBelow * StrikeIncrement;
                default:
                    throw new ArgumentException($"Type {type} not supported.", nameof(type));
            }
        }

        private double MaxStrike(Types type)
        {
            return MinStrike(type) + (StrikeCount - 1) * StrikeIncrement;
        }

        /// <summary>
        /// Values below one increment return one increment. Convert.ToInt32 rounds ties to even:
        /// with increment 0.5, 1.26 gives 1.5, while 1.25 gives 1.0. A quotient outside the Int32
        /// range throws OverflowException.
        /// </summary>
        private double NearestStrikeIncrement(double value)
        {
            if (value < StrikeIncrement)
                return StrikeIncrement;

            double a = Convert.ToInt32(value / StrikeIncrement);
            double b = a * StrikeIncrement;
            return Convert.ToDouble(b);
        }
    }
}
