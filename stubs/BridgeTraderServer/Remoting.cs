// Server stand-in for the BridgeTrader remoting service and the prices service: .NET Remoting (TcpChannel) on 127.0.0.1.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using System.Runtime.Serialization.Formatters;
using System.Xml.Linq;
using FxBRemotingClient;

namespace BridgeTraderServer
{
    public static class Remoting
    {
        /// <summary>The BridgeTrader service, which the site's pages tell of deals and route toggles.</summary>
        public static BridgeTraderService Service;

        public static void Start(Market m, IEnumerable<XElement> liquidityProviders)
        {
            var props = new Hashtable { { "name", "BridgeTraderServer" }, { "port", m.RemotingPort }, { "bindTo", "127.0.0.1" }, { "machineName", "127.0.0.1" } };
            var server = new BinaryServerFormatterSinkProvider { TypeFilterLevel = TypeFilterLevel.Full };
            ChannelServices.RegisterChannel(new TcpChannel(props, new BinaryClientFormatterSinkProvider(), server), false);
            Service = new BridgeTraderService(m, liquidityProviders);
            RemotingServices.Marshal(Service, "BridgeTrader");
            RemotingServices.Marshal(new PricesService(m), "scripts/fxb/" + m.DirectRatesKey + "/fxbprices");
        }

        /// <summary>Calls every sink; a sink whose client is gone is dropped.</summary>
        public static void Push<T>(List<T> sinks, Action<T> call)
        {
            T[] all;
            lock (sinks) all = sinks.ToArray();
            foreach (var s in all)
                System.Threading.ThreadPool.QueueUserWorkItem(_ =>
                {
                    try { call(s); }
                    catch (Exception) { lock (sinks) sinks.RemoveAll(x => ReferenceEquals(x, s)); }
                });
        }
    }

    // A client's callback proxy is compared by reference: Equals and GetHashCode on a proxy call the client, which may be gone.
    sealed class ByReference<T> : IEqualityComparer<T> where T : class
    {
        public bool Equals(T a, T b) => ReferenceEquals(a, b);
        public int GetHashCode(T o) => System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(o);
    }

    public abstract class Service : MarshalByRefObject
    {
        protected readonly Market M;
        protected Service(Market m) { M = m; }
        public override object InitializeLifetimeService() => null;
        public DateTime GetServerTime() => DateTime.UtcNow;
        protected User Check(string sid) => M.Session(sid) ?? throw new RemotingException("Session expired");
    }

    /// <summary>A liquidity provider of the data file; DealerEnabled is what the dealer's route toggle switches.</summary>
    public class LiquidityProvider { public int Id, Active, ServiceReady, Type, PrefSettingsFeed, DealerEnabled; public string Name; }

    public class BridgeTraderService : Service, IBridgeTraderService
    {
        readonly Dictionary<IBridgeTraderCallback, User> mSinks = new Dictionary<IBridgeTraderCallback, User>(new ByReference<IBridgeTraderCallback>());
        readonly List<LiquidityProvider> mProviders;

        public BridgeTraderService(Market m, IEnumerable<XElement> liquidityProviders) : base(m)
        {
            int I(XElement e, string a) => (int?)e.Attribute(a) ?? 0;
            mProviders = liquidityProviders.Select(e => new LiquidityProvider { Id = I(e, "id"), Name = (string)e.Attribute("name"), Active = I(e, "active"), ServiceReady = I(e, "serviceReady"),
                Type = I(e, "type"), PrefSettingsFeed = I(e, "prefSettingsFeed"), DealerEnabled = I(e, "dealerEnabled") }).ToList();
            m.SettingsChanged += () => Remoting.Push(SinksOf(), s => s.ConfigurationChanged());
            m.PositionsChanged += (accounts, reason, deal) =>
            {
                List<KeyValuePair<IBridgeTraderCallback, User>> sinks;
                lock (mSinks) sinks = mSinks.ToList();
                var dealXml = deal == null ? null : Xml.Deal(M, deal);
                foreach (var kv in sinks)
                {
                    var mine = M.AccountsOf(kv.Value).Select(a => a.Number).Intersect(accounts).Select(a => a.ToString()).ToArray();
                    if (mine.Length == 0) continue;
                    var sink = kv.Key;
                    System.Threading.ThreadPool.QueueUserWorkItem(_ =>
                    {
                        try
                        {
                            if (dealXml != null) sink.DealCreated(dealXml);
                            sink.OpenPositionsUpdated(mine, reason);
                            foreach (var a in mine) sink.PersonMarginUpdate(M.Account(int.Parse(a)).Person);
                            sink.AccountUpdated();
                        }
                        catch (Exception) { lock (mSinks) mSinks.Remove(sink); }
                    });
                }
            };
        }

        List<IBridgeTraderCallback> SinksOf(User u = null) { lock (mSinks) return mSinks.Where(x => u == null || x.Value == u).Select(x => x.Key).ToList(); }

        /// <summary>The sinks of the users who see an account.</summary>
        List<IBridgeTraderCallback> SinksSeeing(int account) { lock (mSinks) return mSinks.Where(x => M.AccountsOf(x.Value).Any(a => a.Number == account)).Select(x => x.Key).ToList(); }

        /// <summary>
        /// DealCreated for the orders of a result that the market's own event carries no deal for: a new pending order (processInd 0) and a cancel (2).
        /// Fills and closes come with the market's PositionsChanged.
        /// </summary>
        public void Deals(IEnumerable<OrderResult> results)
        {
            foreach (var r in results.Where(r => r.Success == 1 && (r.ProcessInd == 0 || r.ProcessInd == 2)))
            {
                Position p;
                lock (M.Lock) p = M.Positions.FirstOrDefault(x => x.TransactionNumber == r.TransactionNumber);
                if (p == null) continue;
                var xml = Xml.Deal(M, p);
                Remoting.Push(SinksSeeing(p.Account), s => s.DealCreated(xml));
            }
        }

        public void Logoff(string sessionId) => M.Logoff(sessionId);
        public void RefreshCalendar(string sessionId) { }

        public string RunReport(string sessionId, string reportName, string accountNumber, string reportDate, string coverage, int format)
        {
            var u = Check(sessionId);
            var date = DateTime.TryParse(reportDate, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out var d) ? d : DateTime.UtcNow;
            return Xml.Report(M, u, reportName, accountNumber, date, coverage) ?? throw new RemotingException("Unknown report " + reportName);
        }

        public string Execute(string sessionId, string ordersXml)
        {
            var results = OrderSet.Execute(M, Check(sessionId), ordersXml);
            Deals(results);
            return Xml.Results(results);
        }

        public void RequestQuote(string sessionId, string ordersXml, Hashtable options)
        {
            var u = Check(sessionId);
            var quoted = OrderSet.Quote(M, ordersXml, out var id);
            Remoting.Push(SinksOf(u), s => { s.QuoteResponse(quoted); s.QuoteStatus(id, 0); });
        }

        public void CancelQuote(string sessionId, Guid clientOrdersId)
        {
            Remoting.Push(SinksOf(Check(sessionId)), s => s.QuoteStatus(clientOrdersId.ToString(), 1));
        }

        public ConfigurationRow[] GetConfiguration(string sessionId)
        {
            Check(sessionId);
            lock (M.Lock)
                return M.Configs.Select(c => new ConfigurationRow { Account = c.Account == 0 ? "" : c.Account.ToString(), Symbol = c.Symbol, Category = c.Category, Tag = c.Tag, Value = c.Value }).ToArray();
        }

        public string GetAccounts(string sessionId) => Xml.AccountList(M, Check(sessionId));
        public string GetSpreads(string sessionId) => Xml.Spreads(M, Check(sessionId));

        public string GetLiquidityProviders(string sessionId)
        {
            Check(sessionId);
            lock (mProviders)
                return new XElement("lps", mProviders.Select(p => new XElement("row", new XElement("lpid", p.Id), new XElement("lpname", p.Name),
                    new XElement("active", p.Active), new XElement("ServiceReady", p.ServiceReady), new XElement("type", p.Type),
                    new XElement("prefsettingsfeed", p.PrefSettingsFeed), new XElement("dealerenabled", p.DealerEnabled)))).ToString(SaveOptions.DisableFormatting);
        }

        /// <summary>The route toggle a dealer posts (ProTraderUpdateRoute): sets the provider's dealer-enabled state and tells every client.</summary>
        public string UpdateRoute(string sessionId, int lpId, int dealerEnabled)
        {
            if (M.Person(Check(sessionId).Person)?.Dealer != true) return "<error>not a dealer</error>";
            lock (mProviders)
            {
                var p = mProviders.FirstOrDefault(x => x.Id == lpId);
                if (p == null) return "<error>unknown liquidity provider " + lpId + "</error>";
                p.DealerEnabled = dealerEnabled;
            }
            Remoting.Push(SinksOf(), s => s.LPConfigurationChanged());
            return GetLiquidityProviders(sessionId);
        }

        public void Subscribe(string sessionId, IBridgeTraderCallback sink) { var u = Check(sessionId); lock (mSinks) mSinks[sink] = u; }
        public void Unsubscribe(string sessionId, IBridgeTraderCallback sink) { lock (mSinks) mSinks.Remove(sink); }
    }
}
