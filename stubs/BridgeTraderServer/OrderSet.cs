// Server stand-in for the BridgeTrader remoting service: reads the order sets (DataContract XML of 001's COrders) and runs them.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Xml.Linq;
using BridgeTraderInterfaces;
using FxBPricesInterfaces;

namespace BridgeTraderServer
{
    public static class OrderSet
    {
        static string F(XElement e, string name) => e.Elements().FirstOrDefault(x => x.Name.LocalName == name)?.Value;
        static double Dbl(string s, double def = 0) => double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out var v) ? v : def;

        /// <summary>An enum value written by name (any of its aliases) or number.</summary>
        static int En<T>(string s, int def) where T : struct
        {
            if (string.IsNullOrEmpty(s)) return def;
            if (int.TryParse(s, out var n)) return n;
            return Enum.TryParse<T>(s.Split(' ')[0], true, out var v) ? Convert.ToInt32(v) : def;
        }

        /// <summary>
        /// The position type of an order type and time in force, as the client's BridgeTraderPositionType_From_OrderType_TimeInForce maps them:
        /// market 1; limit 2 until cancel, 3 end of day (ImmediateOrCancel), 6 to week (FillOrKill); stop 4, 5, 7 the same.
        /// </summary>
        public static int PositionType(int orderType, int timeInForce)
        {
            if (orderType != (int)BridgeTraderOrderType.Limit && orderType != (int)BridgeTraderOrderType.Stop) return 1;
            var types = orderType == (int)BridgeTraderOrderType.Limit ? new[] { 2, 3, 6 } : new[] { 4, 5, 7 };
            return types[timeInForce == (int)BridgeTraderTimeInForce.ImmediateOrCancel ? 1 : timeInForce == (int)BridgeTraderTimeInForce.FillOrKill ? 2 : 0];
        }

        static IEnumerable<XElement> Orders(XDocument doc) =>
            doc.Root.Elements().Where(x => x.Name.LocalName == "orders").SelectMany(x => x.Elements());

        static string Type(XElement o) => ((string)o.Attributes().FirstOrDefault(a => a.Name.LocalName == "type") ?? "").Split(':').Last();

        static int mLastGroupOrder;

        /// <summary>
        /// A group order set's own number, the GroupOrderNumber of each position it opens (001 CBTAccount makes one group position per number):
        /// a new one for each set sent under a group (group number above 0), else 0.
        /// </summary>
        public static int GroupOrderNumber(double groupNumber) => groupNumber > 0 ? Interlocked.Increment(ref mLastGroupOrder) : 0;

        public static List<OrderResult> Execute(Market m, User u, string ordersXml)
        {
            var results = new List<OrderResult>();
            var doc = XDocument.Parse(ordersXml);
            var group = GroupOrderNumber(Dbl(F(doc.Root, "group_number")));
            foreach (var o in Orders(doc))
            {
                var type = Type(o);
                var client = F(o, "client_order_id") ?? "";
                var txn = (int)Dbl(F(o, "open_transaction_number"));
                OrderResult r;
                if (type.Contains("Cancel"))
                    r = Orders_Owns(m, u, txn) ? m.Cancel(txn) : Refused(txn);
                else if (type.Contains("Close"))
                    r = Orders_Owns(m, u, txn) ? m.Close(txn, F(o, "qty") == null ? (double?)null : Dbl(F(o, "qty")),
                        PositionType(En<BridgeTraderOrderType>(F(o, "order_type"), 0), En<BridgeTraderTimeInForce>(F(o, "time_in_force"), (int)BridgeTraderTimeInForce.Good)), Dbl(F(o, "requested_price"))) : Refused(txn);
                else
                {
                    var kind = En<BridgeTraderOrderType>(F(o, "order_type"), 0);
                    var tif = En<BridgeTraderTimeInForce>(F(o, "time_in_force"), (int)BridgeTraderTimeInForce.Good);
                    var isOption = type.Contains("Option");
                    var expiry = DateTime.TryParse(F(o, "expire_date"), CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, out var e) ? e : DateTime.UtcNow.Date.AddMonths(1);
                    r = m.Open(BridgeTraderServer.Orders.AccountFor(m, u, F(o, "person_number")), F(o, "symbol"), PositionType(kind, tif),
                        En<BridgeTraderBuyIndicator>(F(o, "buyind"), 0) == 1, Dbl(F(o, "qty")), Dbl(F(o, "requested_price")), Dbl(F(o, "contract_size_override"), -1),
                        isOption, En<BridgeTraderOptionType>(F(o, "option_type"), 0) == 1, Dbl(F(o, "strike")), expiry, client, group);
                }
                if (string.IsNullOrEmpty(r.ClientOrderId)) r.ClientOrderId = client;
                results.Add(r);
            }
            if (results.Count == 0) results.Add(OrderResult.Refused(OrderResult.Unauthorized, "No orders"));
            return results;
        }

        static bool Orders_Owns(Market m, User u, int txn) => BridgeTraderServer.Orders.Owns(m, u, txn);
        static OrderResult Refused(int txn) => OrderResult.Refused(OrderResult.Unauthorized, "Not your position " + txn, txn);

        /// <summary>
        /// A quote: the order set back with each open order's requested price set to the current price or premium, and the quote's
        /// attributes as COrders reads them: dealable and tradeable from this market (its company as the provider), a new identifier,
        /// valid until the market's next price step.
        /// </summary>
        public static string Quote(Market m, string ordersXml, out string clientOrdersId)
        {
            var doc = XDocument.Parse(ordersXml);
            clientOrdersId = F(doc.Root, "clientordersid") ?? "";
            foreach (var o in Orders(doc))
            {
                var s = m.Symbol(F(o, "symbol") ?? "");
                if (s == null) continue;
                var sell = En<BridgeTraderBuyIndicator>(F(o, "buyind"), 0) == 1;
                double price;
                lock (m.Lock)
                    price = Type(o).Contains("Option")
                        ? Math.Round(m.OptionPremium(s, En<BridgeTraderOptionType>(F(o, "option_type"), 0) == 1, Dbl(F(o, "strike")),
                            DateTime.TryParse(F(o, "expire_date"), CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, out var e) ? e : DateTime.UtcNow.AddMonths(1), sell), s.Decimals + 1)
                        : sell ? s.Bid : s.Ask;
                var rp = o.Elements().FirstOrDefault(x => x.Name.LocalName == "requested_price");
                if (rp != null) rp.Value = Xml.N(price);
                else o.Elements().FirstOrDefault(x => x.Name.LocalName == "qty")?.AddAfterSelf(new XElement(o.Name.Namespace + "requested_price", Xml.N(price)));
            }
            XNamespace q = "http://schemas.datacontract.org/2004/07/BridgeTraderInterfaces";
            XNamespace i = "http://www.w3.org/2001/XMLSchema-instance";
            var attributes = new XElement(doc.Root.Name.Namespace + "quoteattributes", new XAttribute(XNamespace.Xmlns + "q", q),
                new XElement(q + "Hedge", new XAttribute(i + "nil", true)), new XElement(q + "QuoteIdentifier", Guid.NewGuid()), new XElement(q + "Status", "Dealable"), new XElement(q + "StatusText", ""),
                new XElement(q + "Tradeable", true), new XElement(q + "feedID", m.CompanyId), new XElement(q + "feedName", m.SiteName),
                new XElement(q + "lpID", m.CompanyId), new XElement(q + "lpName", m.SiteName), new XElement(q + "validUntil", DateTime.UtcNow.AddMilliseconds(m.TickMs)));
            // In place of the request's own, else in DataContract order: after the set's members that sort before it.
            var own = doc.Root.Elements().FirstOrDefault(x => x.Name.LocalName == "quoteattributes");
            if (own != null) own.ReplaceWith(attributes);
            else doc.Root.Elements().Last(x => new[] { "clientordersid", "orders", "perflabel", "perfstart" }.Contains(x.Name.LocalName)).AddAfterSelf(attributes);
            return doc.ToString(SaveOptions.DisableFormatting);
        }
    }
}
