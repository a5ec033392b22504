// Server stand-in (BridgeTrader site, remoting and prices services): the XML replies in the shapes 001's CBridgeTrader parses.
using System;
using System.Globalization;
using System.Linq;
using System.Web;
using System.Xml.Linq;

namespace BridgeTraderServer
{
    public static class Xml
    {
        public static string N(double v) => v.ToString("R", CultureInfo.InvariantCulture);
        static string D(DateTime d) => d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);

        public static string Tabs() =>
            "<tabs><tab id=\"1\"><name>Account</name><url>/pages/account</url></tab><tab id=\"2\"><name>Reports</name><url>/pages/reports</url></tab><tab id=\"3\"><name>News</name><url>/pages/news</url></tab></tabs>";

        /// <summary>
        /// Login reply: session, user and the settings the client reads, pricing server and remoting port on 127.0.0.1.
        /// The site URL's last path segment names the remoting host (CBridgeTrader.ConnectRemoting); this site answers under any path.
        /// </summary>
        public static string Login(Market m, string sid)
        {
            var u = m.Session(sid);
            var p = m.Person(u.Person);
            var cfg = new XElement("config",
                new XElement("UserKey", u.Person), new XElement("SessionKey", sid), new XElement("UserName", u.Id),
                new XElement("TabCategories", HttpUtility.HtmlEncode("<categories><category id=\"1\" name=\"Trading\"><tab id=\"1\"/><tab id=\"2\"/></category></categories>")),
                new XElement("Tabs", HttpUtility.HtmlEncode(Tabs())),
                new XElement("BaseCurrency", m.BaseCurrency), new XElement("CompanyID", m.CompanyId), new XElement("SiteName", m.SiteName),
                new XElement("SiteURL", "http://127.0.0.1:" + m.HttpPort + "/127.0.0.1"),
                new XElement("GroupNumber", p.Group), new XElement("OfficeNumber", p.Office), new XElement("PersonLevel", p.Level),
                new XElement("PersonType", p.Type), new XElement("TraderType", p.TraderType), new XElement("IsDealer", p.Dealer ? 1 : 0), new XElement("IsDemo", 1),
                new XElement("TradeCash", 1), new XElement("CanGroupTrade", p.Dealer ? 1 : 0),
                new XElement("CanOverrideCommission", p.Dealer ? 1 : 0), new XElement("CashRoundingLength", 2), new XElement("MaxOrderQuantity", 1000),
                new XElement("MarginPercentMaintenance", 50), new XElement("MarginPercentMinimum", 100), new XElement("MaxCommission", 100),
                new XElement("UseExchangeRate", 1), new XElement("AskAboveBidIsMinimumSpread", 0),
                new XElement("PricingServer", "127.0.0.1:" + m.RemotingPort), new XElement("DirectRatesKey", m.DirectRatesKey),
                new XElement("RemotingPort", m.RemotingPort), new XElement("FxCalendar", "17H00M00S"), new XElement("FxZoneOffset", 0),
                new XElement("ChatURL", "127.0.0.1"), new XElement("ChatSupportID", "support"),
                new XElement("PremiumChartsDownloadURL", "http://127.0.0.1:" + m.HttpPort + "/127.0.0.1"));
            return new XElement("login", cfg).ToString(SaveOptions.DisableFormatting);
        }

        /// <summary>The report categories, each named by a person type: the customer's (1) reports; a dealer also gets the category of its person type (8) with the dealer summary (39) and transaction listing (38).</summary>
        public static string Reports(Person p) => new XElement("reports",
            Report("1", "Customer", "POSIT", "Open positions"),
            Report("1", "Customer", "POSSTMT", "Closed and cancelled positions"),
            Report("1", "Customer", "8", "Contract specification"),
            Report("1", "Customer", "BALANCE", "Account balance"),
            p?.Type == 8 ? Report("8", "Dealer", "39", "Dealer summary") : null,
            p?.Type == 8 ? Report("8", "Dealer", "38", "Transaction listing") : null).ToString(SaveOptions.DisableFormatting);

        static XElement Report(string cat, string catName, string id, string name) =>
            new XElement("category", new XAttribute("id", cat), new XAttribute("name", catName), new XAttribute("reportid", id), new XAttribute("reportname", name),
                new XAttribute("hidden", "false"), new XAttribute("allowenterpersonnumber", "true"), new XAttribute("defaultpersonnumber", ""),
                new XAttribute("servlettarget", ""), new XAttribute("target", ""),
                new XAttribute("snapshot", "true"), new XAttribute("day", "true"), new XAttribute("month", "true"), new XAttribute("year", "true"));

        /// <summary>Person page: the person's attributes on the root, one child so that it counts as found.</summary>
        public static string Person(Person p)
        {
            var e = new XElement("person", p.Data.Attributes().Select(a => new XAttribute(a.Name.LocalName == "number" ? "person" : a.Name.LocalName.ToLowerInvariant(), a.Value)), new XElement("detail", new XAttribute("person", p.Number)));
            return e.ToString(SaveOptions.DisableFormatting);
        }

        /// <summary>Order results: /results/order/transactions/transaction, each holding its tradeResponse.</summary>
        public static string Results(System.Collections.Generic.IEnumerable<OrderResult> results) =>
            new XElement("results", new XElement("order", new XElement("transactions", results.Select(Transaction)))).ToString(SaveOptions.DisableFormatting);

        static XElement Transaction(OrderResult r) => new XElement("transaction", new XElement("tradeResponse",
            new XElement("activity_success", r.Success), new XElement("activity_success_text", r.Text),
            r.TransactionNumber != 0 ? new XElement("transaction_number", r.TransactionNumber) : null,
            r.Price != 0 ? new XElement("settled_price", N(r.Price)) : null,
            new XElement("processedind", r.ProcessInd), new XElement("decimal_places", r.Decimals),
            r.PersonNumber != 0 ? new XElement("person_number", r.PersonNumber) : null,
            new XElement("currency_symbol", r.Currency),
            r.OpenOrderNumber != 0 ? new XElement("open_order_number", r.OpenOrderNumber) : null,
            string.IsNullOrEmpty(r.ClientOrderId) ? null : new XElement("client_order_id", r.ClientOrderId),
            new XElement("buyind", r.Buy)));

        /// <summary>
        /// POSIT (open positions and pending orders, each account led by its balance row and a margin row per product it holds) or POSSTMT (closed and cancelled in the coverage) as queryresults rows.
        /// A dealer asking for its own account gets every account it sees (the dealer summaries read the customers' book).
        /// Coverage as ReportCoverages_To_String sends it: "S" that day, "M" the month up to the date, "I" on or before the date, any other all (and "Y" the year up to the date, for the site's report page).
        /// </summary>
        public static string Positions(Market m, User u, string account, string report, DateTime date, string coverage)
        {
            var accounts = m.AccountsOf(u).Select(a => a.Number).ToList();
            if (int.TryParse(account, out var only) && accounts.Contains(only) && !(m.Person(u.Person)?.Dealer == true && m.Account(only).Person == u.Person))
                accounts = new System.Collections.Generic.List<int> { only };
            var closed = report.ToUpperInvariant() == "POSSTMT";
            bool Covered(DateTime d) => coverage == "S" ? d.Date == date.Date : coverage == "M" ? d.Date <= date.Date && d.Year == date.Year && d.Month == date.Month
                : coverage == "Y" ? d.Date <= date.Date && d.Year == date.Year : coverage != "I" || d.Date <= date.Date;
            lock (m.Lock)
            {
                if (closed)
                    return new XElement("queryresults", m.Positions.Where(p => accounts.Contains(p.Account) && p.ProcessInd == 2 && Covered(p.CloseDate)).Select(p => Row(m, p))).ToString(SaveOptions.DisableFormatting);
                return new XElement("queryresults", accounts.Select(m.Account).SelectMany(a => new[] { BalanceRow(m, a) }
                    .Concat(m.Positions.Where(p => p.Account == a.Number && p.ProcessInd == 1).Select(p => p.Symbol).Distinct().Select(s => MarginRow(m, a, s)))
                    .Concat(m.Positions.Where(p => p.Account == a.Number && p.ProcessInd < 2).Select(p => Row(m, p))))).ToString(SaveOptions.DisableFormatting);
            }
        }

        /// <summary>An account's balance as 001 reads it: a row with order number 0 and no product, which no window lists or sums.</summary>
        static XElement BalanceRow(Market m, Account a) => new XElement("row",
            new XElement("AccountNumber", a.Number), new XElement("OrderNumber", 0), new XElement("Product", ""), new XElement("value_currency", a.Currency), new XElement("isDemoInt", 1),
            new XElement("CreditLine", N(a.CreditLine)), new XElement("EndBalance", N(a.Balance)), new XElement("TotalInitialMargin", N(m.MarginInUse(a.Number))));

        /// <summary>An account's margin in use for a product it holds positions in, as 001 books it: an order-number-0 row of that product, the first of the product's rows.</summary>
        static XElement MarginRow(Market m, Account a, string symbol) => new XElement("row", new XElement("AccountNumber", a.Number), new XElement("OrderNumber", 0),
            new XElement("Product", m.Symbol(symbol).LongName), new XElement("value_currency", a.Currency), new XElement("product_margin", N(m.MarginInUse(a.Number, symbol))));

        /// <summary>
        /// One row in the raw columns of 001's CBTPosition: Product the long name (the windows compare it with a price's SymbolLongName), buyInd BUY/SELL, putInd CALL/PUT, txn_type 0 spot / 1 option,
        /// processedind 0 pending / 2 filled / 3 cancelled, openind 1 open / 2 close, trade_type = position type - 1 and orderTypeStr its text code (Market.Code: MARKET, LMTEOD, ...),
        /// lmtPosType and stopPosType the position types of the attached limit and stop: none is attached here, so the end-of-day types (3, 5) that 017's order
        /// windows send for a leg not set (GoodForSession), which CBTPosition reads back as a time in force its setters take (the group position's XML copy sets them),
        /// Filled = the deal's price (a pending order's its requested price), OpenFilled = the opening price; a close (openind 2) pending at a stop or limit
        /// carries its own position type and requested price. An open position carries StopQuantityAvailable and LimitQuantityAvailable, the quantity still
        /// open to a stop or limit close (Market.Available), which 017's order windows check a stop or limit close against.
        /// </summary>
        public static XElement Row(Market m, Position p)
        {
            var s = m.Symbol(p.Symbol);
            var acc = m.Account(p.Account);
            var isClose = p.IsClose;
            var rate = m.ToAccountCurrency(s, 1, acc.Currency);
            var price = p.ProcessInd == 0 ? p.RequestedPrice : p.Price;
            return new XElement("row",
                new XElement("AccountNumber", p.Account), new XElement("ContractSize", N(p.ContractSize)),
                new XElement("OpenExchangeRate", N(rate)), new XElement("CloseExchangeRate", N(rate)),
                new XElement("GroupOrderNumber", p.GroupNumber), new XElement("Filled", N(price)), new XElement("OpenFilled", N(isClose ? p.OpenPrice : price)),
                new XElement("OrderNumber", p.TransactionNumber), new XElement("ClientOrderID", p.ClientOrderId), new XElement("PositionNumber", p.OpenTransactionNumber),
                new XElement("Product", s.LongName), new XElement("Quantity", (long)p.Quantity), new XElement("RequestedPrice", N(p.RequestedPrice)),
                new XElement("Strike", N(p.Strike)), new XElement("barrier", 0),
                new XElement("txn_type", p.IsOption ? 1 : 0), new XElement("trade_type", p.PositionType - 1), new XElement("orderTypeStr", Market.Code(p.PositionType)), new XElement("lmtPosType", 3), new XElement("stopPosType", 5),
                new XElement("buyInd", p.Sell ? "SELL" : "BUY"), new XElement("putInd", p.IsOption ? (p.IsPut ? "PUT" : "CALL") : ""),
                new XElement("openind", isClose ? 2 : 1), new XElement("processedind", p.ProcessInd == 0 ? 0 : p.Cancelled ? 3 : 2),
                new XElement("opening_value_raw", N(Math.Round(rate * price * p.Quantity * p.ContractSize * (p.Sell ? 1 : -1), 2))),
                new XElement("expireDateStr", p.IsOption ? D(p.Expiry) : ""), new XElement("orderDateStr", D(isClose && p.ProcessInd == 2 ? p.CloseDate : p.OrderDate)),
                new XElement("value_currency", acc.Currency), new XElement("product_margin", N(m.MarginInUse(p.Account, p.Symbol))),
                new XElement("isDemoInt", 1), new XElement("underlying_spot_price", N(s.Mid)), new XElement("CreditLine", N(acc.CreditLine)),
                new XElement("EndBalance", N(acc.Balance)),
                new XElement("TotalInitialMargin", N(m.MarginInUse(p.Account))), new XElement("OriginalOpenQuantity", (long)Math.Max(1, p.Quantity)),
                p.ProcessInd == 1 ? new XElement("StopQuantityAvailable", (long)m.Available(p, 2)) : null, p.ProcessInd == 1 ? new XElement("LimitQuantityAvailable", (long)m.Available(p, 1)) : null);
        }

        /// <summary>Balance report: per account the balance, open PnL, margin in use and what is free.</summary>
        public static string Balances(Market m, User u, string account)
        {
            lock (m.Lock)
                return new XElement("queryresults", m.AccountsOf(u).Where(a => string.IsNullOrEmpty(account) || a.Number.ToString() == account).Select(a =>
                {
                    var open = m.Positions.Where(p => p.Account == a.Number && p.ProcessInd == 1).ToList();
                    double pnl = Math.Round(open.Sum(m.OpenPnL), 2), margin = Math.Round(open.Sum(m.Margin), 2);
                    return new XElement("row", new XElement("AccountNumber", a.Number), new XElement("Currency", a.Currency), new XElement("EndBalance", N(Math.Round(a.Balance, 2))),
                        new XElement("OpenPnL", N(pnl)), new XElement("Equity", N(Math.Round(a.Balance + pnl, 2))), new XElement("TotalInitialMargin", N(margin)),
                        new XElement("FreeMargin", N(Math.Round(a.Balance + pnl + a.CreditLine - margin, 2))), new XElement("CreditLine", N(a.CreditLine)));
                })).ToString(SaveOptions.DisableFormatting);
        }

        /// <summary>
        /// Report optionquantfx as PTFormOptionQuant reads it: a document whose text is the FXpairs document, one FXpair per currency pair, computed from the market:
        /// the trend is where the mid sits in the range of the recorded ticks (buy above 60, sell below 40, "!" beyond 80/20), risk one day's move at the 1M volatility and target twice that,
        /// sent as the spot trade's stop and limit levels (SpotRiskPips, SpotTargetPips, which PTFormOptionQuant.currentPrices measures from the live price) with the
        /// distances from the report's price (Last) to them (SpotRiskCurrency, SpotTargetCurrency), signed as currentPrices signs them: a buy's (or a wait leaning up) price
        /// less the level, a sell's the level less the price, so the stop's is positive and the target's negative; historical volatility that of the daily closes the price-history service serves (Market.HistoricalVolatility), the volatility indicator the 1M implied against it (rich above 60, cheap below 40), and the option a 1M at-the-money
        /// call or put that follows the trend, long when cheap and short when rich (wait when neither). Pips are price units, nets one contract in the base currency, dates OLE days.
        /// </summary>
        public static string OptionQuant(Market m)
        {
            lock (m.Lock)
            {
                var today = DateTime.UtcNow.Date;
                var pairs = m.Symbols.Where(s => !s.Cfd).Select(s =>
                {
                    var set = m.TenorFor(s, today.AddDays(Pricing.TenorDays("1M")));
                    var expiry = PricesXml.Expiry(today, set.Name);
                    double Round(double v) => Math.Round(v, s.Decimals);
                    double Net(double price) => Math.Round(m.ToAccountCurrency(s, price * set.ContractSize, m.BaseCurrency), 2);
                    double low = s.History.Min(t => t.Bid), high = s.History.Max(t => t.Ask);
                    var trend = high > low ? Math.Round(100 * (s.Mid - low) / (high - low)) : 50;
                    var spot = trend > 80 ? "buy!" : trend > 60 ? "buy" : trend < 20 ? "sell!" : trend < 40 ? "sell" : "wait";
                    var risk = Round(s.Mid * set.Volatility / 100 * Math.Sqrt(1 / 365.0));
                    // The spot trade's levels: a buy (or a wait leaning up) from the ask, its stop below and target above; a sell from the bid the other way.
                    var up = spot.StartsWith("buy") || spot == "wait" && trend >= 50;
                    double entry = up ? s.Ask : s.Bid, stop = Round(entry - (up ? risk : -risk)), target = Round(entry + (up ? 2 * risk : -2 * risk));
                    var hv = m.HistoricalVolatility(s);
                    var iv = set.Volatility / 100;
                    var vi = Math.Round(Math.Max(iv, hv) > 0 ? 50 + 50 * (iv - hv) / Math.Max(iv, hv) : 50);
                    var viText = vi > 80 ? "rich!" : vi > 60 ? "rich" : vi < 20 ? "cheap!" : vi < 40 ? "cheap" : "fair";
                    var put = spot.StartsWith("sell") == viText.StartsWith("cheap");
                    var sell = viText.StartsWith("rich");
                    var trade = spot != "wait" && viText != "fair";
                    var strike = Math.Round(s.Mid / set.StrikeIncrement) * set.StrikeIncrement;
                    var premium = trade ? Math.Round(m.OptionPremium(s, put, strike, expiry, sell), s.Decimals + 1) : 0;
                    // The option trade's levels, as PTFormOptionQuant measures them from the net premium (bought +, sold -): a long risks its
                    // premium for twice that, a short risks twice its premium for the premium.
                    double optionEntry = sell ? -premium : premium, optionRisk = sell ? -2 * premium : -premium, optionTarget = sell ? premium : 2 * premium;
                    return new XElement("FXpair", new XElement("Symbol", s.LongName), new XElement("Last", N(Round(s.Mid))), new XElement("SpotTrade", spot), new XElement("TrendIndicator", trend),
                        new XElement("SpotRiskPips", N(stop)), new XElement("SpotRiskCurrency", N(Round((up ? 1 : -1) * (Round(s.Mid) - stop)))),
                        new XElement("SpotTargetPips", N(target)), new XElement("SpotTargetCurrency", N(Round((up ? 1 : -1) * (Round(s.Mid) - target)))),
                        new XElement("Option1Expiration", expiry.ToString("yyyyMMdd", CultureInfo.InvariantCulture)), new XElement("AtMImpliedVolatility", N(iv)), new XElement("HistoricalVolatility", N(Math.Round(hv, 4))),
                        new XElement("VolatilityIndicator", vi), new XElement("VItext", viText), new XElement("OptionTrade", trade ? (sell ? "short " : "long ") + (put ? "put" : "call") : "wait"),
                        trade ? new XElement("Option1PC", put ? "put" : "call") : null, trade ? new XElement("Option1BS", sell ? "sell" : "buy") : null, trade ? new XElement("Option1Strike", N(strike)) : null,
                        new XElement("OptionEntryPips", N(optionEntry)), new XElement("OptionEntryNet", N(Net(optionEntry))),
                        new XElement("OptionRiskPips", N(optionEntry + optionRisk)), new XElement("OptionRiskCurrency", N(Net(optionRisk))),
                        new XElement("OptionTargetPips", N(optionEntry + optionTarget)), new XElement("OptionTargetCurrency", N(Net(optionTarget))),
                        new XElement("ReportTimeStamp", N(DateTime.UtcNow.ToOADate())), new XElement("ReportDate", N(today.ToOADate())));
                });
                return new XElement("queryresults", new XElement("FXpairs", pairs).ToString(SaveOptions.DisableFormatting)).ToString(SaveOptions.DisableFormatting);
            }
        }

        /// <summary>
        /// A report's rows by id: POSIT, POSSTMT, BALANCE, 8 contract specification, 38 transaction listing (the deals of every account seen),
        /// 39 dealer summary (every account's balance), optionquantfx; null for an id the site doesn't offer.
        /// </summary>
        public static string Report(Market m, User u, string id, string account, DateTime date, string coverage)
        {
            switch (id)
            {
                case "POSIT": case "POSSTMT": return Positions(m, u, account, id, date, coverage);
                case "BALANCE": return Balances(m, u, account);
                case "39": return Balances(m, u, "");
                case "38":
                    return new XElement("queryresults", new[] { "POSIT", "POSSTMT" }.SelectMany(r => XElement.Parse(Positions(m, u, "", r, date, coverage)).Elements())
                        .Where(r => (string)r.Element("OrderNumber") != "0")).ToString(SaveOptions.DisableFormatting);
                case "8":
                    lock (m.Lock)
                        return new XElement("queryresults", m.Symbols.Select(s => new XElement("row", new XElement("Symbol", s.Name), new XElement("Product", s.LongName),
                            new XElement("Currency1", s.Ccy1), new XElement("Currency2", s.Ccy2), new XElement("Decimals", s.Decimals), new XElement("ContractSize", N(s.Settings.ContractSize)),
                            new XElement("StrikeIncrement", N(s.Settings.StrikeIncrement)), new XElement("MarginPercent", N(s.Settings.SamMargin)),
                            new XElement("Tenors", string.Join(" ", s.Tenors.Select(t => t.Name)))))).ToString(SaveOptions.DisableFormatting);
                case "optionquantfx": return OptionQuant(m);
                default: return null;
            }
        }

        /// <summary>A report's rows (queryresults rows but the balance rows, or the FXpair rows of optionquantfx) as an HTML page: one column per field.</summary>
        public static string Html(string title, string rowsXml)
        {
            var root = XElement.Parse(rowsXml);
            var rows = (root.Value.TrimStart().StartsWith("<") ? XElement.Parse(root.Value).Elements() : root.Elements("row").Where(r => (string)r.Element("OrderNumber") != "0")).ToList();
            var columns = rows.SelectMany(r => r.Elements().Select(e => e.Name.LocalName)).Distinct().ToList();
            var table = new XElement("table", new XAttribute("border", 1), new XElement("tr", columns.Select(c => new XElement("th", c))),
                rows.Select(r => new XElement("tr", columns.Select(c => new XElement("td", (string)r.Element(c) ?? "")))));
            return new XElement("html", new XElement("head", new XElement("title", title)), new XElement("body", new XElement("h1", title), table)).ToString(SaveOptions.DisableFormatting);
        }

        /// <summary>The accounts a user may see, one element per account with its person's details.</summary>
        public static string AccountList(Market m, User u) => new XElement("accounts", m.AccountsOf(u).Select(a =>
        {
            var p = m.Person(a.Person);
            return new XElement("account", new XAttribute("PersonNumber", a.Number), new XAttribute("PersonType", p?.Type ?? 1), new XAttribute("PersonLevel", p?.Level ?? 0),
                new XAttribute("OfficeNumber", p?.Office ?? 0), new XAttribute("GroupNumber", p?.Group ?? 0), new XAttribute("Multiplier", 1),
                new XAttribute("IsDemoAccount", "true"), new XAttribute("IsErrorAccount", "false"), new XAttribute("RestrictedAccess", ""));
        })).ToString(SaveOptions.DisableFormatting);

        /// <summary>Spread offsets per account and symbol: none here beyond the prices' own spread.</summary>
        /// <summary>Per account and symbol: spot (type 0) with no increment, options (type 1) priced in steps of 0.0001.</summary>
        public static string Spreads(Market m, User u) { lock (m.Lock) return new XElement("SpreadList", from a in m.AccountsOf(u) from s in m.Symbols from t in new[] { 0, 1 } select new XElement("Spread", new XElement("Account", a.Number), new XElement("BridgeTransactionType", t), new XElement("Symbol", s.LongName), new XElement("Id", s.Id), new XElement("Ask", t * 0.0001), new XElement("Bid", t * 0.0001))).ToString(SaveOptions.DisableFormatting); }

        /// <summary>
        /// What DealCreated carries: the deal (fill, close, new pending order or cancel) as one queryresults row, in the position columns that 001's CBTAccount
        /// reads and the transaction listing columns of 017's PTTransListingItem (order and position type codes as Market.Code: MARKET, LMTGTC, STPEOD, ..., putind CASH / CALL / PUT,
        /// processedind 0 pending / 2 processed / 3 cancelled, openind_numeric 1 open / 2 close, N/A where a date does not apply).
        /// </summary>
        public static string Deal(Market m, Position p)
        {
            lock (m.Lock)
            {
                var acc = m.Account(p.Account);
                var who = m.Person(acc.Person);
                string A(string name) => string.IsNullOrEmpty((string)who?.Data.Attribute(name)) ? "N/A" : (string)who.Data.Attribute(name);
                var isClose = p.IsClose;
                var cancelled = p.Cancelled;
                var code = Market.Code(p.PositionType);
                var settled = p.ProcessInd == 0 || cancelled ? "N/A" : D(isClose ? p.CloseDate : p.OrderDate);
                var row = Row(m, p);
                row.Add(new XElement("order_number", p.TransactionNumber), new XElement("bkr", A("broker")), new XElement("clerk", A("clerk")), new XElement("person_number", acc.Person),
                    new XElement("title", ""), new XElement("first_name", (string)who?.Data.Attribute("firstName") ?? ""), new XElement("middle_name", ""),
                    new XElement("last_name", (string)who?.Data.Attribute("lastName") ?? ""), new XElement("suffix", ""),
                    new XElement("date", D((isClose || cancelled) && p.ProcessInd == 2 ? p.CloseDate : p.OrderDate)), new XElement("currency", m.Symbol(p.Symbol).LongName), new XElement("buyind", p.Sell ? "SELL" : "BUY"),
                    new XElement("month", p.IsOption ? D(p.Expiry) : "N/A"), new XElement("putind", p.IsOption ? (p.IsPut ? "PUT" : "CALL") : "CASH"), new XElement("quantity", (long)p.Quantity),
                    new XElement("order_type", code), new XElement("position_type", code), new XElement("requested_price", N(p.RequestedPrice)), new XElement("strike", N(p.Strike)),
                    new XElement("filled", N(p.Price)), new XElement("settled_date", settled), new XElement("settleddate_datetime", settled), new XElement("comm", 0),
                    new XElement("office_number", who?.Office ?? 0), new XElement("openind_numeric", isClose ? 2 : 1), new XElement("activity_success", 1));
                return new XElement("queryresults", row).ToString(SaveOptions.DisableFormatting);
            }
        }
    }
}
