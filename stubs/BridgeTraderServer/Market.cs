// Server stand-in (BridgeTrader site, remoting and prices services): the data file, the moving prices and the trading state.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Linq;
using FxBRemotingClient;

namespace BridgeTraderServer
{
    public class User { public string Id, Password; public int Person; }
    public class Person { public XElement Data; public int Number, Type, Level, Office, Group, TraderType; public bool Dealer; }
    public class Account { public int Number, Person; public string Currency; public double Balance, CreditLine; }
    public class Tenor { public string Name; public double Volatility, DomesticRate, ForeignRate, StrikeIncrement, SamMargin, ContractSize; }
    public class Tick { public DateTime Time; public double Bid, Ask; }

    public class Symbol
    {
        public int Id, Decimals; public string Name, LongName, Ccy1, Ccy2; public bool Cfd;
        public double Start, Mid, Spread;
        public List<Tenor> Tenors = new List<Tenor>();
        public List<Tick> History = new List<Tick>();
        /// <summary>The live walk's bar of each minute since the stand-in started (the first is Market.Started's minute); all are kept.</summary>
        public List<TimeSeriesBar> Minutes = new List<TimeSeriesBar>();
        public double Bid => Math.Round(Mid - Spread / 2, Decimals);
        public double Ask => Math.Round(Mid + Spread / 2, Decimals);
        public Tenor Settings => Tenors.FirstOrDefault() ?? new Tenor { Name = "1M", Volatility = 10, StrikeIncrement = Math.Pow(10, -Decimals), SamMargin = 2, ContractSize = 1 };
    }

    public class Config { public string Category, Tag, Symbol, Value; public int Account; }

    /// <summary>
    /// An order or position: pending (ProcessInd 0), open (1) or closed/cancelled (2). PositionType is the client's code of the order type and
    /// time in force it was sent with (1 market, 2/3/6 limit until cancel, end of day, to week, 4/5/7 stop the same), OrderType its kind (Market.Kind).
    /// </summary>
    public class Position
    {
        public int TransactionNumber, OpenTransactionNumber, Account, ProcessInd, GroupNumber, PositionType = 1;
        public int OrderType => Market.Kind(PositionType);
        public string Symbol, ClientOrderId = "";
        public bool Sell, IsOption, IsPut, Cancelled;
        /// <summary>OpenPrice: for a close, the opening fill of the position it closes.</summary>
        public double Quantity, RequestedPrice, Price, OpenPrice, ContractSize, Strike, Premium, PnL;
        public bool IsClose => OpenTransactionNumber != TransactionNumber;
        public DateTime OrderDate, CloseDate, Expiry;
    }

    /// <summary>An order's result; Success is its activity_success code (1 success, Refused's codes).</summary>
    public class OrderResult
    {
        public int Success, TransactionNumber, OpenOrderNumber, ProcessInd, PersonNumber, Decimals, Buy;
        public double Price; public string Text = "", ClientOrderId = "", Currency = "";

        /// <summary>Refusal codes, as 017's PTOrder.PTActivitySuccessEnum maps result codes to texts (PTOrder.ResultToString).</summary>
        public const int Unauthorized = 0, InvalidPrice = 2, InvalidStrike = 3, InvalidQuantity = 4, InvalidPositionType = 5, InvalidCurrency = 6;

        /// <summary>
        /// A refusal with the code of its reason. One of an invalid stop or limit price carries the market's price as the settled price:
        /// the ticket checks its stop or limit against that price again (PTFormOrderTicketView, failed_price_change_alert).
        /// </summary>
        public static OrderResult Refused(int code, string text, int txn = 0, double price = 0) =>
            new OrderResult { Success = code, Text = text, TransactionNumber = txn, OpenOrderNumber = txn, Price = price };
    }

    public class Market
    {
        public readonly object Lock = new object();
        public int HttpPort, RemotingPort, CompanyId, TickMs;
        public string Version, SiteName, DirectRatesKey, BaseCurrency;
        public double MaxMove;
        public readonly DateTime Started = DateTime.UtcNow;
        public List<User> Users = new List<User>();
        public List<Person> Persons = new List<Person>();
        public List<Account> Accounts = new List<Account>();
        public List<Symbol> Symbols = new List<Symbol>();
        public List<Config> Configs = new List<Config>();
        public List<Position> Positions = new List<Position>();
        public Dictionary<string, User> Sessions = new Dictionary<string, User>();
        int mNextTxn = 100001;
        readonly Random mRandom = new Random();
        Timer mTimer;
        FileSystemWatcher mWatcher;

        /// <summary>Raised after the settings and configuration were read again.</summary>
        public event Action SettingsChanged;

        /// <summary>Raised after each price step with the symbols that moved.</summary>
        public event Action<Symbol> PriceMoved;
        /// <summary>Raised when an account's positions change: (accounts, reason, deal XML or null).</summary>
        public event Action<int[], string, Position> PositionsChanged;

        static double D(XElement e, string a, double def = 0) => e.Attribute(a) == null || e.Attribute(a).Value == "" ? def : double.Parse(e.Attribute(a).Value, CultureInfo.InvariantCulture);
        static int I(XElement e, string a, int def = 0) => (int)D(e, a, def);
        static string S(XElement e, string a, string def = "") => (string)e.Attribute(a) ?? def;

        public static Market Load(string path)
        {
            var root = XDocument.Load(path).Root;
            var m = new Market
            {
                HttpPort = I(root, "httpPort", 8480), RemotingPort = I(root, "remotingPort", 8481), CompanyId = I(root, "companyId", 1),
                TickMs = I(root, "tickMs", 500), Version = S(root, "version", "5.0.0"), SiteName = S(root, "siteName"),
                DirectRatesKey = S(root, "directRatesKey", "standin"), BaseCurrency = S(root, "baseCurrency", "USD"), MaxMove = D(root, "maxMove", 0.05)
            };
            foreach (var e in root.Elements("user")) m.Users.Add(new User { Id = S(e, "id"), Password = S(e, "password"), Person = I(e, "person") });
            foreach (var e in root.Elements("person"))
                m.Persons.Add(new Person { Data = e, Number = I(e, "number"), Type = I(e, "type"), Level = I(e, "level"), Office = I(e, "office"), Group = I(e, "group"), TraderType = I(e, "traderType"), Dealer = I(e, "dealer") != 0 });
            foreach (var e in root.Elements("account"))
                m.Accounts.Add(new Account { Number = I(e, "number"), Person = I(e, "person"), Currency = S(e, "currency", "USD"), Balance = D(e, "balance"), CreditLine = D(e, "creditLine") });
            foreach (var e in root.Elements("symbol"))
            {
                var s = new Symbol { Id = I(e, "id"), Name = S(e, "name"), LongName = S(e, "longName"), Decimals = I(e, "decimals", 4), Start = D(e, "spot"), Spread = D(e, "spread"), Ccy1 = S(e, "ccy1"), Ccy2 = S(e, "ccy2"), Cfd = I(e, "cfd") != 0 };
                s.Mid = s.Start;
                m.Symbols.Add(s);
            }
            m.LoadSettings(root);
            foreach (var s in m.Symbols) m.Record(s);
            return m;
        }

        /// <summary>Company settings per tenor and configuration values: read at start and again when the data file changes.</summary>
        void LoadSettings(XElement root)
        {
            lock (Lock)
            {
                foreach (var s in Symbols) s.Tenors.Clear();
                foreach (var e in root.Elements("settings"))
                    Symbol(S(e, "symbol"))?.Tenors.Add(new Tenor { Name = S(e, "tenor"), Volatility = D(e, "volatility"), DomesticRate = D(e, "domesticRate"), ForeignRate = D(e, "foreignRate"), StrikeIncrement = D(e, "strikeIncrement"), SamMargin = D(e, "samMargin"), ContractSize = D(e, "contractSize", 1) });
                Configs = root.Elements("config").Select(e => new Config { Category = S(e, "category"), Tag = S(e, "tag"), Symbol = S(e, "symbol"), Account = I(e, "account"), Value = S(e, "value") }).ToList();
            }
        }

        /// <summary>Reloads settings and configuration when the data file is saved, then tells the clients.</summary>
        public void Watch(string path)
        {
            mWatcher = new FileSystemWatcher(Path.GetDirectoryName(Path.GetFullPath(path)), Path.GetFileName(path)) { EnableRaisingEvents = true };
            mWatcher.Changed += (o, e) =>
            {
                try { LoadSettings(XDocument.Load(path).Root); }
                catch (Exception) { return; }
                SettingsChanged?.Invoke();
            };
        }

        public void Start() => mTimer = new Timer(_ => Step(), null, TickMs, TickMs);

        public Symbol Symbol(string name) => Symbols.FirstOrDefault(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase) || string.Equals(s.LongName, name, StringComparison.OrdinalIgnoreCase) || s.Id.ToString() == name);
        public Account Account(int number) => Accounts.FirstOrDefault(a => a.Number == number);
        public Person Person(int number) => Persons.FirstOrDefault(p => p.Number == number);
        public User Session(string sid) { lock (Lock) return sid != null && Sessions.TryGetValue(sid, out var u) ? u : null; }

        /// <summary>The accounts a user may see: a dealer sees all, a customer his own.</summary>
        public IEnumerable<Account> AccountsOf(User u) => Person(u.Person)?.Dealer == true ? Accounts : Accounts.Where(a => a.Person == u.Person);

        public string Login(string user, string password, string sid)
        {
            lock (Lock)
            {
                if (!string.IsNullOrEmpty(sid)) return Sessions.ContainsKey(sid) ? sid : null;
                var u = Users.FirstOrDefault(x => x.Id == user && x.Password == password);
                if (u == null) return null;
                var s = Guid.NewGuid().ToString("N");
                Sessions[s] = u;
                return s;
            }
        }

        public void Logoff(string sid) { lock (Lock) Sessions.Remove(sid ?? ""); }

        /// <summary>One bounded random-walk step of every price; fills pending orders that the new price reaches.</summary>
        void Step()
        {
            var moved = new List<Symbol>();
            lock (Lock)
            {
                foreach (var s in Symbols)
                {
                    var step = s.Start * 0.0002 * (mRandom.NextDouble() * 2 - 1);
                    s.Mid = Math.Min(s.Start * (1 + MaxMove), Math.Max(s.Start * (1 - MaxMove), s.Mid + step));
                    Record(s);
                    moved.Add(s);
                }
            }
            foreach (var s in moved) PriceMoved?.Invoke(s);
            List<Position> due;
            lock (Lock) due = Positions.Where(p => p.ProcessInd == 0 && Reached(p)).ToList();
            foreach (var p in due) Fill(p, "Filled pending order");
        }

        /// <summary>Records the quote as a tick and in its minute's bar; the bars hold the quoted mids (of the rounded bid and ask), which the prices carry.</summary>
        void Record(Symbol s)
        {
            var now = DateTime.UtcNow;
            s.History.Add(new Tick { Time = now, Bid = s.Bid, Ask = s.Ask });
            if (s.History.Count > 20000) s.History.RemoveAt(0);
            var mid = (s.Bid + s.Ask) / 2;
            var last = s.Minutes.Count > 0 ? s.Minutes[s.Minutes.Count - 1].Close : mid;
            while (s.Minutes.Count <= MinuteOf(now))
                s.Minutes.Add(new TimeSeriesBar { Open = last, High = last, Low = last, Close = last });
            var bar = s.Minutes[s.Minutes.Count - 1];
            bar.High = Math.Max(bar.High, mid);
            bar.Low = Math.Min(bar.Low, mid);
            bar.Close = mid;
            s.Minutes[s.Minutes.Count - 1] = bar;
        }

        /// <summary>The number of a time's minute in Symbol.Minutes (negative before the start).</summary>
        long MinuteOf(DateTime t) => t.Ticks / TimeSpan.TicksPerMinute - Started.Ticks / TimeSpan.TicksPerMinute;

        /// <summary>
        /// The price model of the stand-in's past: the mid before the start is noise of the time over scales of 1 second to
        /// 2 years (4^j sixty-fourths of a minute), each scale's values drawn from a fixed seed (symbol, scale, step) and joined linearly, swinging
        /// as a random walk at the symbol's volatility would over that scale (two values in [-1, 1] differ by 0.82 on average in the root mean square,
        /// so they are sized by √(3/2) to differ by the walk's move over the span: the daily closes' volatility is the symbol's); shifted to meet the start price at the start.
        /// The same time always gives the same price.
        /// </summary>
        public double PastMid(Symbol s, DateTime t) => s.Start * Math.Exp(Noise(s, t) - Noise(s, Started));

        static double Noise(Symbol s, DateTime t)
        {
            double x = 0, perMinute = s.Settings.Volatility / 100 / Math.Sqrt(365 * 1440.0) * Math.Sqrt(1.5);
            for (var j = 0; j < 14; j++)
            {
                long span = TimeSpan.TicksPerMinute / 64 << (2 * j), step = t.Ticks / span;
                double f = (double)(t.Ticks % span) / span;
                x += perMinute * (1 << j) / 8 * (Seeded(s.Id, j, step) * (1 - f) + Seeded(s.Id, j, step + 1) * f);
            }
            return x;
        }

        /// <summary>A number in [-1, 1) fixed by its arguments (splitmix64).</summary>
        static double Seeded(int id, int scale, long step)
        {
            var z = (ulong)step * 0x9E3779B97F4A7C15UL + (ulong)(id * 64 + scale) * 0xBF58476D1CE4E5B9UL;
            z = (z ^ (z >> 30)) * 0xBF58476D1CE4E5B9UL;
            z = (z ^ (z >> 27)) * 0x94D049BB133111EBUL;
            return ((z ^ (z >> 31)) >> 11) * (2.0 / (1UL << 53)) - 1;
        }

        /// <summary>
        /// The mid at a time: the model's before the start; after it the live walk's, the mid of its last tick at or before that time (a time
        /// before the ticks kept gets the close of its minute), so a past time of the forming minute keeps its price.
        /// </summary>
        public double MidAt(Symbol s, DateTime t)
        {
            if (t < Started) return PastMid(s, t);
            var tick = s.History.FindLast(x => x.Time <= t);
            return tick != null ? (tick.Bid + tick.Ask) / 2 : s.Minutes[(int)Math.Min(MinuteOf(t), s.Minutes.Count - 1)].Close;
        }

        /// <summary>
        /// Open, high, low and close of the mids from a to b, in a period that starts at a: the model's at 240 points of the period before the start,
        /// the live minutes' after, and of a minute that b cuts its open and its ticks until b (while they are kept, as MidAt), so that a bar until
        /// a past time holds the prices until then and ends at MidAt(b). The points are fixed by the period, not by b, so a bar asked for again
        /// later in its period (the day's prices as they go) only takes more: its high and low hold the extremes so far.
        /// </summary>
        public TimeSeriesBar Bar(Symbol s, DateTime a, DateTime b, TimeSpan period)
        {
            var mids = new List<double>();
            var step = Math.Max(TimeSpan.TicksPerSecond, period.Ticks / 240);
            for (var t = a; t < b && t < Started; t = t.AddTicks(step)) mids.Add(PastMid(s, t));
            for (var m = Math.Max(0, MinuteOf(a)); b > Started && m <= MinuteOf(b.AddTicks(-1)) && m < s.Minutes.Count; m++)
            {
                var start = (Started.Ticks / TimeSpan.TicksPerMinute + m) * TimeSpan.TicksPerMinute;
                if (b.Ticks < start + TimeSpan.TicksPerMinute && s.History.Count > 0 && s.History[0].Time <= b)
                    mids.AddRange(new[] { s.Minutes[(int)m].Open }.Concat(s.History.Where(x => x.Time.Ticks >= start && x.Time <= b).Select(x => (x.Bid + x.Ask) / 2)));
                else mids.AddRange(new[] { s.Minutes[(int)m].Open, s.Minutes[(int)m].High, s.Minutes[(int)m].Low, s.Minutes[(int)m].Close });
            }
            if (mids.Count == 0) mids.Add(MidAt(s, a));
            return new TimeSeriesBar { Time = a, Open = mids[0], High = mids.Max(), Low = mids.Min(), Close = mids[mids.Count - 1] };
        }

        /// <summary>
        /// The last bars of a period as the price-history service serves them (PricesService.GetTimeSeries): each from the start of its period
        /// to its end (the last one to now), dated at the end of its period, as the chart dates a bar it closes. Periods are spans from
        /// midnight of 1 January 0001, or with months calendar months (from the 1st to the 1st, as the chart's monthly bars run).
        /// </summary>
        public TimeSeriesBar[] Bars(Symbol s, TimeSpan span, int count, bool months = false)
        {
            var now = DateTime.UtcNow;
            DateTime Start(int i) => months ? new DateTime(now.Year, now.Month, 1, 0, 0, 0, DateTimeKind.Utc).AddMonths(i - count + 1)
                : new DateTime((now.Ticks / span.Ticks - count + 1 + i) * span.Ticks, DateTimeKind.Utc);
            return Enumerable.Range(0, count).Select(i =>
            {
                DateTime a = Start(i), end = Start(i + 1);
                var bar = Bar(s, a, end < now ? end : now, end - a);
                bar.Time = end;
                return bar;
            }).ToArray();
        }

        /// <summary>Historical volatility: the annualised standard deviation of the log returns of the last days' daily closes the price-history service serves.</summary>
        public double HistoricalVolatility(Symbol s, int days = 30)
        {
            var closes = Bars(s, TimeSpan.FromDays(1), days + 1).Select(b => b.Close).ToList();
            var returns = closes.Skip(1).Zip(closes, (b, a) => Math.Log(b / a)).ToList();
            var mean = returns.Average();
            return Math.Sqrt(returns.Sum(r => (r - mean) * (r - mean)) / (returns.Count - 1) * 365);
        }

        bool Reached(Position p)
        {
            var s = Symbol(p.Symbol);
            var price = p.IsOption ? OptionPremium(s, p.IsPut, p.Strike, p.Expiry, p.Sell) : p.Sell ? s.Bid : s.Ask;
            var limit = p.OrderType == 1;
            return p.Sell == limit ? price >= p.RequestedPrice : price <= p.RequestedPrice;
        }

        /// <summary>order_type code from the client's order-type/time-in-force map: 1 market, 2/3/6 limit, 4/5/7 stop.</summary>
        public static int Kind(int orderType) => orderType == 2 || orderType == 3 || orderType == 6 ? 1 : orderType == 4 || orderType == 5 || orderType == 7 ? 2 : 0;

        /// <summary>The text code of a position type, as the client's PTPosition reads order texts: MARKET, LMTGTC / LMTEOD / LMTGTW, STPGTC / STPEOD / STPGTW.</summary>
        public static string Code(int positionType) => Kind(positionType) == 0 ? "MARKET"
            : (Kind(positionType) == 1 ? "LMT" : "STP") + (positionType == 3 || positionType == 5 ? "EOD" : positionType == 6 || positionType == 7 ? "GTW" : "GTC");

        public double ContractSize(Symbol s, double overrideSize) => overrideSize > 0 ? overrideSize : s.Settings.ContractSize;

        /// <summary>Value in the account currency of an amount in the symbol's second currency.</summary>
        public double ToAccountCurrency(Symbol s, double amount, string currency)
        {
            if (s.Ccy2 == currency) return amount;
            var direct = Symbols.FirstOrDefault(x => x.Ccy1 == s.Ccy2 && x.Ccy2 == currency);
            if (direct != null) return amount * direct.Mid;
            var inverse = Symbols.FirstOrDefault(x => x.Ccy1 == currency && x.Ccy2 == s.Ccy2);
            return inverse != null ? amount / inverse.Mid : amount;
        }

        public double OptionPremium(Symbol s, bool put, double strike, DateTime expiry, bool sell)
        {
            var t = Math.Max(1.0 / 365, (expiry - DateTime.UtcNow).TotalDays / 365);
            var set = TenorFor(s, expiry);
            return Pricing.Premium(put, sell ? s.Bid : s.Ask, strike, t, set.Volatility / 100, set.DomesticRate / 100, set.ForeignRate / 100);
        }

        public Tenor TenorFor(Symbol s, DateTime expiry)
        {
            var days = (expiry - DateTime.UtcNow).TotalDays;
            return s.Tenors.OrderBy(x => Math.Abs(Pricing.TenorDays(x.Name) - days)).FirstOrDefault() ?? s.Settings;
        }

        /// <summary>
        /// Places an open order (orderType a position type, Position.PositionType): a market order fills now, a limit or stop order waits.
        /// Refused with the code of the reason (OrderResult.Refused): another's account, an unknown symbol, no quantity, an option with no strike,
        /// a stop or limit with no price or one its market has already reached.
        /// </summary>
        public OrderResult Open(int account, string symbol, int orderType, bool sell, double quantity, double price, double contractSize,
                                bool isOption, bool put, double strike, DateTime expiry, string clientOrderId, int groupNumber)
        {
            var s = Symbol(symbol);
            var acc = Account(account);
            OrderResult No(int code, string text, double market = 0) { var r = OrderResult.Refused(code, text, 0, market); r.ClientOrderId = clientOrderId ?? ""; return r; }
            if (acc == null) return No(OrderResult.Unauthorized, "Not an account you may trade");
            if (s == null) return No(OrderResult.InvalidCurrency, "Unknown symbol " + symbol);
            if (quantity <= 0) return No(OrderResult.InvalidQuantity, "Invalid quantity " + quantity);
            if (isOption && strike <= 0) return No(OrderResult.InvalidStrike, "Invalid strike " + strike);
            var p = new Position
            {
                Account = account, Symbol = s.Name, PositionType = orderType, Sell = sell, Quantity = quantity, RequestedPrice = price,
                ContractSize = ContractSize(s, contractSize), IsOption = isOption, IsPut = put, Strike = strike, Expiry = expiry,
                OrderDate = DateTime.UtcNow, ClientOrderId = clientOrderId ?? "", GroupNumber = groupNumber
            };
            lock (Lock)
            {
                if (p.OrderType != 0 && !isOption && (price <= 0 || Reached(p)))
                    return No(OrderResult.InvalidPrice, "A " + (sell ? "sell " : "buy ") + (p.OrderType == 1 ? "limit" : "stop") + " at " + price + " is not away from the market", sell ? s.Bid : s.Ask);
                p.TransactionNumber = mNextTxn++;
                p.OpenTransactionNumber = p.TransactionNumber;
                Positions.Add(p);
            }
            if (p.OrderType == 0 || isOption) return Fill(p, "Order filled");
            PositionsChanged?.Invoke(new[] { account }, "Order placed", null);
            return Result(p, 1, "Order accepted", 0);
        }

        OrderResult Fill(Position p, string text)
        {
            var s = Symbol(p.Symbol);
            if (p.IsClose) return FillClose(p);
            lock (Lock)
            {
                if (p.ProcessInd != 0) return Result(p, 0, "Order is no longer pending", 4);
                p.Price = p.IsOption ? Math.Round(OptionPremium(s, p.IsPut, p.Strike, p.Expiry, p.Sell), s.Decimals + 1) : p.Sell ? s.Bid : s.Ask;
                p.Premium = p.IsOption ? p.Price * p.Quantity * p.ContractSize : 0;
                p.OrderDate = DateTime.UtcNow;
                p.ProcessInd = 1;
                if (p.IsOption) Account(p.Account).Balance += ToAccountCurrency(s, p.Sell ? p.Premium : -p.Premium, Account(p.Account).Currency);
            }
            PositionsChanged?.Invoke(new[] { p.Account }, text, p);
            return Result(p, 1, text, 1);
        }

        /// <summary>A pending stop or limit close that its market reached: fills at its price, for no more than the position still holds.</summary>
        OrderResult FillClose(Position close)
        {
            lock (Lock)
            {
                if (close.ProcessInd != 0) return Result(close, 0, "Order is no longer pending", 4);
                var open = Positions.FirstOrDefault(x => x.TransactionNumber == close.OpenTransactionNumber && x.ProcessInd == 1);
                if (open == null) { close.ProcessInd = 2; close.Cancelled = true; close.CloseDate = DateTime.UtcNow; }
                else Book(open, close, close.RequestedPrice);
            }
            PositionsChanged?.Invoke(new[] { close.Account }, close.Cancelled ? "Order cancelled" : "Position closed", close);
            return Result(close, close.Cancelled ? 0 : 1, close.Cancelled ? "Position already closed" : "Position closed", close.Cancelled ? 2 : 1);
        }

        /// <summary>
        /// Books a close of an open position at a price (under the lock): the close, for no more than the position holds, becomes a closed row with its PnL
        /// in the account's balance; a position closed in full leaves the book, and its pending stop and limit closes are cancelled.
        /// </summary>
        void Book(Position p, Position close, double price)
        {
            var s = Symbol(p.Symbol);
            var q = Math.Min(p.Quantity, close.Quantity);
            close.Quantity = q; close.Price = price; close.OpenPrice = p.Price; close.CloseDate = DateTime.UtcNow; close.ProcessInd = 2;
            var acc = Account(p.Account);
            close.PnL = ToAccountCurrency(s, (price - p.Price) * q * p.ContractSize * (p.Sell ? -1 : 1), acc.Currency);
            acc.Balance += p.IsOption ? ToAccountCurrency(s, (p.Sell ? -1 : 1) * price * q * p.ContractSize, acc.Currency) : close.PnL;
            p.Quantity -= q;
            if (p.Quantity <= 0)
            {
                p.ProcessInd = 2; p.CloseDate = close.CloseDate; Positions.Remove(p);
                foreach (var x in Positions.Where(x => x.OpenTransactionNumber == p.TransactionNumber && x.ProcessInd == 0 && x != close)) { x.ProcessInd = 2; x.Cancelled = true; x.CloseDate = close.CloseDate; }
            }
            if (!Positions.Contains(close)) Positions.Add(close);
        }

        /// <summary>The quantity of an open position still open to closes of a kind (1 limit, 2 stop): its quantity less that of its pending closes of that kind.</summary>
        public double Available(Position p, int kind) =>
            Math.Max(0, p.Quantity - Positions.Where(x => x.OpenTransactionNumber == p.TransactionNumber && x.IsClose && x.ProcessInd == 0 && x.OrderType == kind).Sum(x => x.Quantity));

        /// <summary>
        /// Closes an open position (whole or part; positionType as Position.PositionType). A market close fills at once at the current price;
        /// a stop or limit close waits, pending, until its market reaches its price (Step) and fills at that price. It may take no more
        /// than the quantity still open to closes of its kind (Available).
        /// </summary>
        public OrderResult Close(int openTxn, double? quantity, int positionType = 1, double requestedPrice = 0)
        {
            Position p, closed;
            var kind = Kind(positionType);
            lock (Lock)
            {
                p = Positions.FirstOrDefault(x => x.TransactionNumber == openTxn && x.ProcessInd == 1);
                if (p == null) return OrderResult.Refused(OrderResult.InvalidPositionType, "No open position " + openTxn, openTxn);
                var s = Symbol(p.Symbol);
                var want = quantity ?? p.Quantity;
                if (kind != 0 && want > Available(p, kind))
                    return OrderResult.Refused(OrderResult.InvalidQuantity, "Only " + Available(p, kind) + " open to a " + (kind == 1 ? "limit" : "stop") + " close", openTxn);
                closed = new Position
                {
                    OpenTransactionNumber = p.TransactionNumber, Account = p.Account, Symbol = p.Symbol, Sell = !p.Sell,
                    Quantity = want <= 0 ? p.Quantity : Math.Min(p.Quantity, want), ContractSize = p.ContractSize, IsOption = p.IsOption, IsPut = p.IsPut, Strike = p.Strike, Expiry = p.Expiry,
                    OrderDate = kind == 0 ? p.OrderDate : DateTime.UtcNow, RequestedPrice = requestedPrice, OpenPrice = p.Price, PositionType = positionType, GroupNumber = p.GroupNumber
                };
                if (kind != 0 && (requestedPrice <= 0 || Reached(closed)))
                    return OrderResult.Refused(OrderResult.InvalidPrice, "A " + (kind == 1 ? "limit" : "stop") + " close at " + requestedPrice + " is not away from the market", openTxn, closed.Sell ? s.Bid : s.Ask);
                closed.TransactionNumber = mNextTxn++;
                if (kind != 0) Positions.Add(closed);
                else Book(p, closed, p.IsOption ? Math.Round(OptionPremium(s, p.IsPut, p.Strike, p.Expiry, !p.Sell), s.Decimals + 1) : p.Sell ? s.Ask : s.Bid);
            }
            if (kind != 0)
            {
                PositionsChanged?.Invoke(new[] { p.Account }, "Order placed", null);
                return Result(closed, 1, "Order accepted", 0);
            }
            PositionsChanged?.Invoke(new[] { p.Account }, "Position closed", closed);
            return Result(closed, 1, "Position closed", 1);
        }

        /// <summary>Cancels a pending order (an open order or a stop or limit close).</summary>
        public OrderResult Cancel(int txn)
        {
            Position p;
            lock (Lock)
            {
                p = Positions.FirstOrDefault(x => x.TransactionNumber == txn);
                if (p == null) return OrderResult.Refused(OrderResult.Unauthorized, "No order " + txn, txn);
                // processedind 4: the client tells "already filled, can't be cancelled".
                if (p.ProcessInd != 0) return new OrderResult { Success = OrderResult.Unauthorized, TransactionNumber = txn, ProcessInd = 4, Text = "Order already filled" };
                p.ProcessInd = 2;
                p.Cancelled = true;
                p.CloseDate = DateTime.UtcNow;
            }
            PositionsChanged?.Invoke(new[] { p.Account }, "Order cancelled", null);
            return Result(p, 1, "Order cancelled", 2);
        }

        /// <summary>The result of an order; processInd as the client reads it: 0 pending, 1 filled, 2 cancelled, 4 already filled.</summary>
        OrderResult Result(Position p, int success, string text, int processInd) => new OrderResult
        {
            Success = success, Text = text, TransactionNumber = p.TransactionNumber, OpenOrderNumber = p.OpenTransactionNumber, ProcessInd = processInd,
            Price = p.Price, PersonNumber = Account(p.Account)?.Person ?? 0, Decimals = Symbol(p.Symbol)?.Decimals ?? 4, Buy = p.Sell ? 1 : 0,
            ClientOrderId = p.ClientOrderId, Currency = Symbol(p.Symbol)?.Ccy2 ?? ""
        };

        /// <summary>Open PnL in the account currency at the current prices.</summary>
        public double OpenPnL(Position p)
        {
            var s = Symbol(p.Symbol);
            var price = p.IsOption ? OptionPremium(s, p.IsPut, p.Strike, p.Expiry, !p.Sell) : p.Sell ? s.Ask : s.Bid;
            return ToAccountCurrency(s, (price - p.Price) * p.Quantity * p.ContractSize * (p.Sell ? -1 : 1), Account(p.Account).Currency);
        }

        /// <summary>Margin in use: notional of each open position times the symbol's SAM margin %.</summary>
        public double Margin(Position p)
        {
            var s = Symbol(p.Symbol);
            if (p.IsOption && !p.Sell) return 0;
            return Math.Abs(ToAccountCurrency(s, s.Mid * p.Quantity * p.ContractSize, Account(p.Account).Currency)) * s.Settings.SamMargin / 100;
        }

        /// <summary>Margin in use on an account's open positions, or on those of one symbol.</summary>
        public double MarginInUse(int account, string symbol = null) =>
            Math.Round(Positions.Where(x => x.Account == account && x.ProcessInd == 1 && (symbol == null || x.Symbol == symbol)).Sum(Margin), 2);
    }
}
