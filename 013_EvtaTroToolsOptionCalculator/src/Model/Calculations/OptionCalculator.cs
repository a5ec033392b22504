/*
 * Prices an FX option for a symbol and either a tenor or an expiry date through the trader
 * service, then builds a grid of theoretical premiums for display. Calculate reads the live
 * quote's price, bid, ask, Greeks, volatility and both interest rates; CalculateTableAndGraphData
 * then re-prices the option at 17 underlying levels and 5 dates from now to expiry. The arrays
 * feed a table with one row per level and a chart with one series per date, and a missing or
 * failing quote yields a null output.
 */
using System;
using System.Linq;
using FxBPricesInterfaces;

using EvtaTro.Tools.Common;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.FxPricesSettings;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.OptionCalculator.Model.Calculations.Data;

namespace EvtaTro.Tools.OptionCalculator.Model.Calculations
{
    public interface IOptionCalculator
    {
        OptionCalculatorOutput Calculate(OptionCalculatorInput input);
    }

    /// <summary>
    /// DecimalPlaces sets how the grid's centre rate and step are rounded; Last feeds the
    /// pricing-radius helper.
    /// </summary>
    public class OptionCalculatorInput
    {
        public string Symbol { get; set; }
        public string Tenor { get; set; }
        public DateTime Expiry { get; set; }
        public Types Type { get; set; }
        public double Strike { get; set; }
        public double Last { get; set; }
        public int DecimalPlaces { get; set; }
    }

    /// <summary>
    /// Scalar fields stay at their defaults when the quote's flat ATM volatility is not positive,
    /// while TableData and ChartData are still filled.
    /// </summary>
    public class OptionCalculatorOutput
    {
        public double Underlying { get; set; }
        public double Volatility { get; set; }
        public double DaysToExpire { get; set; }
        public double Premium { get; set; }
        public double Ask { get; set; }
        public double Bid { get; set; }
        public double Delta { get; set; }
        public double Gamma { get; set; }
        public double Theta { get; set; }
        public double Vega { get; set; }

        public OptionCalculatorTable TableData { get; set; }
        public OptionCalculatorChart ChartData { get; set; }

    }

    public class OptionCalculator : IOptionCalculator
    {
        private IEvtaTroTraderService m_EvtaTroTraderService;

        /// <summary>
        /// Leaves the service null, so Calculate on such an instance always throws.
        /// </summary>
        public OptionCalculator() : this(null)
        {
        }

        public OptionCalculator(
            IEvtaTroTraderService evtaTroTraderService)
        {
            m_EvtaTroTraderService = evtaTroTraderService;
        }

        public OptionCalculatorOutput Calculate(OptionCalculatorInput input)
        {
            if (m_EvtaTroTraderService == null)
            {
                throw new NullReferenceException(@"EvtaTroTraderService variable not initialized.");
            }

            var result = new OptionCalculatorOutput();

            IPricesSettingsService settings = null;

            // Taken once, so every quote lookup and the start of the date grid share one server
            // time.
            var serverDateTime = m_EvtaTroTraderService.GetServerTime();

            IOptionQuote quote = null;
            // Settings and quote are looked up by tenor when one is given, otherwise by the
            // explicit expiry date.
            if (!string.IsNullOrEmpty(input.Tenor))
            {
                settings = m_EvtaTroTraderService.GetPricesSettingsService(
                    input.Symbol, input.Tenor);
                quote = OptionQuoteHelper.GetQuote(
                    input.Strike, input.Type, input.Symbol, input.Tenor,
                    m_EvtaTroTraderService, serverDateTime);
            }
            else
            {
                settings = m_EvtaTroTraderService.GetPricesSettingsService(
                    input.Symbol, input.Expiry);
                quote = OptionQuoteHelper.GetQuote(
                    input.Strike, input.Type, input.Symbol, input.Expiry,
                    m_EvtaTroTraderService, serverDateTime);
            }

            double vol = 0, domesticInterest = 0, foreignInterest = 0;
            if (quote == null)
            {
                return null;
            }

            OptionCalculatorTable tableData;
            OptionCalculatorChart chartData;
            try
            {
                double underlyingValue = quote.UnderlyingValue(PriceValueTypes.SellPrice);
                vol = quote.OptionCalcData(OptionCalcValueTypes.FlatVolATM);
                // A non-positive volatility skips the scalar fields and rates, leaving them 0, but
                // the grid below is still built with vol 0 and zero rates.
                if (vol > 0)
                {
                    result.DaysToExpire = quote.DaysToExpire;
                    result.Underlying = underlyingValue;
                    result.Volatility = vol;

                    double premiumSideData =
                        quote.PriceData(PriceValueTypes.SellPrice);
                    // Negative prices are clamped to 0 for premium, bid and ask alike.
                    if (premiumSideData < 0)
                    {
                        premiumSideData = 0;
                    }
                    result.Premium = premiumSideData;

                    double bidSideData =
                        quote.PriceData(PriceValueTypes.Bid);
                    if (bidSideData < 0)
                    {
                        bidSideData = 0;
                    }
                    result.Bid = bidSideData;
                    double askSideData =
                        quote.PriceData(PriceValueTypes.Ask);
                    if (askSideData < 0)
                    {
                        askSideData = 0;
                    }
                    result.Ask = askSideData;

                    result.Delta = quote.GreekData(GreekValueTypes.Delta);
                    result.Gamma = quote.GreekData(GreekValueTypes.Gamma);
                    result.Theta = quote.GreekData(GreekValueTypes.Theta);
                    result.Vega = quote.GreekData(GreekValueTypes.Vega);

                    // Rates come from the buy side while prices come from the sell side; a quote
                    // of another type makes the cast null, and the resulting exception becomes a
                    // null result below.
                    var interestRates = (quote as FxBPrices.COptionQuote).IRUsed(PriceValueTypes.BuyPrice);
                    domesticInterest = interestRates.Domestic;
                    foreignInterest = interestRates.Foreign;
                }
            }
            catch (Exception ex)
            {
                // Any failure while reading the quote is logged and reported as a null output.
                LoggingService.Instance.Log(ex.ToString());

                return null;
            }

            // Runs outside the try, so an exception escaping the grid build propagates to the
            // caller instead of being logged.
            CalculateTableAndGraphData(input, vol, domesticInterest, foreignInterest, quote.DaysToExpire,
                settings, serverDateTime, quote.ExpirationDate,
                out tableData, out chartData);
            result.TableData = tableData;
            result.ChartData = chartData;

            return result;
        }

        public static OptionCalculatorTable CreateOptionCalculatorTable(double daysToExpire)
        {
            var table = new OptionCalculatorTable();
            for (int i = 0; i < 4; ++i)
            {
                // Captions count down in quarters of the remaining days, e.g. 30 days gives
                // 30.000001, 22.500001, 15.000001 and 7.500001; with 0 days every caption is still
                // 0.000001.
                double days = daysToExpire * (4 - Convert.ToDouble(i)) / 4.0 + 0.000001;
                table.SetDaysToExpireForColumnCaption(i, days);
            }

            return table;
        }

        /// <summary>
        /// For each underlying level, reads volatility from a quote priced at that level, then
        /// re-prices a quote at five dates spread evenly from server time to expiration.
        /// </summary>
        private void CalculateTableAndGraphData(
            OptionCalculatorInput input, double vol, double domesticInterest, double foreignInterest, double daysToExpire,
            IPricesSettingsService settings, DateTime serverDateTime, DateTime expirationDate,
            out OptionCalculatorTable table, out OptionCalculatorChart chart)
        {
            double atmSpotRate = 0;

            // GetPricingRadius also writes the ATM spot rate through ref; taking the maximum with
            // the strike's distance from that rate keeps the radius at least that wide.
            double pricingRadius = Math.Max(
                OptionQuoteHelper.GetPricingRadius(input.Last, vol, domesticInterest, foreignInterest, daysToExpire, ref atmSpotRate),
                Math.Abs(input.Strike - atmSpotRate));

            atmSpotRate = Math.Round(atmSpotRate, input.DecimalPlaces);

            int stepsDivider = 8;
            // 2 * 8 + 1 = 17 levels; optionPremium has one row per date slice (5) and one column
            // per level.
            int totalSteps = 2 * stepsDivider + 1;
            double[] underlying = new double[totalSteps];
            double[,] optionPremium = new double[5, totalSteps];
            double[] volatility = new double[totalSteps];
            // The step is rounded too, so a tiny radius can round it to 0, e.g. radius 0.0003 at 4
            // places gives 0.0000375, rounded to 0.0000.
            double step = Math.Round(pricingRadius / stepsDivider, input.DecimalPlaces);

            IOptionQuote tempQuote = null;
            for (int i = 0; i < totalSteps; i++)
            {
                underlying[i] = OptionQuoteHelper.GetUnderlying(i, step, atmSpotRate, totalSteps);
                double adjustedUnderlying = underlying[i];
                // A zero level is swapped for 1.0 only for the volatility lookup; pricing below
                // still uses underlying[i].
                if (adjustedUnderlying == 0)
                {
                    adjustedUnderlying = 1.0;
                }

                // A quote at this level is requested only when none is held; otherwise the quote
                // fetched at the end of the previous iteration gets its underlying overridden.
                if (tempQuote == null)
                {
                    if (!string.IsNullOrEmpty(input.Tenor))
                    {
                        tempQuote = OptionQuoteHelper.GetQuote(
                            input.Strike, input.Type, input.Symbol, input.Tenor,
                            m_EvtaTroTraderService, adjustedUnderlying, serverDateTime);
                    }
                    else
                    {
                        tempQuote = OptionQuoteHelper.GetQuote(
                            input.Strike, input.Type, input.Symbol, input.Expiry,
                            m_EvtaTroTraderService, adjustedUnderlying, serverDateTime);
                    }
                }
                else
                {
                    (tempQuote as FxBPrices.COptionQuote).OverrideUnderlyingValue = adjustedUnderlying;
                }

                // A null quote gives volatility 0, which zeroes every premium for this level.
                volatility[i] = tempQuote?.OptionCalcData(OptionCalcValueTypes.FlatVolATM) ?? 0;

                // Replaced each iteration with a quote fetched without an underlying or server
                // time; it is the one re-priced below and reused for the next level's volatility.
                if (!string.IsNullOrEmpty(input.Tenor))
                {
                    tempQuote = OptionQuoteHelper.GetQuote(
                        input.Strike, input.Type, input.Symbol, input.Tenor,
                        m_EvtaTroTraderService);
                }
                else
                {
                    tempQuote = OptionQuoteHelper.GetQuote(
                        input.Strike, input.Type, input.Symbol, input.Expiry,
                        m_EvtaTroTraderService);
                }
                for (int j = 0; j <= 4; j++)
                {
                    if (volatility[i] <= 0)
                    {
                        optionPremium[j, i] = 0;
                    }
                    else
                    {
                        // OLE dates count in days, so slice j sits j/4 of the way from server time
                        // to expiration, e.g. 10 days away gives offsets 0, 2.5, 5, 7.5 and 10
                        // days.
                        double expiry = serverDateTime.ToOADate() + ((expirationDate.ToOADate() - serverDateTime.ToOADate()) * Convert.ToDouble(j) / 4.0);
                        DateTime date = DateTime.FromOADate(expiry);

                        if (tempQuote != null)
                        {
                            (tempQuote as FxBPrices.COptionQuote).OverrideDateOfOption = date;
                            (tempQuote as FxBPrices.COptionQuote).OverrideUnderlyingValue = underlying[i];
                            
                            try
                            {
                                optionPremium[j, i] = tempQuote.PriceData(PriceValueTypes.SellPrice);
                            }
                            catch (Exception ex)
                            {
                                optionPremium[j, i] = 0;
                                LoggingService.Instance.Log(ex.ToString());
                            }
                        } else
                        {
                            optionPremium[j, i] = 0;
                        }
                    }
                }
            }

            table = CreateOptionCalculatorTable(daysToExpire);
            // FillTableData clamps negative premiums inside optionPremium itself, so calling it
            // first means the chart also shows the clamped values.
            FillTableData(table, underlying, volatility, optionPremium);

            chart = new OptionCalculatorChart();
            FillChartData(chart, underlying, optionPremium);
        }

        /// <summary>
        /// Creates one series per date slice, then appends each level's premium to series j; Series
        /// returns a new array of the same series objects, so Add reaches the stored series.
        /// </summary>
        private static void FillChartData(OptionCalculatorChart chart,
            double[] underlying, double[,] optionPremium)
        {
            for (int i = 0; i < 5; ++i)
            {
                chart.AddSeries(new OptionCalculatorSeries());
            }
            for (int i = 0; i < underlying.Length; ++i)
            {
                for (int j = 0; j < 5; ++j)
                {
                    chart.Series[j].Add(new OptionCalculatorSeriesPoint
                    {
                        Underlying = underlying[i],
                        OptionPremium = optionPremium[j, i]
                    });
                }
            }
        }

        /// <summary>
        /// Builds one row per underlying level; premiums for slices 0..4 go to columns 2..6, i.e.
        /// DaysToExpire0..3 and then Expiration for the slice at the expiration date.
        /// </summary>
        private static void FillTableData(OptionCalculatorTable table,
            double[] underlying, double[] volatility, double[,] optionPremium)
        {
            for (int i = 0; i < underlying.Length; ++i)
            {
                var row = new OptionCalculatorTableRow
                {
                    Underlying = underlying[i],
                    Volatility = volatility[i]
                };
                for (int j = 0; j <= 4; j++)
                {
                    if (optionPremium[j, i] < 0)
                        optionPremium[j, i] = 0;
                    row.SetColumnValue(j+2, optionPremium[j, i]);
                }

                table.AddRow(row);
            }
        }
    }
}
