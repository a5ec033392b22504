/*
 * Pairs a tenor label with its expiration date, both copied from a prices-settings entry;
 * OptionQuoteParameterCollection builds one per configured tenor.
 */
using System;
using FxBPricesInterfaces;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
    public struct PremiumTenorDate
    {
        public PremiumTenorDate(IPricesSettings ps)
            : this(ps.Tenor, ps.ExpirationDate)
        {
        }

        private PremiumTenorDate(string tenor, DateTime expirationDate)
            : this()
        {
            Tenor = tenor;
            ExpirationDate = expirationDate;
        }

        public string Tenor { get; private set; }

        public DateTime ExpirationDate { get; private set; }
    }
}
