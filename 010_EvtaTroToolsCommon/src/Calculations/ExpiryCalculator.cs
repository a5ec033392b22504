/*
 * Decides whether a custom expiry is allowed for an account and quantity, by giving the
 * PRODUCT_SETTINGS and CUSTOM_EXPIRY_SIZE keys to CalculatorBase, whose IsCustomValueEnabled makes
 * the decision.
 */
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.Common.Calculations
{
    public class ExpiryCalculator : CalculatorBase
    {
        public ExpiryCalculator(IEvtaTroTraderService evtaTroTraderService, string symbol)
            : base(evtaTroTraderService, symbol, "PRODUCT_SETTINGS", "CUSTOM_EXPIRY_SIZE")
        {
        }

        public bool IsCustomExpiryEnabled(int account, long quantity)
        {
            return IsCustomValueEnabled(account, quantity, 0);
        }
    }
}
