/*
 * Holds two pseudo-customer entries with localized labels, whose negative values (-1 and -99) make
 * IsRealCustomer report false for both.
 */
using EvtaTro.Tools.Common.Services.Language;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public class CustomerRepository
    {
        public readonly CustomerData All;
        public readonly CustomerData Blank;

        public CustomerRepository(ILanguageService languageService)
        {
            All = new CustomerData(-1, languageService.GetString("label.all.customers.uppercase.titlecase"));
            Blank = new CustomerData(-99, languageService.GetString("title.customer.with.dots"));
        }
    }
}
