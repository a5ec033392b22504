/*
 * Mutable data carrier for one order: side, symbol, tenor or expiry, quantity, strike, option
 * type, an optional requested price, a price display format, a number linking related orders, and
 * the Position it refers to.
 */
using System;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.Common.Data
{
    public class Order
    {
        public BuySell BuySell { get; set; }
        public string Symbol { get; set; }
        public string Tenor { get; set; }
        public DateTime Expiry { get; set; }
        public int Quantity { get; set; }
        public double Strike { get; set; }
        public Types Type { get; set; }
        public double? RequestedPrice { get; set; }
        public bool IsSpotOrder { get; set; }
        public DoubleFormat PriceFormat { get; set; }
        /// <summary>
        /// provide a number references between many orders
        /// </summary>
        public int OrderNumber { get; set; }
        public Position SourcePosition { get; set; }
    }
}
