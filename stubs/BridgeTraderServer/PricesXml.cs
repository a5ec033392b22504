// Server stand-in for the prices service: symbols and company prices in the XML shapes 008's CSymbolCollection and CCompanyPrices import.
using System;
using System.Linq;
using System.Xml.Linq;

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
        /// Company prices: the price (attribute layout) and one settings model whose entries are the symbol's tenors,
        /// expiring that many days from now; volatility and rates go as fractions, SAM values on the model
        /// (ContractMultiplier is the margin percent, PointValue the contract size).
        /// </summary>
        public static string CompanyPrices(Market m, Symbol s, double bid, double ask, DateTime time)
        {
            var model = new XElement("SettingsModel", new XAttribute("Symbol", s.Name),
                new XAttribute("ContractSize", Xml.N(s.Settings.ContractSize)), new XAttribute("UnderlyingBasisMargin", Xml.N(s.Settings.SamMargin)),
                new XAttribute("ContractMultiplier", Xml.N(s.Settings.SamMargin)), new XAttribute("PointValue", Xml.N(s.Settings.ContractSize)),
                s.Tenors.Select(t => new XElement("PricesSettingsEntry",
                    new XAttribute("ExpirationDate", time.Date.AddDays(Math.Round(Pricing.TenorDays(t.Name))).ToString("o")), new XAttribute("EntryDate", time.Date.ToString("o")),
                    new XAttribute("VolatilityPercent", Xml.N(t.Volatility / 100)), new XAttribute("DOM_INTEREST", Xml.N(t.DomesticRate / 100)),
                    new XAttribute("FOR_INTEREST", Xml.N(t.ForeignRate / 100)), new XAttribute("StrikeIncrement", Xml.N(t.StrikeIncrement)), new XAttribute("MinimumSpread", Xml.N(s.Spread * 2)),
                    new XAttribute("MinimumStrike", Xml.N(s.Start * 0.5)), new XAttribute("MaximumStrike", Xml.N(s.Start * 1.5)),
                    new XAttribute("OptionExpirationHour", 10), new XAttribute("SvtModel", 0), new XAttribute("Enabled", 1),
                    new XElement("PS", new XAttribute("Tenor", t.Name)))));
            return new XElement("CompanyPrices", Price(s.Name, s.Decimals, bid, ask), new XElement("CompanySettings", model)).ToString(SaveOptions.DisableFormatting);
        }

        /// <summary>A price in the attribute layout of 008's PriceSnapshot.</summary>
        public static XElement Price(string symbol, int digits, double bid, double ask) =>
            new XElement("Price", new XAttribute("Symbol", symbol), new XAttribute("Digits", digits),
                new XAttribute("Bid", Xml.N(bid)), new XAttribute("Offer", Xml.N(ask)), new XAttribute("Mid", Xml.N(Math.Round((bid + ask) / 2, digits + 1))));
    }
}
