/*
 * Wraps a customer number as a look-up item whose display text defaults to the number itself.
 */
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public class CustomerData : LookUpEditItem<long>
    {
        public CustomerData(long customerNumber)
            : base(customerNumber, customerNumber.ToString())
        {
        }

        public CustomerData(long value, string displayText)
            : base(value, displayText)
        {
        }

        /// <summary>
        /// Any negative value counts as not a real customer, e.g. -1 or -99.
        /// </summary>
        public bool IsRealCustomer { get { return Value >= 0; } }
    }
}
