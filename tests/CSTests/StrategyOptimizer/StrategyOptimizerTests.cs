/*
 * Runs the strategy optimizer view model end to end over a trader service whose prices remote and
 * bridge are interface fakes that answer by member name, so the optimizer prices real option
 * quotes from settings loaded as XML. CreateService builds the fakes, loads the company prices and
 * wraps them in a view that patches the tenors and the last price. WithViewModel writes temporary
 * language and style files, builds and sets up the view model, runs one test body and then deletes
 * the files. Each test picks strategies, a target price, a date and a risk, presses OK, and checks
 * the optimize table, the analysis grids or the exit values against quotes priced directly.
 */
using System;
using System.IO;
using System.Linq;
using BridgeTraderInterfaces;
using EvtaTro.ProTrader.Model.Interfaces;
using EvtaTro.Tools.Common.Services.Common;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;
using EvtaTro.Tools.StrategyOptimizer.View.ViewModel;
using EvtaTro.Tools.StrategyOptimizer.View.ViewModel.Helpers;
using FxBPrices;
using FxBPricesInterfaces;
using Xunit;
using Fake = CSTests.OptionCalculator.Fake;

namespace CSTests.StrategyOptimizer
{
    public class StrategyOptimizerTests
    {
        /// <summary>
        /// Today at 10:00, the same hour as the entries' OptionExpirationHour; the fakes return it
        /// as the server time and every target date is counted from it, so targets and quotes share
        /// one clock.
        /// </summary>
        static readonly DateTime Now = DateTime.Today.AddHours(10);
        const string Symbol = "EURUSD";

        /// <summary>
        /// 010's trader service over a prices remote whose quotes 008 prices from the test's settings: EURUSD 1.0850/1.0852,
        /// tenors 1MF and 3M (ATM vol 8%, rates 5.32%/3.88%, strike increment 0.0005), contract size 100000, margin 5%.
        /// </summary>
        static IEvtaTroTraderService CreateService()
        {
            var calendar = new CFXCalendar(false, Path.GetTempPath());
            ISymbolCollection symbols = new CSymbolCollection();
            symbols.ImportXML("<Symbols><Symbol><ID>1</ID><Symbol>EURUSD</Symbol><SymbolLongName>EUR/USD</SymbolLongName><FSMultiplier>1</FSMultiplier><DecimalPlaces>4</DecimalPlaces></Symbol></Symbols>");
            // Both start as null and are captured by Quote and answer; they are assigned further
            // down, and the fakes read them only when called, so later calls see the loaded prices
            // and the patched view.
            ICompanyPrices prices = null, view = null;
            object Quote(string name, object[] a)
            {
                // A range request carries the expiry in argument 1, either a tenor string or a
                // date, and the option type in argument 2; a single quote also carries the strike
                // in argument 3.
                if (name == "GetOptionQuoteRange")
                {
                    // Built on the captured prices by reference, so the range reads whatever
                    // prices holds when it is priced, not the null it held when Quote was
                    // declared.
                    IOptionQuoteRange r = new COptionQuoteRange(ref prices, null);
                    if (a[1] is string t) r.ExpirationTenor = t; else r.ExpirationDate = (DateTime)a[1];
                    r.OptionType = (fxbOptionType)a[2];
                    return r;
                }
                IOptionQuote q = new COptionQuote(ref prices, null);
                if (a[1] is string tenor) q.ExpirationTenor = tenor; else q.ExpirationDate = (DateTime)a[1];
                q.OptionType = (fxbOptionType)a[2];
                q.StrikePrice = (double)a[3];
                return q;
            }
            // One answer serves both the prices remote and the bridge. Generic GetConfiguration
            // calls return their argument 4, which is the default value passed in; two list
            // settings get fixed contents; every other name returns null.
            Func<string, object[], object> answer = (name, a) =>
                name == "ServerDateTime" || name == "get_ServerTime" ? Now : name == "get_UserID" ? "1001" : name == "get_BaseCurrency" ? "USD"
                : name == "get_CompanyPrices" ? view : name == "GetOptionQuote" || name == "GetOptionQuoteRange" ? Quote(name, a)
                : name == "get_Calendar" ? calendar : name == "GetAllSymbols" || name == "GetConfiguredSymbols" ? symbols
                : name == "LiquidityProviders" ? new System.Collections.Hashtable()
                : name == "GetConfigurationArrayList" ? new System.Collections.ArrayList((string)a[2] == "MarketPrices" ? new[] { "0" }
                    : (string)a[2] == "sharedsettingsforcompanyprices" ? Enumerable.Repeat("1", 12).ToArray() : new string[0])
                : name.StartsWith("GetConfiguration") ? a[4] : (object)null;
            var remote = Fake.Of<IFxBPricesRemote2>(answer);
            // The remote is passed by reference and also handed to the service further down, so
            // the prices and the service share the same fake.
            prices = new CCompanyPrices(ref remote);
            // The service sees these prices with two gaps of 008 bridged: the configured tenors keep the settings'
            // own names (008 renames them "1.Data", "2.Data"..., which no settings lookup resolves), and the last price is
            // the mid (the prices XML has no last price).
            var spot = Fake.Of<IPrices>((name, a) => name == "get_PriceData" && (PriceValueTypes)a[0] == PriceValueTypes.Last
                ? prices.Prices.get_PriceData(PriceValueTypes.Mid) : Call(prices.Prices, name, a));
            // The view replaces two getters and forwards every other member to the real prices
            // through Call, so code that holds the view still reads the imported data.
            view = Fake.Of<ICompanyPrices>((name, a) => name == "get_ConfiguredTenors" ? prices.Settings : name == "get_Prices" ? spot : Call(prices, name, a));
            // Builds one settings entry expiring the given number of days from today, with the
            // same volatility, rates and strike limits each time; 30 days is used for 1MF and 91
            // for 3M.
            string Entry(int days, string tenor) =>
                $"<PricesSettingsEntry ExpirationDate=\"{DateTime.Today.AddDays(days):s}\" EntryDate=\"{DateTime.Today:s}\" VolatilityPercent=\"0.08\" DOM_INTEREST=\"0.0532\" " +
                "FOR_INTEREST=\"0.0388\" AT_THE_MONEY=\"0.08\" StrikeIncrement=\"0.0005\" MinimumSpread=\"0.0004\" MinimumStrike=\"0.5\" MaximumStrike=\"1.6\" " +
                $"OptionExpirationHour=\"10\" SvtModel=\"0\" Enabled=\"1\"><PS Tenor=\"{tenor}\"/></PricesSettingsEntry>";
            prices.ImportXml("<CompanyPrices><Price Symbol=\"EURUSD\" Digits=\"4\" Bid=\"1.0850\" Offer=\"1.0852\" Mid=\"1.0851\"/><CompanySettings>" +
                "<SettingsModel Symbol=\"EURUSD\" SAMDataVContractSize=\"100000\" SAMDataVMarginPercent=\"5\">" + Entry(30, "1MF") + Entry(91, "3M") +
                "</SettingsModel></CompanySettings></CompanyPrices>");
            // The bridge fake shares answer with the remote. The formats fake returns 4 strike
            // decimal places for every request and null for every other member.
            return new EvtaTroTraderService(Fake.Of<IBridgeTrader>(answer), ref remote, symbols, null, null, null,
                Fake.Of<IFinancialDataFormats>((name, a) => name == "GetStrikeDecimalPlaces" ? (object)4 : null));
        }

        /// <summary>
        /// Picks the first public method of T whose name and parameter count match the call, then
        /// invokes it on the target. Property getters are listed as get_ methods, which is how a
        /// name such as get_PriceData reaches the property. When overloads have the same parameter
        /// count, whichever one reflection lists first is used.
        /// </summary>
        static object Call<T>(T target, string name, object[] a) =>
            typeof(T).GetMethods().First(m => m.Name == name && m.GetParameters().Length == a.Length).Invoke(target, a);

        /// <summary>Runs the test on a strategy optimizer set up over the service, in English and with no saved styles.</summary>
        static void WithViewModel(IEvtaTroTraderService service, Action<StrategyOptimizerViewModel> test)
        {
            // Temporary files let the language and style services read real paths; the finally
            // block deletes them even when an assertion inside the test fails.
            var config = Path.GetTempFileName();
            var styles = Path.GetTempFileName();
            File.WriteAllText(config, "<PTConfiguration><language>en-US</language></PTConfiguration>");
            File.WriteAllText(styles, "<PTWorkspace><styles/></PTWorkspace>");
            try
            {
                var model = new StrategyOptimizerViewModel(service, new LanguageService(new DirectFilePathProvider(config)), new StyleService(styles));
                // Setup runs before the test body, which reads AvailableStrategies and Prices
                // straight away.
                model.Setup();
                test(model);
            }
            finally
            {
                File.Delete(config);
                File.Delete(styles);
            }
        }

        [Fact]
        public void BestStrategiesForATargetComeInRateOfReturnOrderWithinTheRisk()
        {
            WithViewModel(CreateService(), model =>
            {
                // Two call strategies and one put strategy compete for the same upward target.
                model.SelectedAvailableStrategy = model.AvailableStrategies
                    .Where(s => s.StrategyType == StrategyType.LongCall || s.StrategyType == StrategyType.LongCallSpread || s.StrategyType == StrategyType.LongPut).ToArray();
                model.AddSelectedStrategy();
                // Target 1.0951 (the top of the ladder around the last 1.0851) in 20 days, risk 2000 USD.
                model.OnPriceSelected(model.Prices[40]);
                model.OnDateSelected(Now.AddDays(20));
                model.OnRiskSelected(new RiskData(-1, 2000, DoubleFormat.Currency, true));

                // The table is read back from TableOptimize only after OK is pressed.
                model.OnOkayClick();

                var rows = model.TableOptimize.Rows;
                // Exactly ten rows are expected across the three selected strategies.
                Assert.Equal(10, rows.Length);
                Assert.Equal(rows.Select(r => r.RoR).OrderByDescending(r => r), rows.Select(r => r.RoR));
                Assert.All(rows, r => Assert.InRange(r.RiskCurrency, 1, 2000));
                // Each row is sized to the largest quantity within the risk. For example, 1950 at
                // quantity 3 is 650 per unit, and 4 units would be 2600, which is above 2000.
                Assert.All(rows, r => Assert.True(r.RiskCurrency / r.Quantity * (r.Quantity + 1) > 2000));
                // With the target above the last price, a put cannot head the rate-of-return
                // order.
                Assert.NotEqual(StrategyType.LongPut, rows[0].Strategy);

                // Execute: the legs' orders carry the tenor codes, not the month names the grid shows for "MF" tenors.
                var orders = new OrderFactory(rows[0], Symbol, model.DoubleFormat).CreateFor(rows[0].Strategy);
                // Each order is checked against the two configured tenor codes.
                Assert.All(orders, o => Assert.Contains(o.Tenor, new[] { "1MF", "3M" }));
                Assert.All(orders, o => Assert.Equal(rows[0].Quantity, o.Quantity));
            });
        }

        [Fact]
        public void TheAnalysisGridsOfASizedRowAreForOneUnit()
        {
            WithViewModel(CreateService(), model =>
            {
                model.SelectedAvailableStrategy = model.AvailableStrategies.Where(s => s.StrategyType == StrategyType.LongCall).ToArray();
                model.AddSelectedStrategy();
                model.OnPriceSelected(model.Prices[40]);
                model.OnDateSelected(Now.AddDays(20));
                // A 10000 risk leaves room for more than one unit, which the test asserts before
                // comparing per-unit values.
                model.OnRiskSelected(new RiskData(-1, 10000, DoubleFormat.Currency, true));

                model.OnOkayClick();

                var row = model.TableOptimize.Rows[0];
                Assert.True(row.Quantity > 1);
                // The grid is captured as first shown, before any change of analysis type, and is
                // compared below as the rate-of-return grid.
                var ror = model.TableAnalysis.Rows;
                model.OnAnalysisTypeChanged(AnalysisType.Premium);
                var value = model.TableAnalysis.Rows;
                model.OnAnalysisTypeChanged(AnalysisType.PL);
                var pl = model.TableAnalysis.Rows;
                double[] Values(AnalysisTableRow r) => new[] { r.Value1, r.Value2, r.Value3, r.Value4, r.Value5, r.Value6, r.Value7, r.Value8, r.Value9 };
                // One unit's value less one unit's entry, over one unit's risk.
                for (var i = 0; i < pl.Length; i++)
                    for (var j = 0; j < AnalysisTable.NUM_VALUE_COLUMNS; j++)
                    {
                        // Profit and loss per cell equals the premium value less the row's entry
                        // divided by its quantity, to 6 places; if the grids were scaled by
                        // quantity, this would fail for any quantity above 1.
                        Assert.Equal(Values(value[i])[j] - row.EntryCurrency / row.Quantity, Values(pl[i])[j], 6);
                        // Rate of return per cell equals that profit and loss over the per-unit
                        // risk, to 9 places.
                        Assert.Equal(Values(pl[i])[j] / (row.RiskCurrency / row.Quantity), Values(ror[i])[j], 9);
                    }
            });
        }

        [Fact]
        public void AFarTargetValuesEachSpreadAtItsOwnStrikes()
        {
            // The service is kept so the test can price the closing quotes itself with the same
            // prices.
            var service = CreateService();
            WithViewModel(service, model =>
            {
                model.SelectedAvailableStrategy = model.AvailableStrategies.Where(s => s.StrategyType == StrategyType.ShortPutSpread).ToArray();
                model.AddSelectedStrategy();
                // Target 1.0751, the bottom of the ladder: the highest strikes around the last price lie above the target's strikes.
                model.OnPriceSelected(model.Prices[0]);
                model.OnDateSelected(Now.AddDays(20));
                model.OnRiskSelected(new RiskData(-1, 10000, DoubleFormat.Currency, true));

                model.OnOkayClick();

                // Prices one put at the given tenor and strike as if the underlying sat at the
                // target and the date were 20 days on, then reads the requested side.
                double Close(string tenor, double strike, PriceValueTypes side)
                {
                    var quote = (COptionQuote)service.GetOptionQuote(Symbol, tenor, fxbOptionType.fxbPut, strike);
                    quote.OverrideUnderlyingValue = model.Prices[0].Value;
                    quote.OverrideDateOfOption = Now.AddDays(20);
                    return ((IOptionQuote)quote).PriceData(side);
                }
                // Exit closes the spread at the target: the bought (lower) put sold at its bid, the sold one bought back at its ask.
                Assert.NotEmpty(model.TableOptimize.Rows);
                // Each row's exit must match its own strikes: Strike.PlusValue in leg 1's tenor at
                // the bid, less Strike.MinusValue in leg 2's tenor at the ask, to 9 places.
                Assert.All(model.TableOptimize.Rows, r => Assert.Equal(
                    Close(r.Leg1Tenor, r.Strike.PlusValue, PriceValueTypes.Bid) - Close(r.Leg2Tenor, r.Strike.MinusValue, PriceValueTypes.Ask), r.Exit, 9));
            });
        }
    }
}
