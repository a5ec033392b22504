/*
 * Checks the volatility pricing calculator over an offline service whose settings, quotes and
 * prices remote are all defined here, with the remote's collaborators built as RealProxy fakes.
 * Calculate produces the current premium table, an identical modified table and five model items.
 * The test then gives the model items new volatilities, fits the settings with CalculateModel and
 * reprices with CalculatePremiums, in that order, passing each step's output to the next. It
 * checks the smile, put-call parity and that the fitted premiums reproduce the five chosen
 * volatilities.
 */
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using BridgeTraderInterfaces;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.FxPricesSettings;
using EvtaTro.Tools.VolatilityPricingModel.Model.Calculations;
using FxBPrices;
using FxBPricesInterfaces;
using Xunit;

namespace CSTests.VolatilityPricing
{
    public class VolatilityPricingTests
    {
        /// <summary>The settings the test gives: 3 months, ATM 10%, a smile, strike increment 0.005.</summary>
        class GivenSettings : IPricesSettingsService
        {
            public DateTime GetExpirationDate() => Expiry;
            public double GetDomesticInterest() => 0.02;
            public double GetForeignInterest() => 0.01;
            public double GetCrux() => 1;
            public double GetAtTheMoney() => 0.10;
            public double GetSlopeLower() => 0.2;
            public double GetSlopeUpper() => 0.1;
            public double GetCurveLower() => 2;
            public double GetCurveUpper() => 1;
            public double GetStrikeIncrement() => 0.005;
            public double GetMinimumSpread() => 0.0004;
            /// <summary>
            /// Minutes to expiry divided by 1440, rounded to 4 places; for example, 91 days and 12
            /// hours gives 91.5.
            /// </summary>
            public double GetDaysToExpire(DateTime serverTime) => Math.Round(Expiry.Subtract(serverTime).TotalMinutes / 1440, 4);
        }

        // 13 weeks on, moved off a weekend: 008 prices no option that expires on one.
        static readonly DateTime Expiry = Weekday(DateTime.UtcNow.Date.AddDays(91));
        /// <summary>
        /// Saturday moves on 2 days and Sunday 1 day, both landing on the Monday.
        /// </summary>
        static DateTime Weekday(DateTime d) => d.AddDays(d.DayOfWeek == DayOfWeek.Saturday ? 2 : d.DayOfWeek == DayOfWeek.Sunday ? 1 : 0);

        /// <summary>010's offline service, with the given settings and quotes built by 008 on the calculator's own prices, as the live service does.</summary>
        class OfflineService : EvtaTroTraderMockService, IEvtaTroTraderService
        {
            /// <summary>
            /// One remote is created per service instance and returned on every request.
            /// </summary>
            readonly IFxBPricesRemote2 m_Remote = CreateRemote();
            public new IFxBPricesRemote2 GetPricesRemote() => m_Remote;
            public new IPricesSettingsService GetPricesSettingsService(string symbol, string tenor) => new GivenSettings();
            /// <summary>
            /// Builds the quote on the given prices object with the requested expiry, type and
            /// strike, without calling any server.
            /// </summary>
            public new IOptionQuote GetOptionQuote(ref ICompanyPrices cpObj, DateTime expiry, fxbOptionType optType, double strike)
            {
                IOptionQuote oq = new COptionQuote(ref cpObj, null);
                oq.OptionType = optType;
                oq.ExpirationDate = expiry;
                oq.StrikePrice = strike;
                return oq;
            }
        }

        /// <summary>An interface answered by a function of the member name and arguments (events, unnamed members: null).</summary>
        class Fake<T> : RealProxy
        {
            readonly Func<string, object[], object> m_Answer;
            Fake(Func<string, object[], object> answer) : base(typeof(T)) => m_Answer = answer;
            public static T Of(Func<string, object[], object> answer) => (T)new Fake<T>(answer).GetTransparentProxy();
            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                return new ReturnMessage(m_Answer(call.MethodName, call.Args), null, 0, call.LogicalCallContext, call);
            }
        }

        /// <summary>
        /// The prices remote: a calendar, the symbol, and a signed-in link whose configuration gives every
        /// setting its default.
        /// </summary>
        static IFxBPricesRemote2 CreateRemote()
        {
            ISymbolCollection symbols = new CSymbolCollection();
            symbols.ImportXML("<Symbols><Symbol><ID>1</ID><Symbol>EURUSD</Symbol><SymbolLongName>EUR/USD</SymbolLongName><FSMultiplier>1</FSMultiplier></Symbol></Symbols>");
            IFXCalendar calendar = new CFXCalendar(false, Path.GetTempPath());
            // Configuration reads return their argument 4, the default passed in, and list reads
            // return an empty list.
            var configuration = Fake<IConfiguration>.Of((name, args) => name == "GetConfigurationArrayList" ? new ArrayList() : args[4]);
            // Every spread member answers 0.0.
            var spreads = Fake<ISpreads>.Of((name, args) => 0.0);
            var client = Fake<IBTRemotingClient>.Of((name, args) => name == "Configuration" ? configuration : name == "get_Spreads" ? spreads : name == "LiquidityProviders" ? new Hashtable() : (object)null);
            var link = Fake<IBridgeTrader>.Of((name, args) => name == "get_UserID" ? "1" : name == "get_RemotingClient" ? client : (object)null);
            return Fake<IFxBPricesRemote2>.Of((name, args) => name == "get_Calendar" ? calendar : name == "GetAllSymbols" ? symbols : name == "get_BridgeTraderLink" ? link : name == "get_ServerTime" ? DateTime.UtcNow : (object)null);
        }

        [Fact]
        public void PremiumTableAndModelFitReproduceTheFivePoints()
        {
            var calculator = new VolatilityPricingCalculator(new OfflineService());
            var output = calculator.Calculate(new VolatilityPricingCalculatorInput { Symbol = "EURUSD", Tenor = "3M", Underlying = 1.1, Bid = 1.0999, Ask = 1.1001 });

            // 80 strikes around the underlying, priced at the given smile; put-call parity holds on every row.
            var rows = output.CurrentPremiumTable.Rows;
            // Eighty strikes with the underlying 1.1 at index 39, spaced by the strike increment.
            Assert.Equal(80, rows.Length);
            Assert.Equal(1.1, rows[39].Strike, 10);
            Assert.Equal(0.005, rows[40].Strike - rows[39].Strike, 10);
            Assert.Equal(0.10, rows[39].Volatility, 4);
            // Row 79 lies 40 steps above row 39: 1.1 + 40 × 0.005 = 1.3, so m ≈ 0.1818.
            double t = output.DaysToExpire / 365, m = 1.3 / 1.1 - 1;
            // The upper-wing volatility is 0.10 + 0.1 × 0.1818 + 1 × 0.0331 ≈ 0.1512, using the
            // upper slope and upper curve.
            Assert.Equal(0.10 + 0.1 * m + 1 * m * m, rows[79].Volatility, 4);
            foreach (var r in rows.Where(r => r.Strike > 0))
            {
                Assert.True(r.CallsBid < r.CallsAsk);
                // Call mid less put mid must equal 1.1·e^(−0.01t) − K·e^(−0.02t), within 0.0005,
                // on every row with a positive strike.
                Assert.Equal(1.1 * Math.Exp(-0.01 * t) - r.Strike * Math.Exp(-0.02 * t), r.CallsMid - r.PutsMid, 0.0005);
            }
            // Before any change, the modified table matches the current one, so every change is
            // zero.
            Assert.All(output.ModifiedPremiumTable.Rows, r => Assert.Equal(0, r.VolatilityChange, 10));

            // The five model points as the view model holds them, given new volatilities, then the fit and the new premiums.
            var items = output.ModelItems;
            double[] targets = { 0.14, 0.115, 0.10, 0.11, 0.13 };
            // The new volatilities are written into the same items that both later calls receive.
            for (int i = 0; i < 5; i++) items[i].ModelValue = targets[i];
            // The fit takes the modified settings from Calculate, and its result feeds the
            // repricing.
            var fit = calculator.CalculateModel(new VolatilityPricingCalculatorInput { ModifiedSettings = output.ModifiedSettings, ModelItems = items, Underlying = 1.1 });
            var priced = calculator.CalculatePremiums(new VolatilityPricingCalculatorInput
            {
                Symbol = "EURUSD", Tenor = "3M", Underlying = 1.1, CurrentSettings = output.CurrentSettings, ModifiedSettings = fit.ModifiedSettings,
                ModelItems = items, MinimumSpread = output.MinimumSpread
            });
            for (int i = 0; i < 5; i++)
            {
                // Each model point must come back at its target volatility, and the modified
                // table's change at that point's strike must equal the target less the original
                // volatility.
                Assert.Equal(targets[i], priced.ModelItems[i].Volatility, 4);
                Assert.Equal(targets[i] - rows[items[i].SelectedStrikeIndex].Volatility, priced.ModifiedPremiumTable.Rows[items[i].SelectedStrikeIndex].VolatilityChange, 4);
            }
        }
    }
}
