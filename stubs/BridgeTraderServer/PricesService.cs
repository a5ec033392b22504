// Server stand-in for the prices service: symbols, company prices, history and time series over .NET Remoting (started by Remoting.Start).
// Past prices come from the market's price model before its start and from its live walk after, its ticks and minutes (Market.Bar, MidAt).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Remoting;
using FxBRemotingClient;

namespace BridgeTraderServer
{
    public class PricesService : Service, IFxBPricesService
    {
        readonly Dictionary<string, List<IFxBPricesCallback>> mSinks = new Dictionary<string, List<IFxBPricesCallback>>(StringComparer.OrdinalIgnoreCase);

        public PricesService(Market m) : base(m)
        {
            m.PriceMoved += s =>
            {
                List<IFxBPricesCallback> sinks;
                lock (mSinks) if (!mSinks.TryGetValue(s.Name, out sinks)) return;
                Remoting.Push(sinks, x => x.ReceivedUpdate(s.Name));
            };
            m.SettingsChanged += () =>
            {
                List<KeyValuePair<string, List<IFxBPricesCallback>>> all;
                lock (mSinks) all = mSinks.ToList();
                foreach (var kv in all) Remoting.Push(kv.Value, x => x.SettingsUpdate(kv.Key));
            };
        }

        Symbol Sym(string symbol) => M.Symbol(symbol) ?? throw new RemotingException("Unknown symbol " + symbol);

        public string GetSymbols(string sessionId) { Check(sessionId); return PricesXml.Symbols(M); }

        public string GetCompanyPrices(string sessionId, string accountNumber, string symbol)
        {
            Check(sessionId);
            var s = Sym(symbol);
            lock (M.Lock) return PricesXml.CompanyPrices(M, s, s.Bid, s.Ask, DateTime.UtcNow);
        }

        public string GetHistoryPrices(string sessionId, string symbol, DateTime dateRequested)
        {
            Check(sessionId);
            var s = Sym(symbol);
            lock (M.Lock)
            {
                var mid = M.MidAt(s, dateRequested);
                return PricesXml.CompanyPrices(M, s, Math.Round(mid - s.Spread / 2, s.Decimals), Math.Round(mid + s.Spread / 2, s.Decimals), dateRequested);
            }
        }

        /// <summary>The rate that turns an amount in the symbol's second currency into the base currency, as a price.</summary>
        public string GetExchangeRate(string sessionId, string symbol, string baseCurrency, DateTime valueDate)
        {
            Check(sessionId);
            var s = Sym(symbol);
            double rate;
            lock (M.Lock) rate = M.ToAccountCurrency(s, 1, baseCurrency);
            return PricesXml.Price(s.Ccy2 + baseCurrency, 6, rate, rate).ToString(System.Xml.Linq.SaveOptions.DisableFormatting);
        }

        /// <summary>Minutes of each period; a month (43200) is served as calendar months (Market.Bars).</summary>
        static readonly double[] PeriodMinutes = { 0, 1, 2, 5, 15, 30, 60, 1440, 43200 };

        public TimeSeriesBar[] GetTimeSeries(string sessionId, string symbol, FxBPricesInterfaces.TimePeriods period, int bars)
        {
            Check(sessionId);
            var s = Sym(symbol);
            var minutes = (int)period >= 0 && (int)period < PeriodMinutes.Length ? PeriodMinutes[(int)period] : 1;
            var span = minutes == 0 ? TimeSpan.FromTicks(1) : TimeSpan.FromMinutes(minutes);
            lock (M.Lock)
                return minutes > 0
                    // Dated at the end of its period, as the chart dates a bar it closes: a live price within the last bar's period updates it.
                    ? M.Bars(s, span, Math.Max(1, bars), period == FxBPricesInterfaces.TimePeriods.Months1)
                    : s.History.GroupBy(t => t.Time.Ticks / span.Ticks)
                    .Select(g => new TimeSeriesBar
                    {
                        Time = new DateTime(g.Key * span.Ticks, DateTimeKind.Utc), Open = (g.First().Bid + g.First().Ask) / 2, Close = (g.Last().Bid + g.Last().Ask) / 2,
                        High = g.Max(t => (t.Bid + t.Ask) / 2), Low = g.Min(t => (t.Bid + t.Ask) / 2)
                    })
                    .Reverse().Take(Math.Max(1, bars)).Reverse().ToArray();
        }

        public void Subscribe(string sessionId, string symbol, IFxBPricesCallback sink)
        {
            Check(sessionId);
            lock (mSinks)
            {
                if (!mSinks.TryGetValue(symbol, out var list)) mSinks[symbol] = list = new List<IFxBPricesCallback>();
                lock (list) if (!list.Exists(x => ReferenceEquals(x, sink))) list.Add(sink);
            }
        }

        public void Unsubscribe(string sessionId, string symbol, IFxBPricesCallback sink)
        {
            lock (mSinks) if (mSinks.TryGetValue(symbol, out var list)) lock (list) list.RemoveAll(x => ReferenceEquals(x, sink));
        }
    }
}
