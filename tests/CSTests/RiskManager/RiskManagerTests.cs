/*
 * Drives the risk manager's calculations facade, its simulated file manager and its order placer
 * against a faked trader service built like the option calculator's. Answering turns interfaces
 * into proxies that a function of member name and arguments answers. WithLast wraps the real
 * service so that every prices service it hands out reports a fixed last spot. The risk table test
 * values ten bought calls at their expiry across the scenario underlyings and checks delta, profit
 * and loss and their increments. The other tests check that a simulated row is priced before its
 * quantity is entered, that either spelling of side and type gives the right orders, and that
 * saving a file with an unreadable row leaves its text unchanged.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using BridgeTraderInterfaces;
using EvtaTro.Tools.Common.Calculations;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.FxPrices;
using EvtaTro.Tools.Common.Services.Orders;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.ViewModel;
using EvtaTro.Tools.RiskManager.Model.Calculations;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;
using EvtaTro.Tools.RiskManager.Model.Calculations.Utils.Simulated;
using EvtaTro.Tools.RiskManager.Model.Data;
using EvtaTro.Tools.RiskManager.Model.Data.Scenario;
using EvtaTro.Tools.RiskManager.View.Utils;
using FxBPrices;
using FxBPricesInterfaces;
using Xunit;

namespace CSTests.RiskManager
{
    /// <summary>An interface answered by a function of the member name and arguments; else a default, or the same for an interface.</summary>
    class Answering : RealProxy
    {
        /// <summary>
        /// Shared with every nested proxy, so one function answers calls made anywhere in the
        /// object graph.
        /// </summary>
        readonly Func<string, object[], object> m_Answer;
        Answering(Type type, Func<string, object[], object> answer) : base(type) { m_Answer = answer; }
        public static T With<T>(Func<string, object[], object> answer) => (T)new Answering(typeof(T), answer).GetTransparentProxy();

        /// <summary>
        /// When the function returns null, an interface return type gets another Answering proxy
        /// with the same function, a value type gets its default and anything else gets null; for
        /// example, a bool member returns false.
        /// </summary>
        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            var type = ((MethodInfo)call.MethodBase).ReturnType;
            var result = m_Answer(call.MethodName, call.Args) ?? (type.IsInterface ? new Answering(type, m_Answer).GetTransparentProxy()
                : type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null);
            return new ReturnMessage(result, null, 0, call.LogicalCallContext, call);
        }
    }

    /// <summary>The service as it is, but with a given last spot (company prices carry none).</summary>
    class WithLast : RealProxy
    {
        readonly IEvtaTroTraderService m_Service;
        readonly double m_Last;
        WithLast(IEvtaTroTraderService service, double last) : base(typeof(IEvtaTroTraderService)) { m_Service = service; m_Last = last; }
        public static IEvtaTroTraderService Of(IEvtaTroTraderService service, double last) => (IEvtaTroTraderService)new WithLast(service, last).GetTransparentProxy();

        /// <summary>
        /// Only GetPricesService is intercepted; every other call goes to the wrapped service
        /// through reflection with the same arguments.
        /// </summary>
        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            // The real prices service is fetched first so that its bid and ask can still be used.
            var prices = call.MethodName == "GetPricesService" ? m_Service.GetPricesService((string)call.Args[0]) : null;
            // GetLast returns the fixed spot, GetBid goes to the real service, and every other
            // member is answered with the real service's ask.
            var result = prices != null ? Answering.With<IPricesService>((name, a) => name == "GetLast" ? m_Last : name == "GetBid" ? prices.GetBid() : (object)prices.GetAsk())
                : call.MethodBase.Invoke(m_Service, call.Args);
            return new ReturnMessage(result, call.Args, call.ArgCount, call.LogicalCallContext, call);
        }
    }

    public class RiskManagerTests
    {
        /// <summary>
        /// The same clock and expiry as the option calculator tests' service; Expiry is both the
        /// end of the settings entry and the positions' expiry.
        /// </summary>
        static readonly DateTime Now = new DateTime(2026, 12, 22, 10, 0, 0);
        static readonly DateTime Expiry = new DateTime(2027, 1, 21);

        /// <summary>010's trader service over prices the test gives: EURUSD 1.0850/1.0852 (last 1.0851), 1MF settings (vol 7.8%, contract 100000), priced by 008.</summary>
        static IEvtaTroTraderService Service()
        {
            var calendar = new CFXCalendar(false, System.IO.Path.GetTempPath());
            ISymbolCollection symbols = new CSymbolCollection();
            symbols.ImportXML("<Symbols><Symbol><ID>1</ID><Symbol>EURUSD</Symbol><SymbolLongName>EUR/USD</SymbolLongName><FSMultiplier>1</FSMultiplier><DecimalPlaces>4</DecimalPlaces></Symbol></Symbols>");
            // Declared before it has a value so that Quote and the answer lambda see the instance
            // assigned once the remote exists.
            ICompanyPrices prices = null;
            IOptionQuote Quote(object[] a)
            {
                IOptionQuote q = new COptionQuote(ref prices, null);
                if (a[1] is string tenor) q.ExpirationTenor = tenor; else q.ExpirationDate = (DateTime)a[1];
                q.OptionType = (fxbOptionType)a[2];
                q.StrikePrice = (double)a[3];
                return q;
            }
            // The same answers as PricedService: fixed server time, user 1001, USD base currency,
            // and configuration values falling back to their default argument.
            Func<string, object[], object> answer = (name, a) =>
                name == "ServerDateTime" || name == "get_ServerTime" ? Now : name == "get_UserID" ? "1001" : name == "get_BaseCurrency" ? "USD"
                : name == "get_CompanyPrices" ? prices : name == "GetOptionQuote" ? Quote(a) : name == "get_Calendar" ? calendar
                : name == "GetAllSymbols" || name == "GetConfiguredSymbols" ? symbols : name == "LiquidityProviders" ? new System.Collections.Hashtable()
                : name == "GetConfigurationArrayList" ? new System.Collections.ArrayList((string)a[2] == "MarketPrices" ? new[] { "0" } : new string[0])
                : name.StartsWith("GetConfiguration") ? a[4] : (object)null;
            var remote = Answering.With<IFxBPricesRemote2>(answer);
            prices = new CCompanyPrices(ref remote);
            // A single enabled 1MF settings entry ending at Expiry, with a contract size of 100000
            // set on the settings model.
            prices.ImportXml("<CompanyPrices><Price Symbol=\"EURUSD\" Digits=\"4\" Bid=\"1.0850\" Offer=\"1.0852\" Mid=\"1.0851\"/><CompanySettings><SettingsModel Symbol=\"EURUSD\" SAMDataVContractSize=\"100000\">" +
                $"<PricesSettingsEntry ExpirationDate=\"{Expiry:s}\" EntryDate=\"{Now.Date:s}\" VolatilityPercent=\"0.078\" DOM_INTEREST=\"0.0532\" FOR_INTEREST=\"0.0388\" StrikeIncrement=\"0.0005\" " +
                "MinimumSpread=\"0.0004\" MinimumStrike=\"0.5\" MaximumStrike=\"1.6\" OptionExpirationHour=\"10\" SvtModel=\"0\" Enabled=\"1\"><PS Tenor=\"1MF\"/></PricesSettingsEntry></SettingsModel></CompanySettings></CompanyPrices>");
            // The bridge fake shares the answer function; no order builder or accounts manager is
            // passed, and the wrapper fixes the last spot at 1.0851, the quoted mid.
            return WithLast.Of(new EvtaTroTraderService(Answering.With<IBridgeTrader>(answer), ref remote, symbols, null, null, null, null), 1.0851);
        }

        [Fact]
        public void RiskTableGivesDeltaAndProfitLossOfAPositionAcrossTheScenarios()
        {
            var service = Service();
            var positions = new PositionsContainer();
            // Ten bought calls struck at 1.085 and filled at 0.01 on a contract of 100000, so the
            // cost is 0.01 x 10 x 100000 = 10000.
            positions.InitializeAllSimulated(new[] { new Position { OrderNumber = 1, Product = "EUR/USD", Symbol = "EURUSD", BuySell = "BUY", PosType = "CALL", Qty = 10,
                Strike = 1.085, Expiry = Expiry, FilledPrice = 0.01, ContractSize = 100000, OpeningExchRate = 1, SymbolPriceDecimalPlaces = 4 } });
            var scenarios = new ScenarioContainer();
            // The view model's side of the info provider: all symbols shown, one valued, both kinds of position, no margin, header date at the expiry.
            var info = Answering.With<IRiskManagerInfoProvider>((name, a) =>
                name == "get_Positions" ? positions : name == "get_Scenarios" ? (object)scenarios : name == "get_HeaderDate" ? Expiry
                : name == "get_SelectedHeaderSymbol" ? new SymbolData("EUR/USD", 1, "EURUSD") : name == "get_DoubleFormat" ? DoubleFormat.FourDecimalDigits
                : name == "get_IncludeActual" || name == "get_IncludeSimulated" || name == "get_IsAllSymbol" ? true
                : name == "GetCalculator" ? new NearByCalculator(service, "EURUSD", Expiry, 0, DoubleFormat.FourDecimalDigits, scenarios.InitialScenarioCount) : null);

            // As RiskManagerViewModel's FilterPositions, UpdateRiskTableTab and UpdateRiskTable do for the combined view.
            var facade = new RiskManagerCalculationsFacade(info, service, null);
            // Filtering comes before risk calculation; the table is then read from the scenarios'
            // Underlying and Total lists, index by index.
            facade.FilterAll();
            facade.CalculateRisk();
            // One row for each scenario underlying, and each row is filled from the total at the
            // same index.
            var table = new RiskTable(scenarios.Underlying.Count);
            for (var i = 0; i < table.Rows.Length; i++)
                RiskTableRowUpdater.UpdateRiskRow(table.Rows[i], scenarios.Underlying[i], scenarios.Total[i]);

            // 21 scenarios around the spot plus one tick either side of the strike, in ascending order.
            var rows = table.Rows;
            Assert.Equal(23, rows.Length);
            // With a 0.0001 tick, the underlyings next to the 1.085 strike are 1.0849 and 1.0851.
            Assert.Contains(rows, r => Math.Abs(r.Underlying - 1.0849) < 1e-9);
            Assert.Contains(rows, r => Math.Abs(r.Underlying - 1.0851) < 1e-9);
            for (var i = 0; i < rows.Length; i++)
            {
                var r = rows[i];
                // At the header date (the expiry) 10 calls bought at 0.01 pay out their intrinsic value on 10 x 100000.
                Assert.Equal(r.Underlying > 1.085 ? 10 : 0, r.Delta, 2);
                // For example, at 1.0860 the expected result is (0.001 - 0.01) x 1e6 = -9000, with
                // 1 allowed either way.
                Assert.InRange(r.ProfitLoss - (Math.Max(r.Underlying - 1.085, 0) - 0.01) * 1e6, -1, 1);
                // Premium is the profit and loss plus the 10000 paid for the position.
                Assert.Equal(r.ProfitLoss + 10000, r.Premium, 6);
                if (i > 0)
                {
                    Assert.True(r.Underlying > rows[i - 1].Underlying);
                    // IncPL is the change in profit and loss from the row before.
                    Assert.Equal(r.ProfitLoss - rows[i - 1].ProfitLoss, r.IncPL, 6);
                }
            }
        }

        [Fact]
        public void SimulatedRowIsPricedBeforeItsQuantityIsEntered()
        {
            // A grid row as OnTypeChanged leaves it before the quantity is typed: its offset becomes the filled price that the quantity then keeps.
            var row = new Position { OrderNumber = 1, Symbol = "EURUSD", BuySell = "Buy", PosType = "CALL", Strike = 1.085, Expiry = Expiry };
            var positions = new PositionsContainer();
            positions.InitializeAllSimulated(new[] { row });
            var info = Answering.With<IRiskManagerInfoProvider>((name, a) => name == "get_Positions" ? positions : null);
            // The index 0 is passed together with the row being priced.
            new RiskManagerCalculationsFacade(info, Service(), null).CalculateSimulatedPosition(0, row);
            // A positive offset shows the call got a price without any quantity.
            Assert.True(row.Offset > 0);
        }

        [Fact]
        public void ExecuteOrdersKeepTheSideAndTypeInEitherSpelling()
        {
            // Rows as positions carry them: "BUY"/"CALL" from the account, or the enum's name in either spelling from the grid.
            var positions = new PositionsContainer();
            positions.InitializeAllSimulated(new[]
            {
                new Position { OrderNumber = 1, Symbol = "EURUSD", BuySell = "BUY", PosType = "CALL", Qty = 5, Strike = 1.085, Expiry = DateTime.UtcNow.Date.AddDays(30) },
                new Position { OrderNumber = 3, Symbol = "EURUSD", BuySell = "Buy", PosType = "Put", Qty = 1, Strike = 1.08, Expiry = DateTime.UtcNow.Date.AddDays(30) },
                new Position { OrderNumber = 2, Symbol = "EURUSD", BuySell = "SELL", PosType = "CASH", Qty = 2 }
            });
            // The rows are cleared and added back one by one through AddSimulated; the orders
            // below come out in this list order.
            positions.ClearSimulated();
            foreach (var position in positions.AllSimulated) positions.AddSimulated(position);
            var info = Answering.With<IRiskManagerInfoProvider>((name, a) => name == "get_Positions" ? positions : null);

            // The view model's order placer as SetupOrderPlacer makes it (the class is internal to 014).
            var placerType = typeof(RiskManagerCalculationsFacade).Assembly.GetType("EvtaTro.Tools.RiskManager.View.ViewModel.RiskManagerOrderPlacer");
            var orders = ((OrderPlacer)Activator.CreateInstance(placerType, info, new MockOrderService())).CreateOrders();

            // "BUY" and "Buy" both give BuySell.Buy, and "CALL" and "Put" give the CALL and PUT
            // types.
            Assert.Equal(new[] { BuySell.Buy, BuySell.Buy, BuySell.Sell }, orders.Select(o => o.BuySell).ToArray());
            Assert.Equal(new[] { Types.CALL, Types.PUT, Types.CASH }, orders.Select(o => o.Type).ToArray());
            // The CASH row becomes a spot order.
            Assert.True(orders[2].IsSpotOrder);
        }

        [Fact]
        public void SavingDoesNotWipeASimulatedFileThatCouldNotBeRead()
        {
            // Two stored positions, the second with a quantity that does not parse.
            var path = System.IO.Path.GetTempFileName();
            // Eight quoted fields per line, each line ending in '\n'; the saved text is compared
            // exactly, so even zero padding such as "0010" has to survive.
            var stored = "\"0001\",\"EUR/USD\",\"1M\",\"BUY\",\"CALL\",\"1.0850\",\"0010\",\"0.0100\"\n" +
                         "\"0002\",\"EUR/USD\",\"1M\",\"SELL\",\"PUT\",\"1.0800\",\"10.5\",\"0.0100\"\n";
            System.IO.File.WriteAllText(path, stored);
            try
            {
                var manager = new SimulatedFileManager(path, new[] { new SymbolData("EUR/USD", 1, "EURUSD") });
                // What was read is written straight back, and the file must then match the stored
                // text exactly, the unreadable row included.
                manager.WritePositions(manager.ReadPositions());
                Assert.Equal(stored, System.IO.File.ReadAllText(path));
            }
            finally
            {
                // GetTempFileName creates the file, so it is deleted whatever the outcome.
                System.IO.File.Delete(path);
            }
        }
    }
}
