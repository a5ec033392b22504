/*
 * Prices calls and puts over an 80-strike grid through the FxBPrices quote objects, once with
 * current settings and once with modified settings. From the two tables it derives change columns,
 * skew, premium and regression chart series, and five model items placed at evenly spaced rows.
 * Calculate draws its inputs from the prices-settings service. CalculatePremiums rebuilds the same
 * results from settings and model items the caller supplies. CalculateModel fits the five model
 * values to a two-sided quadratic and returns new modified settings. Row i stands for strike
 * firstStrike + (i − 39) × increment, which keeps tables, strikes and selected indices aligned.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Controls.Settings;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.VolatilityPricingModel.Model.Data;
using EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Matrix;
using EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data;
using FxBPricesInterfaces;
using FxBPrices;
using EvtaTro.Tools.Common.Services.FxPricesSettings;

namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations
{
    public class VolatilityPricingCalculator : IVolatilityPricingCalculator
    {
        private readonly IEvtaTroTraderService m_EvtaTroTraderService;
        private readonly IMatrixCalculator m_MatrixCalculator = new MatrixCalculator();
        /// <summary>
        /// These are the indices of the current and modified entries in the two-element settings
        /// array and in every premium table pair, which are built and read in this order.
        /// </summary>
        private const int CURRENT = 0;
        private const int MODIFIED = 1;

        /// <summary>
        /// Initializes a new instance of the <see cref="VolatilityPricingCalculator"/> class.
        /// </summary>
        public VolatilityPricingCalculator(IEvtaTroTraderService evtaTroTraderService)
        {
            // Initialize the evtatro trader service
            this.m_EvtaTroTraderService = evtaTroTraderService;
        }

        /// <summary>
        /// Calcultes the model, based on the specified implicated volatility.
        /// </summary>
        /// <param name="input">the input.</param>
        public VolatilityPricingCalculatorOutput Calculate(VolatilityPricingCalculatorInput input)
        {
            VolatilityPricingCalculatorOutput output = new VolatilityPricingCalculatorOutput();

            // Expiry, strike increment and minimum spread for the symbol and tenor all come from
            // this service. Days to expire are measured against the server time.
            IPricesSettingsService pricesSettinsService = m_EvtaTroTraderService.GetPricesSettingsService(input.Symbol, input.Tenor);

            VolatilityPricingModelMode mode = VolatilityPricingModelMode.Volatility;
            double daysToExpire = pricesSettinsService.GetDaysToExpire(m_EvtaTroTraderService.GetServerTime());
            double strikeIncrement = pricesSettinsService.GetStrikeIncrement();
            double minimumSpread = pricesSettinsService.GetMinimumSpread();

            double[] selectedStrikes = new double[5];
            // The loop bound MODIFIED covers indices 0 and 1. Both slots are filled from the
            // factory's Create(), so current and modified start out equal.
            Settings[] settingsArray = CreateVolatilityPricingSettingsArray();
            SettingsFactory settingsFactory = new SettingsFactory(pricesSettinsService);
            for (int i = 0; i <= MODIFIED; i++)
            {
                settingsFactory.Create().CopyTo(settingsArray[i]);
            }

            // A tiny positive at-the-money value passes the AtTheMoney > 0 checks in
            // CalculateStrikes and GetPremiumTable, so the modified path yields strikes and priced
            // rows instead of all zeros. The current settings get no such adjustment.
            if (settingsArray[1].AtTheMoney <= 0)
                settingsArray[1].AtTheMoney = 0.000000000000001;

            // The strikes come from the modified settings' increment, and all five model items
            // share them.
            CalculateStrikes(input.Underlying, settingsArray[1], output);

            List<PremiumTable> premiums = new List<PremiumTable>();
            premiums.Add(GetPremiumTable(input.Underlying, input.Bid, input.Ask, minimumSpread, settingsArray[CURRENT], input.Tenor, input.Symbol));
            premiums.Add(GetPremiumTable(input.Underlying, input.Bid, input.Ask, minimumSpread, settingsArray[MODIFIED], input.Tenor, input.Symbol));
            // Change columns are written into the modified table only, as modified minus current
            // at the same row.
            FillChangeColumns(premiums[0], premiums[1]);
            int selectedStrikeIndex = 0;
            for (int i = 0; i < 5; i++)
            {
                if (output.ModelItems[i].Strikes.Length == 0) continue;
                // Picks 19 or 20 by comparing the underlying's distance to the strikes at rows 39
                // and 40, then spaces the items 10 rows apart. Example: underlying 1.2345 and
                // increment 0.01 give strikes 1.23 and 1.24 at distances 0.0045 and 0.0055, so the
                // items sit at 19, 29, 39, 49 and 59.
                if (input.Underlying - output.ModelItems[2].Strikes[39] > output.ModelItems[2].Strikes[40] - input.Underlying)
                    selectedStrikeIndex = 20;
                else
                    selectedStrikeIndex = 19;
                selectedStrikeIndex += 10 * i;
                output.ModelItems[i].SelectedStrikeIndex = selectedStrikeIndex;
                // Each item takes its volatility and its call and put mids from the modified table
                // at its own row, so that table must contain the row.
                PremiumTableRow modifiedTableRow = premiums[MODIFIED].Rows[selectedStrikeIndex];
                output.ModelItems[i].VolatilityPricingModelMode = mode;
                output.ModelItems[i].Volatility = modifiedTableRow.Volatility;
                output.ModelItems[i].Calls = modifiedTableRow.CallsMid;
                output.ModelItems[i].Puts = modifiedTableRow.PutsMid;
            }

            SkewChart skewChart = GetSkewChart(premiums.ToArray());
            PremiumChart premiumChart20 = GetPremiumChart(premiums.ToArray(), PremiumChartType.Chart20);
            PremiumChart premiumChart80 = GetPremiumChart(premiums.ToArray(), PremiumChartType.Chart80);
            RegressionChart regressionChart = GetRegressionChart(premiums.ToArray(), output.ModelItems);

            strikeIncrement = pricesSettinsService.GetStrikeIncrement();

            output.SelectedStrikes = selectedStrikes;
            output.CurrentSettings = settingsArray[CURRENT];
            output.ModifiedSettings = settingsArray[MODIFIED];
            output.StrikeIncrementOriginal = strikeIncrement;
            output.CurrentPremiumTable = premiums[CURRENT];
            output.ModifiedPremiumTable = premiums[MODIFIED];
            output.SkewChart = skewChart;
            output.PremiumChart20 = premiumChart20;
            output.PremiumChart80 = premiumChart80;
            output.RegressionChart = regressionChart;
            output.MinimumSpread = minimumSpread;
            output.VolatilityPricingModelMode = mode;
            output.DaysToExpire = daysToExpire;

            return output;
        }

        /// <summary>
        /// Calcultes the premium data sets based on current parameters.
        /// </summary>
        /// <param name="input">the input.</param>
        public VolatilityPricingCalculatorOutput CalculatePremiums(VolatilityPricingCalculatorInput input)
        {
            List<PremiumTable> premiums = new List<PremiumTable>();

            VolatilityPricingCalculatorOutput output = new VolatilityPricingCalculatorOutput();

            // Both tables are priced from the caller's settings and minimum spread rather than the
            // service, so a caller can reprice after editing settings or after CalculateModel.
            premiums.Add(GetPremiumTable(input.Underlying, input.Bid, input.Ask, input.MinimumSpread, input.CurrentSettings, input.Tenor, input.Symbol));
            premiums.Add(GetPremiumTable(input.Underlying, input.Bid, input.Ask, input.MinimumSpread, input.ModifiedSettings, input.Tenor, input.Symbol));
            FillChangeColumns(premiums[0], premiums[1]);
            SkewChart skewChart = GetSkewChart(premiums.ToArray());
            PremiumChart premiumChart20 = GetPremiumChart(premiums.ToArray(), PremiumChartType.Chart20);
            PremiumChart premiumChart80 = GetPremiumChart(premiums.ToArray(), PremiumChartType.Chart80);
            RegressionChart regressionChart = GetRegressionChart(premiums.ToArray(), input.ModelItems);

            output.CurrentPremiumTable = premiums[CURRENT];
            output.ModifiedPremiumTable = premiums[MODIFIED];
            output.SkewChart = skewChart;
            output.PremiumChart20 = premiumChart20;
            output.PremiumChart80 = premiumChart80;
            output.RegressionChart = regressionChart;
            // Model items keep their strikes and selected indices. Their volatility and mids come
            // from the current table when UseCurrentPremiumValuesForModel is set, and from the
            // modified table otherwise.
            output.ModelItems = GetOutputModelItems(input.ModelItems, input.UseCurrentPremiumValuesForModel ? premiums[0] : premiums[1]);
            return output;
        }

        /// <summary>
        /// Gets the output model items, based on the specified source model items.
        /// </summary>
        /// <param name="sourceModelItems">The source model items.</param>
        /// <param name="modified">The modified.</param>
        private static ModelItemData[] GetOutputModelItems(ModelItemData[] sourceModelItems, PremiumTable modified)
        {
            List<ModelItemData> outputModelItems = new List<ModelItemData>();
            foreach (ModelItemData sourceModelItem in sourceModelItems)
            {
                // A new item is created for each source item, so this method leaves the source
                // items' values unchanged.
                ModelItemData modelItem = new ModelItemData()
                {
                    Strikes = sourceModelItem.Strikes,
                    SelectedStrikeIndex = sourceModelItem.SelectedStrikeIndex,
                    VolatilityPricingModelMode = sourceModelItem.VolatilityPricingModelMode
                };

                // SelectedStrikeIndex must be a valid row of the table, for example 19 to 60 as
                // set by Calculate.
                PremiumTableRow modifiedTableRow = modified.Rows[modelItem.SelectedStrikeIndex];
                modelItem.Volatility = modifiedTableRow.Volatility;
                modelItem.Calls = modifiedTableRow.CallsMid;
                modelItem.Puts = modifiedTableRow.PutsMid;
                outputModelItems.Add(modelItem);
            }
            return outputModelItems.ToArray();
        }

        /// <summary>
        /// Creates the volatility pricing settings array.
        /// </summary>
        private Settings[] CreateVolatilityPricingSettingsArray()
        {
            Settings[] settingsArray = new Settings[2];
            for (int i = 0; i < settingsArray.Length; i++)
            {
                settingsArray[i] = new Settings();
            }
            return settingsArray;
        }

        /// <summary>
        /// Gets the premium table, based on the specified settings.
        /// </summary>
        /// <param name="inputUnderlying">The input underlying.</param>
        /// <param name="inputBid">The input bid.</param>
        /// <param name="inputAsk">The input ask.</param>
        /// <param name="minimumSpread">The minimum spread.</param>
        /// <param name="s">The settings.</param>
        private PremiumTable GetPremiumTable(double inputUnderlying, double inputBid, double inputAsk, double minimumSpread, Settings s, string tenor, string symbol)
        {
            PremiumTable premium = new PremiumTable();
            // A non-positive AtTheMoney yields 80 all-zero rows. A zero StrikeIncrement yields a
            // table with no rows.
            if (s.AtTheMoney > 0)
            {
                if (s.StrikeIncrement == 0)
                    return premium;

                // Convert.ToInt32 rounds to the nearest integer, with ties to even. Example:
                // underlying 1.2367 and increment 0.01 give 123.67, which rounds to 124, so
                // firstStrike is 1.24 and sits at row 39.
                double firstStrike = Convert.ToInt32(inputUnderlying / s.StrikeIncrement) * s.StrikeIncrement;
                IFxBPricesRemote2 priceRemote = m_EvtaTroTraderService.GetPricesRemote();
                for (int i = 0; i <= 79; i++)
                {
                    // Rows run from 39 increments below to 40 above; in that example row 0 is 0.85
                    // and row 79 is 1.64. Non-positive strikes get a zero row so the indices stay
                    // aligned.
                    double strike = firstStrike + ((i - 39) * s.StrikeIncrement);
                    if (strike <= 0)
                    {
                        premium.AddRow(PremiumTableRow.AllZerosRow);
                        continue;
                    }

                    // A fresh price and settings object graph is built for each strike. It carries
                    // this settings object's values, volatility 0 and enabled 1, under the tenor's
                    // expiration date, and is attached to companyPrices before any quote is
                    // requested.
                    ICompanyPrices companyPrices = new CCompanyPrices(ref priceRemote);
                    companyPrices.Prices.Symbol = symbol;
                    ICompanySettings companySettings = new CCompanySettings(ref companyPrices);
                    ICompanySettingsCollection companySettingsCollection = new CCompanySettingsCollection(ref companyPrices);
                    IPricesSettings pricesSettings = new CPricesSettings(ref companyPrices);
                    DateTime expirationDate = m_EvtaTroTraderService.GetPricesSettingsService(symbol, tenor).GetExpirationDate();
                    pricesSettings.ExpirationDate = expirationDate;
                    ((ICompanySettings)companySettings).Add(pricesSettings);
                    ((ICompanySettings)companySettings).get_PricesSettings(expirationDate).set_SettingsData(SettingValueTypes.sivDomesticInterest, s.DomesticInterest);
                    ((ICompanySettings)companySettings).get_PricesSettings(expirationDate).set_SettingsData(SettingValueTypes.sivForeignInterest, s.ForeignInterest);
                    ((ICompanySettings)companySettings).get_PricesSettings(expirationDate).set_SettingsData(SettingValueTypes.sivCrux, s.Crux);
                    ((ICompanySettings)companySettings).get_PricesSettings(expirationDate).set_SettingsData(SettingValueTypes.sivStrikeIncrement, s.StrikeIncrement);
                    ((ICompanySettings)companySettings).get_PricesSettings(expirationDate).set_SettingsData(SettingValueTypes.sivSpread, s.Spread);
                    ((ICompanySettings)companySettings).get_PricesSettings(expirationDate).set_SettingsData(SettingValueTypes.sivSlopeLower, s.SlopeLower);
                    ((ICompanySettings)companySettings).get_PricesSettings(expirationDate).set_SettingsData(SettingValueTypes.sivSlopeUpper, s.SlopeUpper);
                    ((ICompanySettings)companySettings).get_PricesSettings(expirationDate).set_SettingsData(SettingValueTypes.sivCurveLower, s.CurveLower);
                    ((ICompanySettings)companySettings).get_PricesSettings(expirationDate).set_SettingsData(SettingValueTypes.sivCurveUpper, s.CurveUpper);
                    ((ICompanySettings)companySettings).get_PricesSettings(expirationDate).set_SettingsData(SettingValueTypes.sivMinSpread, minimumSpread);
                    ((ICompanySettings)companySettings).get_PricesSettings(expirationDate).set_SettingsData(SettingValueTypes.sivStrike, s.AtTheMoney);
                    ((ICompanySettings)companySettings).get_PricesSettings(expirationDate).set_SettingsData(SettingValueTypes.sivVolatility, 0);
                    ((ICompanySettings)companySettings).get_PricesSettings(expirationDate).set_SettingsData(SettingValueTypes.Enabled, 1);
                    ((ICompanySettings)companySettings).get_PricesSettings(expirationDate).ExpirationDate = expirationDate;
                    ((ICompanySettingsCollection)companySettingsCollection).Add(companySettings);
                    companyPrices.SettingsModels = companySettingsCollection;
                    // Both quotes are overridden with the input underlying and given feed
                    // overrides before any value is read from them.
                    IOptionQuote call = m_EvtaTroTraderService.GetOptionQuote(ref companyPrices, expirationDate, fxbOptionType.fxoCall, strike);
                    IOptionQuote put = m_EvtaTroTraderService.GetOptionQuote(ref companyPrices, expirationDate, fxbOptionType.fxoPut, strike);
                    ((COptionQuote)call).OverrideUnderlyingValue = inputUnderlying;
                    ((COptionQuote)put).OverrideUnderlyingValue = inputUnderlying;
                    ((COptionQuote)call).SetOverrideFeeds("0");
                    ((COptionQuote)put).SetOverrideFeeds("0");

                    // An exception while reading quote values turns the row into all zeros,
                    // keeping the table at 80 rows. Exceptions thrown while building the quotes
                    // above are not caught here.
                    try
                    {
                        PremiumTableRow premiumRow = new PremiumTableRow();

                        premiumRow.Strike = strike;
                        // Row volatility is the mean of the call and put implied volatilities; for
                        // example, 0.10 and 0.12 give 0.11.
                        premiumRow.Volatility = (call.OptionCalcData(OptionCalcValueTypes.ocvImpliedVolatility) + put.OptionCalcData(OptionCalcValueTypes.ocvImpliedVolatility)) / 2;
                        premiumRow.VolatilityMidpoint = premiumRow.Volatility;

                        // Calculate calls.
                        double bid = call.PriceData(PriceValueTypes.pvBid);
                        double ask = call.PriceData(PriceValueTypes.pvAsk);
                        premiumRow.CallsBid = bid;
                        premiumRow.CallsAsk = ask;
                        // The mid is the average of bid and ask; for example, 0.0040 and 0.0050
                        // give 0.0045.
                        premiumRow.CallsMid = (bid + ask) / 2;

                        // Calculate puts.
                        bid = put.PriceData(PriceValueTypes.pvBid);
                        ask = put.PriceData(PriceValueTypes.pvAsk);
                        premiumRow.PutsBid = bid;
                        premiumRow.PutsAsk = ask;
                        premiumRow.PutsMid = (bid + ask) / 2;

                        premium.AddRow(premiumRow);
                    }
                    catch
                    {
                        premium.AddRow(PremiumTableRow.AllZerosRow);
                    }
                }
            }
            else
            {
                for (int i = 0; i <= 79; i++)
                    premium.AddRow(PremiumTableRow.AllZerosRow);
            }
            return premium;
        }

        /// <summary>
        /// Calculates the model based on the specified input vol.
        /// </summary>
        /// <param name="input">The input vol.</param>
        public VolatilityPricingCalculatorOutput CalculateModel(VolatilityPricingCalculatorInput input)
        {
            // Solves coefficients = (XᵀX)⁻¹XᵀY with one design row per model item. Each row holds
            // an intercept plus the relative strike distance and its square, in columns 1–2 for
            // strikes below the underlying and in columns 3–4 otherwise. ModelItems may hold at
            // most five items, and rows left unused stay zero.
            int i, NumCols;
            double[,] Matrix_X;
            double[,] Matrix_Y = new double[5, 5];

            NumCols = 5;
            Matrix_X = new double[5, NumCols];
            for (i = 0; i < input.ModelItems.Length; i++)
            {
                double strike = input.ModelItems[i].SelectedStrike;
                Matrix_X[i, 0] = 1;
                if (strike < input.Underlying)
                {
                    // Example: underlying 1.25 and strike 1.20 give -(0.96 − 1) = 0.04 and its
                    // square 0.0016. A strike of 1.30 puts 0.04 and 0.0016 in columns 3 and 4
                    // instead. A strike equal to the underlying takes the upper branch with zeros.
                    Matrix_X[i, 1] = -((strike / input.Underlying) - 1) * 1;
                    Matrix_X[i, 2] = Matrix_X[i, 1] * Matrix_X[i, 1];
                    Matrix_X[i, 3] = 0;
                    Matrix_X[i, 4] = 0;
                }
                else
                {
                    Matrix_X[i, 1] = 0;
                    Matrix_X[i, 2] = 0;
                    Matrix_X[i, 3] = (strike / input.Underlying) - 1;
                    Matrix_X[i, 4] = Matrix_X[i, 3] * Matrix_X[i, 3];
                }
                // Only column 0 of Matrix_Y is filled, and only column 0 of the coefficients is
                // read.
                Matrix_Y[i, 0] = input.ModelItems[i].ModelValue;
            }

            double[,] TransposeX = m_MatrixCalculator.MatrixTranspose(Matrix_X);
            double[,] A = m_MatrixCalculator.MatrixMult(TransposeX, Matrix_X);
            // MatrixInverse overwrites A in place, and A is not read again.
            double[,] A_Inverse = m_MatrixCalculator.MatrixInverse(A);
            double[,] B = m_MatrixCalculator.MatrixMult(TransposeX, Matrix_Y);
            double[,] coeffMatrix = m_MatrixCalculator.MatrixMult(A_Inverse, B);

            VolatilityPricingCalculatorOutput output = new VolatilityPricingCalculatorOutput();
            // Only ModifiedSettings is set on the output. It is a copy of the input's modified
            // settings with Crux set to 1 and the five coefficients stored as at-the-money, lower
            // slope, lower curve, upper slope and upper curve.
            Settings modified = new Settings();
            output.ModifiedSettings = modified;
            input.ModifiedSettings.CopyTo(modified);
            modified.Crux = 1;
            modified.AtTheMoney = coeffMatrix[0, 0];
            modified.SlopeLower = coeffMatrix[1, 0];
            modified.CurveLower = coeffMatrix[2, 0];
            modified.SlopeUpper = coeffMatrix[3, 0];
            modified.CurveUpper = coeffMatrix[4, 0];

            return output;
        }

        /// <summary>
        /// Fills the change columns.
        /// </summary>
        /// <param name="current">The current.</param>
        /// <param name="modified">The modified.</param>
        private void FillChangeColumns(PremiumTable current, PremiumTable modified)
        {
            // Walks the modified table's rows and reads current at the same position, so current
            // needs at least as many rows.
            for (int i = 0; i < modified.Rows.Length; i++)
            {
                modified.Rows[i].VolatilityChange = modified.Rows[i].Volatility - current.Rows[i].Volatility;
                modified.Rows[i].CallsChange = modified.Rows[i].CallsMid - current.Rows[i].CallsMid;
                modified.Rows[i].PutsChange = modified.Rows[i].PutsMid - current.Rows[i].PutsMid;
            }
        }

        /// <summary>
        /// Gets the skew chart, based on the specified premiums.
        /// </summary>
        /// <param name="premiums">The premiums.</param>
        private static SkewChart GetSkewChart(PremiumTable[] premiums)
        {
            SkewSeries unmodified = new SkewSeries();
            SkewSeries modified = new SkewSeries();
            // Reads exactly 80 rows from each table, matching the grid GetPremiumTable builds.
            for (int i = 0; i < 80; i++)
            {
                unmodified.Add(new SkewSeriesPoint(
                    premiums[CURRENT].Rows[i].Strike,
                    premiums[CURRENT].Rows[i].Volatility));
                modified.Add(new SkewSeriesPoint(
                    premiums[MODIFIED].Rows[i].Strike,
                    premiums[MODIFIED].Rows[i].Volatility));
            }
            SkewChart chart = new SkewChart()
            {
                CurrentSeries = unmodified,
                ModifiedSeries = modified,
            };
            return chart;
        }

        /// <summary>
        /// Gets the premium chart, based on the specified premiums and chart type.
        /// </summary>
        /// <param name="premiums">The premiums.</param>
        /// <param name="chartType">Type of the chart.</param>
        private static PremiumChart GetPremiumChart(PremiumTable[] premiums, PremiumChartType chartType)
        {
            PremiumSeries unmodifiedCalls = new PremiumSeries();
            PremiumSeries unmodifiedPuts = new PremiumSeries();
            PremiumSeries modifiedCalls = new PremiumSeries();
            PremiumSeries modifiedPuts = new PremiumSeries();

            // Chart80 spans rows 0–79. Chart20 spans rows 20–59, the 40 strikes around row 39.
            int from = chartType == PremiumChartType.Chart80 ? 0 : 20;
            int to = chartType == PremiumChartType.Chart80 ? 80 : 60;
            for (int i = from; i < to; i++)
            {
                unmodifiedCalls.Add(new PremiumSeriesPoint(
                    premiums[CURRENT].Rows[i].Strike,
                    premiums[CURRENT].Rows[i].CallsMid
                ));
                unmodifiedPuts.Add(new PremiumSeriesPoint(
                    premiums[CURRENT].Rows[i].Strike,
                    premiums[CURRENT].Rows[i].PutsMid
                ));
                modifiedCalls.Add(new PremiumSeriesPoint(
                    premiums[MODIFIED].Rows[i].Strike,
                    premiums[MODIFIED].Rows[i].CallsMid
                    ));
                modifiedPuts.Add(new PremiumSeriesPoint(
                    premiums[MODIFIED].Rows[i].Strike,
                    premiums[MODIFIED].Rows[i].PutsMid
                    ));
            }

            // Each series pair is ordered calls first, then puts.
            PremiumChart chart = new PremiumChart
            {
                CurrentSeries = new PremiumSeries[]
                                {
                                    unmodifiedCalls,
                                    unmodifiedPuts,
                                },
                ModifiedSeries = new PremiumSeries[]
                                {
                                    modifiedCalls,
                                    modifiedPuts,
                                }
            };
            return chart;
        }

        /// <summary>
        /// Gets the regression chart, based on the specified premiums.
        /// </summary>
        /// <param name="premiums">The premiums.</param>
        private static RegressionChart GetRegressionChart(PremiumTable[] premiums, ModelItemData[] modelItems)
        {
            RegressionSeries unmodifiedSeries = new RegressionSeries();
            RegressionSeries modifiedSeries = new RegressionSeries();
            for (int i = 0; i < 80; i++)
            {
                unmodifiedSeries.Add(new RegressionSeriesPoint(
                    premiums[CURRENT].Rows[i].Strike,
                    premiums[CURRENT].Rows[i].Volatility
                ));
                modifiedSeries.Add(new RegressionSeriesPoint(
                    premiums[MODIFIED].Rows[i].Strike,
                    premiums[MODIFIED].Rows[i].Volatility
                ));
            }

            // Adds one point per model item at its selected strike and volatility, so the five
            // model points appear alongside both curves.
            List<RegressionSeriesPoint> points = new List<RegressionSeriesPoint>();
            foreach (ModelItemData modelItem in modelItems)
            {
                points.Add(new RegressionSeriesPoint(
                    modelItem.Strikes[modelItem.SelectedStrikeIndex],
                    modelItem.Volatility
                ));
            }

            RegressionChart chart = new RegressionChart
            {
                CurrentSeries = unmodifiedSeries,
                ModifiedSeries = modifiedSeries,
                StrikePoints = points.ToArray()
            };
            return chart;
        }

        /// <summary>
        /// Corrects the bid and ask valuse, in case they have a lower spread than minimumSpread.
        /// </summary>
        /// <param name="minimumSpread">The minimum spread.</param>
        /// <param name="bid">The bid.</param>
        /// <param name="ask">The ask.</param>
        private static void CorrectBidAndAsk(double minimumSpread, ref double bid, ref double ask, bool setBidZeroIfTooSmall)
        {
            // A spread narrower than minimumSpread is widened around the mid to exactly
            // minimumSpread. Example: bid 0.0010, ask 0.0012 and minimum 0.0010 give bid 0.0006
            // and ask 0.0016. If the new bid is below 0.00005, ask becomes minimumSpread, and bid
            // is zeroed only when setBidZeroIfTooSmall is true.
            if (Math.Abs(bid - ask) < minimumSpread)
            {
                double oldValue = bid;
                bid = (bid + ask) / 2 - minimumSpread / 2;
                if (bid < 0.00005)
                {
                    if (setBidZeroIfTooSmall)
                    {
                        bid = 0;
                    }
                    ask = minimumSpread;
                }
                else
                {
                    ask = (oldValue + ask) / 2 + minimumSpread / 2;
                }
            }
        }

        /// <summary>
        /// Calculates the strikes.
        /// </summary>
        /// <param name="underlying">The underlying.</param>
        /// <param name="modifiedSettings">The modified settings.</param>
        /// <param name="output">The output.</param>
        private void CalculateStrikes(double underlying, Settings modifiedSettings, VolatilityPricingCalculatorOutput output)
        {
            if (modifiedSettings.AtTheMoney > 0)
            {
                if (modifiedSettings.StrikeIncrement == 0)
                    return;

                // Uses the same rounding and row layout as GetPremiumTable, so strikes[i] matches
                // premium row i when both use the same increment. No strikes are set when
                // AtTheMoney is non-positive or the increment is zero.
                double firstStrike = Convert.ToInt32(underlying / modifiedSettings.StrikeIncrement) * modifiedSettings.StrikeIncrement;
                double[] strikes = new double[80];
                for (int i = 0; i < 80; i++)
                {
                    double strike = firstStrike + ((i - 39) * modifiedSettings.StrikeIncrement);
                    strikes[i] = strike;
                }

                for (int i = 0; i < 5; i++)
                    output.ModelItems[i].Strikes = strikes;
            }
        }

        private enum PremiumChartType
        {
            Chart20,
            Chart80
        }
    }
}
