/*
 * Carries the inputs for one optimizer calculation: the symbol, prices, date, rate and risk
 * figures, the at-the-money strike with its strike step, and the strategy types to evaluate. Both
 * constructors only store values; nothing is checked or derived here.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations
{
	#region Using Directives

	using System;
	using System.Collections.Generic;

	using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;

	#endregion

	public class StrategyOptimizerCalculatorInput
	{
		#region "Constructor"

		public StrategyOptimizerCalculatorInput()
		{
		}

		/// <summary>
		/// Arguments are matched by position, so callers must follow this parameter order, with
		/// factor before domestic and foreign. The assignments below run in a different order.
		/// </summary>
		public StrategyOptimizerCalculatorInput(String symbol, double price, DateTime date, double last,
			 double factor, double domestic, double foreign, double risk, double atTheMoneyStrike, double strikeIncrement,
			 IList<StrategyType> selectedStrategies)
		{
			this.Symbol = symbol;
			this.Price = price;
			this.Date = date;
			this.Last = last;
			this.Foreign = foreign;
			this.Domestic = domestic;
			this.Factor = factor;
			this.Risk = risk;
			// The caller's list is kept by reference, so later changes to that list show through
			// SelectedStrategies.
			this.SelectedStrategies = selectedStrategies;
			this.AtTheMoneyStrike = atTheMoneyStrike;
			this.StrikeIncrement = strikeIncrement;
		}

		#endregion

		#region "Public properties"
		public String Symbol { get; set; }
		public double Price { get; set; }
		public DateTime Date { get; set; }
		public double Last { get; set; }
		public double Factor { get; set; }
		public double Domestic { get; set; }
		public double Foreign { get; set; }
		public double Risk { get; set; }
		public double AtTheMoneyStrike { get; set; }
		public double StrikeIncrement { get; set; }
		public IList<StrategyType> SelectedStrategies { get; set; }

		#endregion
	}
}
