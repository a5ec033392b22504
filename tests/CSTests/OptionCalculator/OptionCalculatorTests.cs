/*
 * Provides the faked trader service shared by the option and margin calculator tests, and checks
 * the option calculator's premium, greeks and price table for a one-month EURUSD call. Fake makes
 * a transparent proxy for an interface and answers every call with one function of the member name
 * and arguments. PricedService builds a symbol collection, company prices with two settings
 * entries and an option quote factory, wires them to a faked prices remote and bridge, and returns
 * a real trader service over them. The calculator test passes an at-the-money input and asserts
 * ranges rather than exact prices.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using BridgeTraderInterfaces;
using EvtaTro.ProTrader.Model.Interfaces;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.OptionCalculator.Model.Calculations;
using FxBPrices;
using FxBPricesInterfaces;
using Xunit;

namespace CSTests.OptionCalculator
{
    /// <summary>An interface answered by one function of the member name and arguments; else a default, or a fake for an interface.</summary>
    class Fake : RealProxy
    {
        /// <summary>
        /// Shared with every nested fake, so one function answers calls made anywhere in the object
        /// graph.
        /// </summary>
        readonly Func<string, object[], object> m_Answer;
        Fake(Type type, Func<string, object[], object> answer) : base(type) { m_Answer = answer; }
        public static T Of<T>(Func<string, object[], object> answer) => (T)new Fake(typeof(T), answer).GetTransparentProxy();

        /// <summary>
        /// When the function returns null, an interface return type gets a new Fake with the same
        /// function, a value type gets its default, and anything else, void included, gets null;
        /// for example, an int method the function does not know returns 0.
        /// </summary>
        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            var type = ((MethodInfo)call.MethodBase).ReturnType;
            var result = m_Answer(call.MethodName, call.Args) ?? (type.IsInterface ? new Fake(type, m_Answer).GetTransparentProxy()
                : type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null);
            // The return message carries no out arguments.
            return new ReturnMessage(result, null, 0, call.LogicalCallContext, call);
        }
    }

    /// <summary>
    /// 010's trader service over a small prices remote: EURUSD 1.0850/1.0852 with 1M (vol 7.8%, rates 5.32%/3.88%,
    /// strike increment 0.0005) and 3M tenors, priced by 008; the bridge gives the server time, the account manager is the test's.
    /// </summary>
    static class PricedService
    {
        /// <summary>
        /// The fixed clock the fake bridge reports as server time; Expiry falls 30 days after its
        /// date, and it is the end of the 1M settings entry.
        /// </summary>
        public static readonly DateTime Now = new DateTime(2026, 12, 22, 10, 0, 0);
        public static readonly DateTime Expiry = new DateTime(2027, 1, 21);

        public static IEvtaTroTraderService Create(ICreateOrder orderBuilder = null, IAccountsManager accounts = null)
        {
            var calendar = new CFXCalendar(false, System.IO.Path.GetTempPath());
            ISymbolCollection symbols = new CSymbolCollection();
            symbols.ImportXML("<Symbols><Symbol><ID>1</ID><Symbol>EURUSD</Symbol><SymbolLongName>EUR/USD</SymbolLongName><FSMultiplier>1</FSMultiplier><DecimalPlaces>4</DecimalPlaces></Symbol></Symbols>");
            // Declared before it has a value so that Quote and the answer lambda capture the
            // variable and see the instance assigned once the remote exists.
            ICompanyPrices prices = null;
            IOptionQuote Quote(object[] a)
            {
                IOptionQuote q = new COptionQuote(ref prices, null);
                // The second argument is either a tenor string or an expiry date, and the quote
                // takes whichever was passed.
                if (a[1] is string tenor) q.ExpirationTenor = tenor; else q.ExpirationDate = (DateTime)a[1];
                q.OptionType = (fxbOptionType)a[2];
                q.StrikePrice = (double)a[3];
                return q;
            }
            // The bridge and prices remote: the company's configuration holds its defaults, but for option prices from
            // settings model 0 (feed 0) alone.
            Func<string, object[], object> answer = (name, a) =>
                name == "ServerDateTime" || name == "get_ServerTime" ? Now : name == "get_UserID" ? "1001" : name == "get_BaseCurrency" ? "USD"
                : name == "get_CompanyPrices" ? prices : name == "GetOptionQuote" ? Quote(a) : name == "get_Calendar" ? calendar
                : name == "GetAllSymbols" || name == "GetConfiguredSymbols" ? symbols : name == "LiquidityProviders" ? new System.Collections.Hashtable()
                : name == "GetConfigurationArrayList" ? new System.Collections.ArrayList((string)a[2] == "MarketPrices" ? new[] { "0" } : new string[0])
                : name.StartsWith("GetConfiguration") ? a[4] : (object)null;
            // The same answer function serves this prices remote and the bridge built below.
            var remote = Fake.Of<IFxBPricesRemote2>(answer);
            // The remote answers get_CompanyPrices with this same instance, so the prices and the
            // remote refer to each other.
            prices = new CCompanyPrices(ref remote);
            // One spot quote and two enabled settings entries: the 1M entry ends at Expiry with a
            // strike increment of 0.0005, and the 3M entry uses 0.001 and a volatility of 0.081.
            prices.ImportXml("<CompanyPrices><Price Symbol=\"EURUSD\" Digits=\"4\" Bid=\"1.0850\" Offer=\"1.0852\" Mid=\"1.0851\"/><CompanySettings><SettingsModel Symbol=\"EURUSD\">" +
                $"<PricesSettingsEntry ExpirationDate=\"{Expiry:s}\" EntryDate=\"{Now.Date:s}\" VolatilityPercent=\"0.078\" DOM_INTEREST=\"0.0532\" FOR_INTEREST=\"0.0388\" " +
                "StrikeIncrement=\"0.0005\" MinimumSpread=\"0.0004\" MinimumStrike=\"0.5\" MaximumStrike=\"1.6\" OptionExpirationHour=\"10\" SvtModel=\"0\" Enabled=\"1\"><PS Tenor=\"1M\"/></PricesSettingsEntry>" +
                $"<PricesSettingsEntry ExpirationDate=\"2027-03-22T00:00:00\" EntryDate=\"{Now.Date:s}\" VolatilityPercent=\"0.081\" DOM_INTEREST=\"0.0535\" FOR_INTEREST=\"0.038\" " +
                "StrikeIncrement=\"0.001\" MinimumSpread=\"0.0004\" MinimumStrike=\"0.5\" MaximumStrike=\"1.6\" OptionExpirationHour=\"10\" SvtModel=\"0\" Enabled=\"1\"><PS Tenor=\"3M\"/></PricesSettingsEntry>" +
                "</SettingsModel></CompanySettings></CompanyPrices>");
            // The order builder and accounts manager are the caller's, null by default; the
            // remaining null arguments are passed as they are.
            return new EvtaTroTraderService(Fake.Of<IBridgeTrader>(answer), ref remote, symbols, null, orderBuilder, accounts, null);
        }
    }

    public class OptionCalculatorTests
    {
        [Fact]
        public void CalculatorGivesPremiumGreeksAndTheTable()
        {
            // The input as OptionCalculatorViewModel.UpdatePremium builds it for an at-the-money 1M call (pip format, 4 decimals).
            var output = new EvtaTro.Tools.OptionCalculator.Model.Calculations.OptionCalculator(PricedService.Create()).Calculate(new OptionCalculatorInput
                { Symbol = "EURUSD", Tenor = "1M", Expiry = PricedService.Expiry, Type = Types.Call, Strike = 1.085, Last = 1.0851, DecimalPlaces = 4 });

            // The volatility comes back exactly as the 1M entry's 0.078.
            Assert.Equal(0.078, output.Volatility);
            // Now and Expiry are 30 days apart, and either 29 or 30 is accepted.
            Assert.InRange(output.DaysToExpire, 29, 30);
            // The bid is at least 0.008 and at least 0.0003 below the ask, and the premium lies
            // between them.
            Assert.InRange(output.Bid, 0.008, output.Ask - 0.0003);
            Assert.InRange(output.Premium, output.Bid, output.Ask);
            // An at-the-money call is expected to have a delta near one half.
            Assert.InRange(output.Delta, 0.45, 0.6);
            Assert.True(output.Theta < 0 && output.Vega > 0);

            // 17 underlyings around the at-the-money spot; columns today, 3/4, 1/2 and 1/4 of the time left, then expiry.
            var rows = output.TableData.Rows;
            // Row 8 is the middle of 17 rows, so it is expected to hold the underlying nearest the
            // spot, between 1.08 and 1.09.
            Assert.Equal(17, rows.Length);
            Assert.InRange(rows[8].Underlying, 1.08, 1.09);
            // Column caption 3 is a quarter of the days left, compared to 4 decimal places; for
            // example, 30 days gives 7.5.
            Assert.Equal(output.DaysToExpire / 4, output.TableData.GetDaysToExpireForColumnCaption(3), 4);
            foreach (var row in rows)
            {
                Assert.Equal(0.078, row.Volatility);
                // At expiry the ask is the intrinsic value plus at most the minimum spread.
                Assert.InRange(row.Expiration - Math.Max(row.Underlying - 1.085, 0), 0, 0.0004);
                // In every row, values fall from today's column through the quarter-time column to
                // the expiry value.
                Assert.True(row.DaysToExpire0 >= row.DaysToExpire3 && row.DaysToExpire3 >= row.Expiration);
            }
            // There are five chart series, as many as the table has columns.
            Assert.Equal(5, output.ChartData.Series.Length);
        }
    }
}
