// Server stand-in for the prices service: symbols and company prices in the XML shapes 008's CSymbolCollection and CCompanyPrices import.
using System;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using FxBRemotingClient;

namespace BridgeTraderServer
{
    public static class PricesXml
    {
        /// <summary>Symbols (element layout): one Symbol element per symbol.</summary>
        public static string Symbols(Market m) => new XElement("Symbols", m.Symbols.Select(s => new XElement("Symbol",
            new XElement("ID", s.Id), new XElement("Symbol", s.Name), new XElement("SymbolLongName", s.LongName), new XElement("FSMultiplier", 1),
            new XElement("DecimalPlaces", s.Decimals), new XElement("AssetType", s.Cfd ? 1 : 0), new XElement("SymbolDescription", s.LongName),
            new XElement("BaseCurrency", s.Ccy2)))).ToString(SaveOptions.DisableFormatting);

        /// <summary>
        /// Company prices at a time: the price (attribute layout) with that day's prices until then, and one settings model
        /// whose entries are the symbol's tenors, expiring that many days from that day (a weekend moved to Monday); volatility
        /// and rates go as fractions, SAM values on the model (ContractMultiplier is the margin percent, PointValue and ltPrefSAMLotRatio the contract size,
        /// the latter the lot ratio PTApplication.ContractSize reads).
        /// </summary>
        public static string CompanyPrices(Market m, Symbol s, double bid, double ask, DateTime time)
        {
            var model = new XElement("SettingsModel", new XAttribute("Symbol", s.Name),
                new XAttribute("ContractSize", Xml.N(s.Settings.ContractSize)), new XAttribute("UnderlyingBasisMargin", Xml.N(s.Settings.SamMargin)),
                new XAttribute("ContractMultiplier", Xml.N(s.Settings.SamMargin)), new XAttribute("PointValue", Xml.N(s.Settings.ContractSize)),
                new XAttribute("ltPrefSAMLotRatio", Xml.N(s.Settings.ContractSize)),
                s.Tenors.Select(t => new XElement("PricesSettingsEntry",
                    new XAttribute("ExpirationDate", Expiry(time, t.Name).ToString("o")), new XAttribute("EntryDate", time.Date.ToString("o")),
                    new XAttribute("VolatilityPercent", Xml.N(t.Volatility / 100)), new XAttribute("DOM_INTEREST", Xml.N(t.DomesticRate / 100)),
                    new XAttribute("FOR_INTEREST", Xml.N(t.ForeignRate / 100)), new XAttribute("StrikeIncrement", Xml.N(t.StrikeIncrement)), new XAttribute("MinimumSpread", Xml.N(s.Spread * 2)),
                    new XAttribute("MinimumStrike", Xml.N(s.Start * 0.5)), new XAttribute("MaximumStrike", Xml.N(s.Start * 1.5)),
                    new XAttribute("OptionExpirationHour", 10), new XAttribute("SvtModel", 0), new XAttribute("Enabled", 1),
                    new XElement("PS", new XAttribute("Tenor", t.Name)))));
            return new XElement("CompanyPrices", Price(s.Name, s.Decimals, bid, ask, time, m.Bar(s, time.Date, time, TimeSpan.FromDays(1))), new XElement("CompanySettings", model)).ToString(SaveOptions.DisableFormatting);
        }

        /// <summary>A tenor's expiry from a day: that many days on, a weekend moved to the Monday after.</summary>
        internal static DateTime Expiry(DateTime from, string tenor)
        {
            var d = from.Date.AddDays(Math.Round(Pricing.TenorDays(tenor)));
            return d.AddDays(d.DayOfWeek == DayOfWeek.Saturday ? 2 : d.DayOfWeek == DayOfWeek.Sunday ? 1 : 0);
        }

        /// <summary>
        /// A price in the attribute layout of 008's PriceSnapshot; with a time, its quote time (in the layout of 008's
        /// ParseDateString: month day year, '+', 24-hour time, '-') and the day's open, high and low until then, and the previous
        /// close, which is the price at midnight and so the day's open.
        /// </summary>
        public static XElement Price(string symbol, int digits, double bid, double ask, DateTime? time = null, TimeSeriesBar day = default)
        {
            var mid = Math.Round((bid + ask) / 2, digits + 1);
            var price = new XElement("Price", new XAttribute("Symbol", symbol), new XAttribute("Digits", digits),
                new XAttribute("Bid", Xml.N(bid)), new XAttribute("Offer", Xml.N(ask)), new XAttribute("Mid", Xml.N(mid)));
            if (time != null)
                price.Add(new XAttribute("QuoteTime", time.Value.ToString("M d yyyy +H:mm:ss -", CultureInfo.InvariantCulture)),
                    new XAttribute("Open", Xml.N(Math.Round(day.Open, digits + 1))), new XAttribute("High", Xml.N(Math.Round(Math.Max(day.High, mid), digits + 1))),
                    new XAttribute("Low", Xml.N(Math.Round(Math.Min(day.Low, mid), digits + 1))), new XAttribute("Close", Xml.N(Math.Round(day.Open, digits + 1))));
            return price;
        }
    }
}
