// Server stand-in for the BridgeTrader remoting service and the prices service: .NET Remoting (TcpChannel) on 127.0.0.1.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using System.Runtime.Serialization.Formatters;
using FxBRemotingClient;

namespace BridgeTraderServer
{
    public static class Remoting
    {
        public static void Start(Market m)
        {
            var props = new Hashtable { { "name", "BridgeTraderServer" }, { "port", m.RemotingPort }, { "bindTo", "127.0.0.1" }, { "machineName", "127.0.0.1" } };
            var server = new BinaryServerFormatterSinkProvider { TypeFilterLevel = TypeFilterLevel.Full };
            ChannelServices.RegisterChannel(new TcpChannel(props, new BinaryClientFormatterSinkProvider(), server), false);
            RemotingServices.Marshal(new BridgeTraderService(m), "BridgeTrader");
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

    public class BridgeTraderService : Service, IBridgeTraderService
    {
        readonly Dictionary<IBridgeTraderCallback, User> mSinks = new Dictionary<IBridgeTraderCallback, User>(new ByReference<IBridgeTraderCallback>());

        public BridgeTraderService(Market m) : base(m)
        {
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

        public void Logoff(string sessionId) => M.Logoff(sessionId);
        public void RefreshCalendar(string sessionId) { }

        public string RunReport(string sessionId, string reportName, string accountNumber, string reportDate, string coverage, int format)
        {
            var u = Check(sessionId);
            var date = DateTime.TryParse(reportDate, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out var d) ? d : DateTime.UtcNow;
            return reportName == "BALANCE" ? Xml.Balances(M, u, accountNumber) : Xml.Positions(M, u, accountNumber, reportName ?? "POSIT", date, coverage);
        }

        public string Execute(string sessionId, string ordersXml) => Xml.Results(OrderSet.Execute(M, Check(sessionId), ordersXml));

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
            return "<lps><row><lpid>1</lpid><lpname>Stand-in LP</lpname><active>1</active><ServiceReady>1</ServiceReady><type>0</type><prefsettingsfeed>1</prefsettingsfeed><dealerenabled>1</dealerenabled></row></lps>";
        }

        public void Subscribe(string sessionId, IBridgeTraderCallback sink) { var u = Check(sessionId); lock (mSinks) mSinks[sink] = u; }
        public void Unsubscribe(string sessionId, IBridgeTraderCallback sink) { lock (mSinks) mSinks.Remove(sink); }
    }
}
