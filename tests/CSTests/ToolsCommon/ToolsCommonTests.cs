/*
 * Unit tests for tools common helpers and services. Most run against a mock offline service with
 * no bridge and strike formats fixed at 3 decimals. The style and language services read temporary
 * files that each test writes and then deletes in a finally block. The last test drives order
 * execution through a view model whose order placer and service are answering fakes, and it stands
 * up the application's static message box only for the length of the call.
 */
using System;
using System.IO;
using BridgeTraderInterfaces;
using EvtaTro.ProTrader.Model.Interfaces;
using EvtaTro.Tools.Common.Calculations;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Interfaces;
using EvtaTro.Tools.Common.Services.Common;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.ViewModel;
using FxBPricesInterfaces;
using Models.Application;
using Xunit;

namespace CSTests.ToolsCommon
{
    public class ToolsCommonTests
    {
        /// <summary>010's offline service (last 1.4982, strike increment 0.005) with no bridge and fixed strike digits.</summary>
        class OfflineService : EvtaTroTraderMockService, IEvtaTroTraderService
        {
            /// <summary>
            /// The class lists IEvtaTroTraderService again, so by C# interface mapping, calls made
            /// through the interface reach these new members rather than the base ones.
            /// </summary>
            public new IBridgeTrader BridgeTrader => null;
            public new IFinancialDataFormats FinancialDataFormats { get; } = new Formats();
        }

        /// <summary>
        /// Returns an N-format string with the given places, and fixes the strike format at N3 and
        /// 3 decimal places whatever the symbol, expiry or tenor.
        /// </summary>
        class Formats : IFinancialDataFormats
        {
            public string GetDecimalFormatString(int decimalPlaces) => "N" + decimalPlaces;
            public string GetStrikeFormatString(int decimalPlaces) => "N" + decimalPlaces;
            public string GetStrikeFormatString(string symbol, DateTime expiry) => "N3";
            public string GetStrikeFormatString(string symbol, IOptionQuoteRange quoteRange) => "N3";
            public int GetStrikeDecimalPlaces(string symbol, DateTime expiry) => 3;
            public int GetStrikeDecimalPlaces(string symbol, string tenor) => 3;
        }

        [Fact]
        public void OptionQuoteHelperGivesDeviationRadiusAndAtmStrike()
        {
            // 0.05 is 0.10 scaled by √(63/252), which is 0.5.
            Assert.Equal(0.05, OptionQuoteHelper.GetStandardDeviation(0.10, 63), 10);

            double center = 0;
            // The center is returned through the ref argument, and the radius is checked against
            // that center.
            var radius = OptionQuoteHelper.GetPricingRadius(1.5, 0.10, 0.02, 0.01, 252, ref center);
            Assert.Equal(1.5 * Math.Exp(0.005), center, 10);
            Assert.Equal(center * (Math.Exp(0.4) - 1), radius, 10);

            // The last price 1.4982 divided by the increment 0.005 is 299.64, which rounds to 300
            // steps, so the strike is 1.5.
            var strike = OptionQuoteHelper.GetATMStrike("EC", new OfflineService(), out var last, out var increment);
            Assert.Equal(1.4982, last);
            Assert.Equal(0.005, increment);
            Assert.Equal(1.5, strike, 10);
        }

        [Fact]
        public void StrikeCalculatorBuildsTheGridAndSnapsToIt()
        {
            var calculator = new StrikeCalculator(new OfflineService(), "EC", "1MF");

            var calls = calculator.CalculateStandardStrikes(Types.CALL);
            // Sixty call strikes with the ATM strike at index 19: 1.5 less 19 × 0.005 gives 1.405
            // at index 0. Puts place the same ATM strike at index 39.
            Assert.Equal(60, calls.Length);
            Assert.Equal(1.405, calls[0], 10);
            Assert.Equal(1.5, calls[19], 10);
            Assert.Equal(1.5, calculator.CalculateStandardStrikes(Types.PUT)[39], 10);

            // 1.4321 snaps to the grid point 1.43; 1.2, below the grid, comes back as the lowest
            // strike 1.405; 0 comes back as the ATM strike 1.5.
            Assert.Equal(1.43, calculator.NearestValidStrike(0, 1.4321, 1, Types.CALL), 10);
            Assert.Equal(1.405, calculator.NearestValidStrike(0, 1.2, 1, Types.CALL), 10);
            Assert.Equal(1.5, calculator.NearestValidStrike(0, 0, 1, Types.CALL), 10);
        }

        [Fact]
        public void CustomExpiryIsOffWithoutTheProductSetting()
        {
            Assert.False(new ExpiryCalculator(new OfflineService(), "EC").IsCustomExpiryEnabled(0, 1000));
        }

        [Fact]
        public void ADecoratorPassesTheOrdersOnToTheServiceItWraps()
        {
            var service = new OfflineService();
            object sent = null;
            // The handler records the sender, which the assertion expects to be the orders array
            // itself.
            service.Execute += (sender, e) => sent = sender;
            var orders = new[] { new Order { Symbol = "EC", BuySell = BuySell.Buy, Type = Types.CALL, Quantity = 1, Strike = 1.5 } };

            // Orders go through the cached decorator and must reach the wrapped service unchanged.
            new EvtaTroTraderCachedService(service).ExecuteOrders(orders);

            Assert.Same(orders, sent);
        }

        [Fact]
        public void StyleServiceReadsAndWritesBackASection()
        {
            var path = Path.GetTempFileName();
            // A colour stored as separate ARGB parts plus a font size, under the tools.common
            // section.
            File.WriteAllText(path, "<PTWorkspace><styles><tools.common><chartColor1><A>255</A><R>10</R><G>20</G><B>30</B><name>ff0a141e</name><isNamedColor>false</isNamedColor></chartColor1>" +
                                    "<maxFontSizeInPoints>10</maxFontSizeInPoints></tools.common></styles></PTWorkspace>");
            try
            {
                var style = new StyleService(path).CreateStyle<ToolsCommonStyle>();
                Assert.Equal(10F, style.maxFontSizeInPoints);
                Assert.Equal(20, style.chartColor1.G);

                style.maxFontSizeInPoints = 12F;
                // Saving and then reading through fresh instances means the checked values come
                // from the file, not from a cached style; B = 30 shows that untouched fields
                // survive the write.
                new StyleService(path).SaveStyle(style);
                var saved = new StyleService(path).CreateStyle<ToolsCommonStyle>();
                Assert.Equal(12F, saved.maxFontSizeInPoints);
                Assert.Equal(30, saved.chartColor1.B);
            }
            finally
            {
                File.Delete(path);
            }
        }

        [Fact]
        public void LanguageServiceFormatsAndParsesInTheConfiguredCulture()
        {
            var path = Path.GetTempFileName();
            File.WriteAllText(path, "<PTConfiguration><language>de-DE</language></PTConfiguration>");
            try
            {
                var language = new LanguageService(new DirectFilePathProvider(path));
                Assert.Equal("de-DE", language.CurrentCulture.Name);
                // de-DE dates are day.month.year, so 5 March formats as 05.03.2024 and parses
                // back.
                Assert.Equal("05.03.2024", language.FormatDate(new DateTime(2024, 3, 5), "d"));
                Assert.Equal(new DateTime(2024, 3, 5), language.ParseDateTime("05.03.2024"));
            }
            finally
            {
                File.Delete(path);
            }
        }

        /// <summary>A screen whose order placer gives the orders the test hands it.</summary>
        class OrderingViewModel : ViewModelBase
        {
            readonly Order[] m_Orders;
            /// <summary>
            /// The language service fake answers null for every member.
            /// </summary>
            public OrderingViewModel(IEvtaTroTraderService service, Order[] orders) : base(service, RiskManager.Answering.With<ILanguageService>((name, a) => null)) { m_Orders = orders; }
            protected override IOrderPlacer GetOrderPlacer() => RiskManager.Answering.With<IOrderPlacer>((name, a) => name == "CreateOrders" ? m_Orders : null);
        }

        [Fact]
        public void OrdersAreNotSentWhenAPriceCannotBeRead()
        {
            // A spot buy whose ask cannot be read from the company prices.
            var sent = false;
            // Any price read throws, and the sent flag records whether ExecuteOrders was reached.
            var service = RiskManager.Answering.With<IEvtaTroTraderService>((name, a) =>
            {
                if (name == "get_PriceData") throw new InvalidOperationException("No quote");
                if (name == "ExecuteOrders") sent = true;
                return null;
            });
            var model = new OrderingViewModel(service, new[] { new Order { BuySell = BuySell.Buy, Symbol = "EURUSD", Quantity = 1, IsSpotOrder = true } });
            string shown = null;
            model.ShowMessage += (s, e) => shown = e.Message;
            // The failed read is logged through the application's message box, which only the program creates.
            var msgBox = typeof(ApplicationModel).GetField("msgBox", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static);
            ApplicationModel.CreateMsgBox(false);
            try
            {
                model.ExecuteOrders();
            }
            finally
            {
                // Setting it back to null keeps the created message box from reaching other tests.
                msgBox.SetValue(null, null);
            }

            // The order must not be sent, and the exception's message must be shown to the user.
            Assert.False(sent);
            Assert.Equal("No quote", shown);
        }
    }
}
