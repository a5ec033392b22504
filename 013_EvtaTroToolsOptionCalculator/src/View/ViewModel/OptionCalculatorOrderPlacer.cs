/*
 * Builds one order from parameters stored ahead of time. The view model calls SetupParameters with
 * its current selection and then hands this placer on. CreateOrders reads only what the latest
 * SetupParameters call stored, so it must come after that call. Without one, the fields keep their
 * default values.
 */
using System;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.Orders;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.ViewModel;

namespace EvtaTro.Tools.OptionCalculator.View.ViewModel
{
    internal class OptionCalculatorOrderPlacer : OrderPlacer
    {
        private double m_Strike;
        private double m_RequestedAt;
        private string m_Symbol;
        private EvtaTro.Tools.Common.Data.Types m_Type;
        private string m_Tenor;
        private DateTime m_Expiry;
        private DoubleFormat m_DoubleFormat;

        public OptionCalculatorOrderPlacer(IOrderService orderService)
            : base(orderService)
        {
        }

        /// <summary>
        /// Overwrites every stored field without validation. RequestedAt becomes the order's
        /// RequestedPrice.
        /// </summary>
        public void SetupParameters(double strike, string symbol, EvtaTro.Tools.Common.Data.Types type, string Tenor, DateTime Expiry,
            DoubleFormat DoubleFormat, double RequestedAt)
        {
            m_Strike = strike;
            m_Symbol = symbol;
            m_Type = type;
            m_Tenor = Tenor;
            m_Expiry = Expiry;
            m_DoubleFormat = DoubleFormat;
            m_RequestedAt = RequestedAt;
        }

        public override Order[] CreateOrders()
        {
            return new[]
            {
                new Order
                {
                    // Quantity is fixed at 1 and the side at Buy for both calls and puts. Only
                    // strike, symbol, type, tenor, expiry, price and format vary between orders.
                    Quantity = 1,
                    BuySell = BuySell.Buy,
                    Strike = m_Strike,
                    Symbol = m_Symbol,
                    Type = m_Type,
                    Tenor = m_Tenor,
                    Expiry = m_Expiry,
                    RequestedPrice = m_RequestedAt,
                    PriceFormat = m_DoubleFormat
                }
            };
        }
    }
}
