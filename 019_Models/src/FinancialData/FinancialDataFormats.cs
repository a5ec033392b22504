/*
 * Supplies number formats and option strike precision from one shared instance that is created on
 * first use. Strike precision comes from ApplicationModel, looked up by symbol plus a quote range,
 * an expiry or a tenor. GetStrikeFormatString(int) then turns that precision into a standard "N"
 * numeric format string.
 */
namespace Models.FinancialData
{
    using System;

    using Models.Application;
    using FxBPricesInterfaces;
    using EvtaTro.ProTrader.Model.Interfaces;

    internal sealed class FinancialDataFormats : IFinancialDataFormats
    {
        /// <summary>
        /// volatile stops the unlocked first check in Instance from seeing a half-built object;
        /// syncRoot guards only the creation step.
        /// </summary>
        private static volatile FinancialDataFormats instance;
        private static object syncRoot = new Object();

        private FinancialDataFormats()
        {
        }

        internal static FinancialDataFormats Instance
        {
            get
            {
                if (instance == null)
                {
                    lock (syncRoot)
                    {
                        // Checked again inside the lock so that two threads racing past the first
                        // check still create just one instance.
                        if (instance == null)
                        {
                            instance = new FinancialDataFormats();
                        }
                    }
                }
            return instance;
            }
        }

        #region IFinancialDataFormats Interface Methods...

        /// <summary>
        /// Builds a custom format string: 0 places gives "0" and 3 places gives "#.000", while a
        /// negative count leaves "#." because the loop never runs. Because "#" stands before the
        /// point, 0.5 at 3 places prints as ".500".
        /// </summary>
        public string GetDecimalFormatString(int decimalPlaces)
        {
            string formatString = "#.";

            if (decimalPlaces == 0)
            {
                formatString = "0";
            }
            else
            {
                for (int i = 0; i < decimalPlaces; i++)
                {
                    formatString = formatString + "0";
                }
            }

            return formatString;
        }

        public string GetStrikeFormatString(string symbol, IOptionQuoteRange quoteRange)
        {
            int decimalPlaces = ApplicationModel.GetStrikeDecimalPlaces(symbol, quoteRange);
            return this.GetStrikeFormatString(decimalPlaces);
        }

        public string GetStrikeFormatString(string symbol, DateTime expiry)
        {
            int precision = GetStrikeDecimalPlaces(symbol, expiry);
            return this.GetStrikeFormatString(precision);
        }

        public int GetStrikeDecimalPlaces(string symbol, DateTime expiry)
        {
            return ApplicationModel.GetStrikeDecimalPlaces(symbol, expiry);
        }

        public int GetStrikeDecimalPlaces(string symbol, string tenor)
        {
            return ApplicationModel.GetStrikeDecimalPlaces(symbol, tenor);
        }

        /// <summary>
        /// For example, precision 4 gives "N4", so 1234.5 prints with group separators as
        /// 1,234.5000 under an en-US culture.
        /// </summary>
        public string GetStrikeFormatString(int precision)
        {
            return String.Format("N{0}", precision);
        }

        #endregion
    }
}
