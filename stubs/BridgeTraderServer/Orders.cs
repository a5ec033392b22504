// Server stand-in (BridgeTrader site): reads the order form that CBridgeTrader.ExecuteOrders posts and runs it on the market.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace BridgeTraderServer
{
    public static class Orders
    {
        static double Dbl(string s, double def = 0) => double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out var v) ? v : def;
        static int Int(string s, int def = 0) => int.TryParse(s, out var v) ? v : def;

        /// <summary>The account an order names: the account numbered so, else the person's first; only those the user may trade.</summary>
        public static int AccountFor(Market m, User u, string personOrAccount)
        {
            var mine = m.AccountsOf(u).ToList();
            var n = Int(personOrAccount);
            var a = mine.FirstOrDefault(x => x.Number == n) ?? mine.FirstOrDefault(x => x.Person == n) ?? (n == 0 ? mine.FirstOrDefault() : null);
            return a?.Number ?? -1;
        }

        public static List<OrderResult> FromForm(Market m, User u, List<KeyValuePair<string, string>> f)
        {
            string Get(string k) => f.FirstOrDefault(x => x.Key == k).Value;
            var results = new List<OrderResult>();
            if (Get("symbol") != null)
            {
                var isOption = Get("strike") != null;
                var expiry = DateTime.TryParse(Get("expire_date"), CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, out var e) ? e : DateTime.UtcNow.Date.AddMonths(1);
                var subs = f.Where(x => x.Key == "subSessionID").Select(x => x.Value).ToList();
                var qtys = f.Where(x => x.Key == "subQuantity").Select(x => Dbl(x.Value)).ToList();
                var group = OrderSet.GroupOrderNumber(Int(Get("GroupNumber")));
                var legs = subs.Count > 0 ? subs.Select((s, i) => (s, q: qtys.ElementAtOrDefault(i))).ToList() : new List<(string s, double q)> { (Get("PersonNumber"), Dbl(Get("Quantity"))) };
                foreach (var (person, qty) in legs)
                    results.Add(m.Open(AccountFor(m, u, person), Get("symbol"), Int(Get("order_type"), 1), Get("BuyIndicator") == "1", qty, Dbl(Get("Price")),
                        Dbl(Get("contract_size"), -1), isOption, Get("option_type") == "1", Dbl(Get("strike")), expiry, Get("ClientOrderID") ?? "", group));
                return results;
            }
            // Closes and cancels: each OpenTransactionNumber with the Quantity/Price that follow it; one with no Price is a cancel. The closes' position type:
            // order_movements for a single close, order_type for a set.
            var closeType = Int(Get("order_movements") ?? Get("order_type"), 1);
            for (var i = 0; i < f.Count; i++)
            {
                if (f[i].Key != "OpenTransactionNumber") continue;
                double? qty = null; string price = null;
                for (var j = i + 1; j < f.Count && f[j].Key != "OpenTransactionNumber"; j++)
                {
                    if (f[j].Key == "Quantity") qty = Dbl(f[j].Value);
                    if (f[j].Key == "Price") price = f[j].Value;
                }
                var txn = Int(f[i].Value);
                if (!Owns(m, u, txn)) results.Add(OrderResult.Refused(OrderResult.Unauthorized, "Not your position " + txn, txn));
                else results.Add(price == null ? m.Cancel(txn) : m.Close(txn, qty, closeType, Dbl(price)));
            }
            if (results.Count == 0) results.Add(OrderResult.Refused(OrderResult.Unauthorized, "Nothing to do"));
            return results;
        }

        public static bool Owns(Market m, User u, int txn)
        {
            lock (m.Lock)
            {
                var p = m.Positions.FirstOrDefault(x => x.TransactionNumber == txn);
                return p != null && m.AccountsOf(u).Any(a => a.Number == p.Account);
            }
        }
    }
}
