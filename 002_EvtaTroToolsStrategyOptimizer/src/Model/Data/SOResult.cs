/*
 * Holds one candidate two-leg option strategy and its analysis grids: the leg definitions, a quote
 * for each leg, money figures such as entry, value, profit/loss and risk, and thirteen named
 * series laid out as underlying-price rows by date columns. A caller sets each leg's tenor, strike
 * and direction with SetLeg1/SetLeg2 before calling the matching SetLegNOptionQuote, because the
 * quote lookup reads those fields. Underlying and date overrides can then be applied to the
 * quotes. Net intrinsic and formula values combine both legs, sign each leg by long or short, and
 * scale the sum by Qty. The grids can grow in either dimension and keep their existing cells.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
	#region Using Directives

	using System;
	using System.Collections.Generic;

	using FxBPricesInterfaces;

	using EvtaTro.Tools.Common.Services.EvtaTroTrader;
	using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis;
	using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
	using FxBPrices;

	#endregion

	public class SOResult : IStrategyOptimizerAnalysisData
	{
		#region "Public fields"

		/// <summary>
		/// One shared instance stands for "no result". IsEmpty compares references against it, so
		/// any change made to this instance is seen by every holder.
		/// </summary>
		public static readonly SOResult Empty = new SOResult();

		#endregion

		#region "const"

		/// <summary>
		/// Default grid size is 15 underlying rows by 9 date columns, used by the public
		/// constructor.
		/// </summary>
		public const int INITIAL_NUMBER_OF_DATES = 9;

		public const int INITIAL_NUMBER_OF_UNDERLYINGS = 15;

		#endregion

		#region "Private fields"

		/// <summary>
		/// Maps each series name to its grid. The property getters look up these exact keys, so
		/// renaming a key here makes its getter throw KeyNotFoundException.
		/// </summary>
		Dictionary<string, double[,]> m_SeriesDataList = new Dictionary<string, double[,]>();
		private StrategyType m_Strategy;

		#endregion

		#region "Constructor"

		public SOResult() : this(INITIAL_NUMBER_OF_UNDERLYINGS, INITIAL_NUMBER_OF_DATES) { }

		private SOResult(int underlyingCount, int dateCount)
		{
			TenorData = new CompositeTenor();
			StrikeData = new CompositeStrike();

			// RateOfReturn starts at -9999 rather than 0 until a calculation sets it.
			RateOfReturn = -9999;
			// Underlying gets one slot per grid row.
			Underlying = new double[underlyingCount];

			m_SeriesDataList.Clear();

			m_SeriesDataList.Add("DeltaAnalysis", new double[underlyingCount, dateCount]);
			m_SeriesDataList.Add("GammaAnalysis", new double[underlyingCount, dateCount]);
			m_SeriesDataList.Add("ThetaAnalysis", new double[underlyingCount, dateCount]);
			m_SeriesDataList.Add("ThetaAnalysisCurrency", new double[underlyingCount, dateCount]);
			m_SeriesDataList.Add("VegaAnalysis", new double[underlyingCount, dateCount]);
			m_SeriesDataList.Add("VegaAnalysisCurrency", new double[underlyingCount, dateCount]);
			m_SeriesDataList.Add("ValueAnalysis", new double[underlyingCount, dateCount]);
			m_SeriesDataList.Add("ValueAnalysisCurrency", new double[underlyingCount, dateCount]);
			m_SeriesDataList.Add("IntrinsicAnalysis", new double[underlyingCount, dateCount]);
			m_SeriesDataList.Add("IntrinsicAnalysisCurrency", new double[underlyingCount, dateCount]);
			m_SeriesDataList.Add("PLAnalysis", new double[underlyingCount, dateCount]);
			m_SeriesDataList.Add("PLAnalysisCurrency", new double[underlyingCount, dateCount]);
			m_SeriesDataList.Add("RoRAnalysis", new double[underlyingCount, dateCount]);
		}

		#endregion

		#region "Public Properties"

		public bool IsEmpty
		{
			// This is reference equality, so a freshly constructed SOResult is not empty even
			// though its contents match Empty.
			get { return (this == Empty); }
		}

		/// <summary>
		/// checks whether the given result can be traded or not
		/// if this is false, then we cannot trade the given result
		/// </summary>
		public bool Tradeable
		{
			get
			{
				// Entry and Value default to 0, so a result counts as tradeable unless a NaN has
				// been stored in one of them.
				return ((double.IsNaN(Entry) == false) && (double.IsNaN(Value) == false));
			}
		}

		public int Qty { get; set; }
		public bool StrategySet { get; private set; }
		public StrategyType Strategy
		{
			get { return m_Strategy; }
			set
			{
				m_Strategy = value;
				// StrategySet turns true on any assignment, including the enum's default value.
				// This lets callers tell an unset strategy from one explicitly set to that value.
				StrategySet = true;
			}
		}
		public CompositeTenor TenorData { get; private set; }
		public CompositeStrike StrikeData { get; private set; }

		//Money Analysis
		public double Entry { get; set; }
		public double EntryLeg1 { get; set; }
		public double EntryLeg2 { get; set; }
		public double EntryCurrency { get; set; }

		public double Value { get; set; }
		public double ValueCurrency { get; set; }

		public double ProfitLoss { get; set; }
		public double ProfitLossCurrency { get; set; }

		public double Risk { get; set; }
		public double RiskCurrency { get; set; }

		public double RateOfReturn { get; set; }

		//Leg 1
		//============================================
		public bool IsLeg1Long { get; private set; }
		public bool IsLeg1Call { get; private set; }

		public string Leg1Tenor { get; private set; }
		public double Leg1Strike { get; private set; }
		public DateTime ExpDate1 { get; private set; }
		public IOptionQuote Leg1OptionQuote { get; private set; }

		//Leg 2
		//============================================
		public bool IsLeg2Long { get; private set; }
		public bool IsLeg2Call { get; private set; }

		public string Leg2Tenor { get; private set; }
		public double Leg2Strike { get; private set; }
		public DateTime ExpDate2 { get; private set; }
		public IOptionQuote Leg2OptionQuote { get; private set; }

		//Analysis Data
		//============================================
		public double[] Underlying { get; set; }

		/// <summary>
		/// Each getter returns the live grid, so writes through it change this result. After
		/// ExpandDataSets replaces the grids, a reference obtained earlier no longer belongs to the
		/// result.
		/// </summary>
		public double[,] DeltaAnalysis
		{
			get { return m_SeriesDataList["DeltaAnalysis"]; }
		}
		public double[,] GammaAnalysis
		{
			get { return m_SeriesDataList["GammaAnalysis"]; }
		}
		public double[,] ThetaAnalysis
		{
			get { return m_SeriesDataList["ThetaAnalysis"]; }
		}
		public double[,] ThetaAnalysisCurrency
		{
			get { return m_SeriesDataList["ThetaAnalysisCurrency"]; }
		}
		public double[,] VegaAnalysis
		{
			get { return m_SeriesDataList["VegaAnalysis"]; }
		}
		public double[,] VegaAnalysisCurrency
		{
			get { return m_SeriesDataList["VegaAnalysisCurrency"]; }
		}

		public double[,] ValueAnalysis
		{
			get { return m_SeriesDataList["ValueAnalysis"]; }
		}

		public double[,] ValueAnalysisCurrency
		{
			get { return m_SeriesDataList["ValueAnalysisCurrency"]; }
		}
		public double[,] IntrinsicAnalysis
		{
			get { return m_SeriesDataList["IntrinsicAnalysis"]; }
		}
		public double[,] IntrinsicAnalysisCurrency
		{
			get { return m_SeriesDataList["IntrinsicAnalysisCurrency"]; }
		}
		public double[,] PLAnalysis
		{
			get { return m_SeriesDataList["PLAnalysis"]; }
		}
		public double[,] PLAnalysisCurrency
		{
			get { return m_SeriesDataList["PLAnalysisCurrency"]; }
		}
		public double[,] RoRAnalysis
		{
			get { return m_SeriesDataList["RoRAnalysis"]; }
		}
		public int NumberOfUnderlyings
		{
			// All grids share one shape, so the delta grid's dimensions stand for every series.
			get { return DeltaAnalysis.GetLength(0); }
		}
		public int NumberOfDates
		{
			get { return DeltaAnalysis.GetLength(1); }
		}

		#endregion

		#region "Public Methods"

		//Leg 1
		//============================================
		internal void SetLeg1(string tenor, DateTime expirationDate, double strike, bool isLong, bool isCall)
		{
			// Only stores the leg definition; SetLeg1OptionQuote must be called afterwards for
			// Leg1OptionQuote to reflect it.
			IsLeg1Long = isLong;
			IsLeg1Call = isCall;
			Leg1Tenor = tenor;
			Leg1Strike = strike;
			ExpDate1 = expirationDate;
		}

		public void SetLeg1OptionQuote(string symbol, double underlying, DateTime optionDate, IEvtaTroTraderService service)
		{
			// Leg1OptionQuote becomes null when the symbol is null or empty or the strike is not
			// positive, so an unset leg has no quote.
			Leg1OptionQuote = GetOptionQuoteFromResultData(symbol, Leg1Tenor, Leg1Strike, IsLeg1Call, service, underlying, optionDate);
		}

		public void SetLeg1QuoteOverrides(double underlying, DateTime optionDate)
		{
			// Does nothing when the quote is null or is not a COptionQuote.
			SetOptionUnderlyingAndDateOverrides(Leg1OptionQuote, underlying, optionDate);
		}

		//Leg 2
		//============================================
		internal void SetLeg2(string tenor, DateTime expirationDate, double strike, bool isLong, bool isCall)
		{
			IsLeg2Long = isLong;
			IsLeg2Call = isCall;
			Leg2Tenor = tenor;
			Leg2Strike = strike;
			ExpDate2 = expirationDate;
		}

		public void SetLeg2OptionQuote(string symbol, double underlying, DateTime optionDate, IEvtaTroTraderService service)
		{
			Leg2OptionQuote = GetOptionQuoteFromResultData(symbol, Leg2Tenor, Leg2Strike, IsLeg2Call, service, underlying, optionDate);
		}

		public void SetLeg2QuoteOverrides(double underlying, DateTime optionDate)
		{
			SetOptionUnderlyingAndDateOverrides(Leg2OptionQuote, underlying, optionDate);
		}

		public void AddUnderlying()
		{
			AddUnderlyingRange(1);
		}
		public void AddUnderlyingRange(int increment)
		{
			ExpandDataSets(increment, 0);
		}

		public void AddDate()
		{
			AddDateRange(1);
		}
		public void AddDateRange(int increment)
		{
			ExpandDataSets(0, increment);
		}

		public double GetNetIntrinsicValue(double underlying)
		{
			// Zero or negative Qty yields 0 for the whole position instead of a scaled or
			// sign-flipped value.
			if (Qty <= 0)
				return 0;

			// Example: Qty 2, leg 1 a long call at 100, leg 2 a short call at 110, underlying 120
			// gives (20 + -10) × 2 = 20. At 105 it gives (5 + 0) × 2 = 10. A leg with strike 0
			// adds nothing.
			return Qty * (GetIntrinsicValue(IsLeg1Long, IsLeg1Call, underlying, Leg1Strike) +
						GetIntrinsicValue(IsLeg2Long, IsLeg2Call, underlying, Leg2Strike));
		}

		public double GetNetOffsetFormulaValue(IAnalysisFormula formula)
		{
			if (Qty <= 0)
				return 0;

			// A leg without a quote contributes 0, so a one-leg strategy is valued on its first
			// leg alone.
			return Qty * (GetOffsetFormulaValue(IsLeg1Long, formula, Leg1OptionQuote) +
						GetOffsetFormulaValue(IsLeg2Long, formula, Leg2OptionQuote));
		}

		#endregion

		#region "Private methods"

		void ExpandDataSets(int numberOfPricesToAdd, int numberOfDatesToAdd)
		{
			// A negative request for either dimension is ignored rather than shrinking the grids,
			// and a request that adds nothing skips the copy.
			if ((numberOfPricesToAdd < 0) || (numberOfDatesToAdd < 0))
				return;

			if (numberOfDatesToAdd + numberOfPricesToAdd == 0)
				return;

			var prevUnderlyingsCount = NumberOfUnderlyings;
			var prevDatesCount = NumberOfDates;

			var newUnderlyingsCount = prevUnderlyingsCount + numberOfPricesToAdd;
			var newDatesCount = prevDatesCount + numberOfDatesToAdd;

			Dictionary<string, double[,]> newList = new Dictionary<string, double[,]>();

			// Old cells are copied into the top-left corner of each larger grid; new rows and
			// columns start at 0.
			foreach (var dataName in m_SeriesDataList.Keys)
			{
				newList[dataName] = new double[newUnderlyingsCount, newDatesCount];

				for (int i = 0; i < prevUnderlyingsCount; i++)
				{
					for (int j = 0; j < prevDatesCount; j++)
					{
						newList[dataName][i, j] = m_SeriesDataList[dataName][i, j];
					}
				}
			}
			// The whole dictionary is swapped in one assignment, so grids of different sizes never
			// sit side by side.
			m_SeriesDataList = new Dictionary<string, double[,]>(newList);

			// When rows are added, Underlying becomes a new zero-filled array and earlier prices
			// must be written again. Adding only dates leaves Underlying untouched.
			if (numberOfPricesToAdd > 0)
				Underlying = new double[newUnderlyingsCount];
		}

		static IOptionQuote GetOptionQuoteFromResultData(string symbol, string Tenor, double strike, bool isCall, IEvtaTroTraderService service, double underlying, DateTime optionDate)
		{
			if (String.IsNullOrEmpty(symbol))
				return null;

			if (strike <= 0)
				return null;

			// The call flag picks the Call or Put type for the lookup.
			return OptionQuoteHelper.GetQuote(strike, (isCall ? Common.Data.Types.Call : Common.Data.Types.Put), symbol, Tenor, service, underlying, optionDate);
		}

		static void SetOptionUnderlyingAndDateOverrides(IOptionQuote quote, double underlying, DateTime optionDate)
		{
			// Overrides are set only on COptionQuote instances; other IOptionQuote implementations
			// are left as they are.
			COptionQuote optionQuote = quote as COptionQuote;

			if (optionQuote != null)
			{
				optionQuote.OverrideUnderlyingValue = underlying;
				optionQuote.OverrideDateOfOption = optionDate;
			}
		}

		static double GetIntrinsicValue(bool isLong, bool isCall, double underlying, double strike)
		{
			// A non-positive strike marks an unset leg and gives 0.
			if (strike <= 0)
				return 0;

			// Example: a short put at 50 with the underlying at 40 gives -1 × max(50 - 40, 0) =
			// -10.
			return (isLong ? 1 : -1) * (isCall ? Math.Max(underlying - strike, 0)
								: Math.Max(strike - underlying, 0));
		}

		static double GetOffsetFormulaValue(bool isLong, IAnalysisFormula formula, IOptionQuote optionQuote)
		{
			if (optionQuote == null)
				return 0;

			// The formula also receives isLong, and its result is then negated for short legs.
			return (isLong ? 1 : -1) * formula.Calculate(optionQuote, isLong);
		}

		#endregion
	}
}
