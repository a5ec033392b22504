/*
 * Runs the optimizer end to end. Calculate builds an InternalState from the input and run date,
 * then runs each selected strategy through the StrategyFactory into a shared result array. Each
 * tradeable result is turned into a table row plus grids of analysis values. InternalState
 * converts the currency risk budget into price units, spaces nine dates from the run date to the
 * target date, and fills fifteen underlying prices from the last price and the pricing step. For
 * every kept result, a copy of that state gains extra underlying points at both strikes and the
 * target price. The grids hold delta, gamma, theta, vega, value, P&L, return on risk and intrinsic
 * value for each underlying and date.
 */
using EvtaTro.Tools.Common.Calculations;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;
using System;
using System.Collections.Generic;
using System.Linq;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations
{
	public class StrategyOptimizerCalc : IStrategyOptimizerCalc
	{
		private readonly IEvtaTroTraderService m_EvtaTroTraderService;
		private readonly IStrategyOptimizerInfoProvider m_Info;
		private readonly StrategyFactory m_StrategyFactory;
		/// <summary>
		/// Null until the first Calculate; each run replaces it with the calculator chosen for the
		/// underlying count, so the interface property reflects the latest run.
		/// </summary>
		private NearByCalculator m_NearByCalculator;

		public StrategyOptimizerCalc(IStrategyOptimizerInfoProvider info, IEvtaTroTraderService evtaTroTraderService)
		{
			m_Info = info;
			m_EvtaTroTraderService = evtaTroTraderService;
			// One factory serves every run; each optimization opens and closes its own session on
			// it.
			m_StrategyFactory = new StrategyFactory(evtaTroTraderService);
		}

		NearByCalculator IStrategyOptimizerCalc.NearByCalculator
		{
			get { return m_NearByCalculator; }
		}

		/// <summary>
		/// The state is built first because it sets m_NearByCalculator and the underlying grid, and
		/// the strategies read that state as their properties.
		/// </summary>
		private StrategyOptimizerCalculatorOutput Calculate(StrategyOptimizerCalculatorInput input, ILanguageService languageService, DateTime runDate)
		{
			var internalState = CreateInternalState(input, runDate);
			var sharedState = new StrategyOptimizerSharedState();
			RunOptimization(internalState, sharedState, input);

			return ProcessOptimizationResults(internalState, sharedState, input, languageService);
		}

		StrategyOptimizerCalculatorOutput IStrategyOptimizerCalc.Calculate(StrategyOptimizerCalculatorInput input, ILanguageService languageService, DateTime runDate)
		{
			return Calculate(input, languageService, runDate);
		}

		private InternalState CreateInternalState(StrategyOptimizerCalculatorInput input, DateTime runDate)
		{
			var internalState = new InternalState(input, m_EvtaTroTraderService, runDate);
			// The chosen calculator's PricingIncrement becomes the Step used to spread the fifteen
			// underlying slots.
			m_NearByCalculator = m_Info.GetNearByCalculator(internalState.Underlying.Count);

			internalState.PrepareUnderlyings(m_NearByCalculator);

			return internalState;
		}

		private StrategyOptimizerCalculatorOutput ProcessOptimizationResults(InternalState internalState, StrategyOptimizerSharedState sharedState, StrategyOptimizerCalculatorInput input, ILanguageService languageService)
		{
			var soTable = new StrategyOptimizerTable();

			// An empty first slot is taken to mean no strategy produced anything, so the shared
			// NoStrategies instance is returned.
			if (!sharedState.SOResults[0].StrategySet) return StrategyOptimizerCalculatorOutput.NoStrategies;

			for (var j = 1; j <= sharedState.SOResults.Length; j++)
			{
				var sor = sharedState.SOResults[j - 1];
				// Skipped results get no quantity, row or grids, yet they stay in SOResults and
				// still appear in AnalysisData at the end.
				if (sor.IsEmpty || !sor.Tradeable) continue;

				// The quantity is how many units fit the risk budget, rounded down: a budget of
				// 100 price units and a unit risk of 30 gives floor(3.33) = 3. Zero unit risk
				// gives 0, and GetValueCurrency then returns 0 for every currency figure.
				sor.Qty = sor.Risk == 0 ? 0 : Convert.ToInt32(Math.Floor(internalState.Risk / sor.Risk));
				sor.EntryCurrency = internalState.GetValueCurrency(sor.Qty, sor.Entry);
				sor.ValueCurrency = internalState.GetValueCurrency(sor.Qty, sor.Value);
				sor.ProfitLossCurrency = internalState.GetValueCurrency(sor.Qty, sor.ProfitLoss);
				sor.RiskCurrency = internalState.GetValueCurrency(sor.Qty, sor.Risk);

                // Tenor labels containing "MF" are replaced by the short month name of an expiry:
                // the plus and basic labels use ExpDate1, and the minus label uses ExpDate2. Other
                // labels are translated, with the raw text as fallback. The labels are changed in
                // place on the shared TenorData that the row also points to.
                if(sor.TenorData.PlusValue != null)
                {
                    if (sor.TenorData.PlusValue.Contains("MF"))
                    {
                        sor.TenorData.PlusValue = languageService.GetShortMonthName(sor.ExpDate1.Month);
                    }
                    else {
                        sor.TenorData.PlusValue = languageService.GetStringWithDefault(sor.TenorData.PlusValue, sor.TenorData.PlusValue);
                    }
                    
                }
                if(sor.TenorData.MinusValue != null)
                {
                    if (sor.TenorData.MinusValue.Contains("MF"))
                    {
                        sor.TenorData.MinusValue = languageService.GetShortMonthName(sor.ExpDate2.Month);
                    }
                    else
                    {
                        sor.TenorData.MinusValue = languageService.GetStringWithDefault(sor.TenorData.MinusValue, sor.TenorData.MinusValue);
                    }
                    
                }
                if(sor.TenorData.BasicValue != null)
                {
                    if (sor.TenorData.BasicValue.Contains("MF"))
                    {
                        sor.TenorData.BasicValue = languageService.GetShortMonthName(sor.ExpDate1.Month);
                    }
                    else
                    {
                        sor.TenorData.BasicValue = languageService.GetStringWithDefault(sor.TenorData.BasicValue, sor.TenorData.BasicValue);
                    }
                    
                }
                

				var row = new StrategyOptimizerTableRow
				{
					Quantity = sor.Qty,
					Strategy = sor.Strategy,
					ExpDate1 = sor.ExpDate1,
					ExpDate2 = sor.ExpDate2,
					Leg1Tenor = sor.Leg1Tenor,
					Leg2Tenor = sor.Leg2Tenor,
					Tenor = sor.TenorData,
					Strike = sor.StrikeData,
					Entry = sor.Entry,
					EntryLeg1 = sor.EntryLeg1,
					EntryLeg2 = sor.EntryLeg2,
					EntryCurrency = sor.EntryCurrency,
					Exit = sor.Value,
					ExitCurrency = sor.ValueCurrency,
					PL = sor.ProfitLoss,
					PLCurrency = sor.ProfitLossCurrency,
					RiskCurrency = sor.RiskCurrency,
					RoR = sor.RateOfReturn
				};
				
				soTable.AddRow(row);

				// Analysis formulas are built from the symbol, the domestic and foreign rates, and
				// the factor.
				var analysisFactory = new AnalysisFormulaFactory(m_EvtaTroTraderService, input.Symbol, internalState.Domestic, internalState.Foreign, internalState.Factor);
				var deltaFormula = analysisFactory.CreateDelta();
				var gammaFormula = analysisFactory.CreateGamma();
				var thetaFormula = analysisFactory.CreateTheta();
				var vegaFormula = analysisFactory.CreateVega();
                var premiumFormula = analysisFactory.CreatePremium();

				// Each result gets a copy of the state, so the strike points added for it do not
				// leak into the grid used by later results.
				var state = new InternalState(internalState);
				var uCount = state.Underlying.Count;
				var precision = FormatHelper.GetPrecisionsForFactor(input.Factor);

				// The bounds come from the base grid before any points are added, and every added
				// point is checked against them.
				var min = state.Underlying.Min();
				var max = state.Underlying.Max();

				state.AddStrikes(sor.Leg1Strike, precision, min, max);
				state.AddStrikes(sor.Leg2Strike, precision, min, max);
				// The target price is rounded to the factor's precision before becoming a grid
				// point, like the strikes.
				state.AddStrikes(Math.Round(internalState.TargetPrice, precision), precision, min, max);
				// Sorting keeps the grid ascending after points were appended at the end of the
				// list.
				state.Underlying.Sort();

				// Only the number of added rows is passed: a list that grew from 15 to 19 passes
				// 4.
				sor.AddUnderlyingRange(state.Underlying.Count - uCount);

				sor.Underlying = state.Underlying.ToArray();

				var firstUnderlying = state.Underlying[0];
				var firstDate = state.Dates[0];

				// Full quotes are created once, at the first underlying and first date; every
				// other cell reuses them through overrides.
				sor.SetLeg1OptionQuote(input.Symbol, firstUnderlying, firstDate, m_EvtaTroTraderService);
				sor.SetLeg2OptionQuote(input.Symbol, firstUnderlying, firstDate, m_EvtaTroTraderService);

				for (var i = 0; i < state.Underlying.Count; i++)
				{
					var underlying = state.Underlying[i];
					for (var j2 = 0; j2 < state.Dates.Length; j2++)
					{
						// Cell (0,0) already matches the quotes just created, so only the other
						// cells set overrides.
						if (i != 0 || j2 != 0)
						{
							var date = state.Dates[j2];
							sor.SetLeg1QuoteOverrides(underlying, date);
							sor.SetLeg2QuoteOverrides(underlying, date);
						}

						sor.DeltaAnalysis[i, j2] = sor.GetNetOffsetFormulaValue(deltaFormula);
						sor.GammaAnalysis[i, j2] = sor.GetNetOffsetFormulaValue(gammaFormula);

						var theta = sor.GetNetOffsetFormulaValue(thetaFormula);
						sor.ThetaAnalysis[i, j2] = theta;
						sor.ThetaAnalysisCurrency[i, j2] = state.GetValueCurrency(theta);

						var vega = sor.GetNetOffsetFormulaValue(vegaFormula);
						sor.VegaAnalysis[i, j2] = vega;
						sor.VegaAnalysisCurrency[i, j2] = state.GetValueCurrency(vega);

                        var value = sor.GetNetOffsetFormulaValue(premiumFormula);
						sor.ValueAnalysis[i, j2] = value;
						// P&L is per unit, and the currency figures use a quantity of 1, i.e. one
						// contract converted by contract size and exchange rate.
						var pl = value - sor.Entry;
						sor.PLAnalysis[i,j2] = pl;
						var valueCurr = state.GetValueCurrency(value);
						var plCurr = valueCurr - state.GetValueCurrency(sor.Entry);
						sor.ValueAnalysisCurrency[i, j2] = valueCurr;
						sor.PLAnalysisCurrency[i, j2] = plCurr;
						// Return is zero when one unit's risk in currency is zero, avoiding a
						// division by zero.
						var riskCurr = state.GetValueCurrency(sor.Risk);
						sor.RoRAnalysis[i, j2] = riskCurr == 0 ? 0 : plCurr / riskCurr;

						// Intrinsic value depends only on the underlying, so it repeats across the
						// dates of a row.
						var intrinsic = sor.GetNetIntrinsicValue(underlying);
						sor.IntrinsicAnalysis[i, j2] = intrinsic;
						sor.IntrinsicAnalysisCurrency[i, j2] = state.GetValueCurrency(intrinsic);
					}
				}
			}

			// Every result may have been skipped as empty or untradeable; then there is nothing to
			// show.
			if (soTable.Rows.Length == 0) return StrategyOptimizerCalculatorOutput.NoStrategies;

			return new StrategyOptimizerCalculatorOutput
			{
				TableOptimize = soTable,
				AnalysisData = sharedState.SOResults.Cast<IStrategyOptimizerAnalysisData>().ToList(),
				Dates = internalState.Dates
			};
		}

		/// <summary>
		/// Opening the session with the shared state lets each strategy write its results there.
		/// The premium lists for the last price and for the target price and date are built once
		/// and shared by every selected strategy, which run in the order given. The session is
		/// closed after the last one.
		/// </summary>
		private void RunOptimization(InternalState state, StrategyOptimizerSharedState sharedState, StrategyOptimizerCalculatorInput input)
		{
			var properties = new SOInput { Symbol = input.Symbol, Properties = state };

			m_StrategyFactory.BeginOptimizeSession(sharedState);

			var oqParams = new OptionQuoteParameterCollection(properties.Symbol, m_EvtaTroTraderService);
			oqParams.BuildPremiumList(properties.Properties.Last);
			oqParams.BuildTargetPremiumList(properties.Properties.TargetPrice, properties.Properties.TargetDate);

			foreach (var strategyType in input.SelectedStrategies)
			{
				m_StrategyFactory.Create(strategyType).Optimize(properties, oqParams);
			}

			m_StrategyFactory.EndOptimizeSession();
		}

		/// <summary>
		/// Holds the per-run values the strategies and the analysis read. Its size is fixed at nine
		/// dates and starts at fifteen underlying prices; AddStrikes can add more.
		/// </summary>
		private class InternalState : IStrategyOptimizerProperties
		{
			private readonly StrategyOptimizerCalculatorInput m_Input;

			public DateTime[] Dates { get; } = new DateTime[9];
			/// <summary>
			/// Starts as fifteen zeros; PrepareUnderlyings overwrites every slot.
			/// </summary>
			public List<double> Underlying { get; } = new List<double>(new double[15]);

			private InternalState(StrategyOptimizerCalculatorInput input)
			{
				m_Input = input;
			}

			public InternalState(StrategyOptimizerCalculatorInput input, IEvtaTroTraderService service, DateTime runDate)
				: this(input)
			{
				// The rate converts the symbol's currency to the service's base currency on the
				// run date.
				ExchangeRate = service.GetConversionLast(input.Symbol, service.BaseCurrency, runDate);
				ContractSize = service.GetSAMDataContractSize(input.Symbol);

				// The risk budget becomes price units per contract: 5000 / (1.25 × 100) = 40.
				Risk = input.Risk / (ExchangeRate * ContractSize);
				TargetPrice = input.Price;
				TargetDate = input.Date;

				for (var i = 0; i < Dates.Length; i++)
				{
					// The span is cut into eight equal steps, so Dates[0] is the run date and
					// Dates[8] the target date; a 16-day span gives one date every 2 days.
					Dates[i] = runDate.AddDays(i * TargetDate.Subtract(runDate).TotalDays / 8.0);
				}
			}

			/// <summary>
			/// The copy gets its own date array and underlying list, so adding points to it leaves
			/// the source grid unchanged.
			/// </summary>
			public InternalState(InternalState state)
				: this(state.m_Input)
			{
				Dates = state.Dates.ToArray();
				Underlying = state.Underlying.ToList();
				Risk = state.Risk;
				ContractSize = state.ContractSize;
				ExchangeRate = state.ExchangeRate;
				TargetPrice = state.TargetPrice;
				TargetDate = state.TargetDate;
				Step = state.Step;
			}

			public void PrepareUnderlyings(NearByCalculator calc)
			{
				Step = calc.PricingIncrement;
				for (var i = 0; i < Underlying.Count; i++)
				{
					Underlying[i] = OptionQuoteHelper.GetUnderlying(i, Step, Last, Underlying.Count);
				}
			}

			/// <summary>
			/// This overload passes -1.0 for both bounds.
			/// </summary>
			public void AddStrikes(double newStrike, int digits)
			{
				AddStrikes(newStrike, digits, -1.0, -1.0);
			}

			public void AddStrikes(double newStrike, int digits, double minUnderlying, double maxUnderlying)
			{
				// A strike of zero or below adds no points.
				if (newStrike <= 0.0) return;

				// New points go through AddUnderlying, which filters them, and are spaced by the
				// input's strike increment.
				OptionQuoteHelper.AddStrikePoints(Underlying, newStrike, digits, AddUnderlying, StrikeIncrement, minUnderlying, maxUnderlying);
			}

			public void AddUnderlying(double underlying)
			{
				// Non-positive prices and exact duplicates are dropped, compared by plain double
				// equality.
				if (underlying > 0.0 && !Underlying.Contains(underlying))
					Underlying.Add(underlying);
			}

			public double GetValueCurrency(double value)
			{
				return GetValueCurrency(1, value);
			}

			public double GetValueCurrency(int qty, double value)
			{
				// A quantity of zero or less yields 0. Otherwise, for example, 3 × 1.5 × 100 ×
				// 1.25 = 562.5.
				return qty <= 0 ? 0 : qty * value * ContractSize * ExchangeRate;
			}

			public double Risk { get; set; }
			public double ContractSize { get; set; }
			public double ExchangeRate { get; set; }
			public double TargetPrice { get; set; }
			public DateTime TargetDate { get; set; }
			public double Step { get; set; }

			/// <summary>
			/// These values pass straight through from the input.
			/// </summary>
			public double StrikeIncrement { get { return m_Input.StrikeIncrement; } }
			public double AtTheMoneyStrike { get { return m_Input.AtTheMoneyStrike; } }
			public double Domestic { get { return m_Input.Domestic; } }
			public double Foreign { get { return m_Input.Foreign; } }
			public double Factor { get { return m_Input.Factor; } }
			public double Last { get { return m_Input.Last; } }
		}
	}
}
