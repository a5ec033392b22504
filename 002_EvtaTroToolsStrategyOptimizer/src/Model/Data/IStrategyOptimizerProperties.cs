/*
 * Market and strategy settings read by the optimizer, such as Last, Risk, TargetDate and rates;
 * Step is its only settable member.
 */
using System;
using System.Collections.Generic;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
	public interface IStrategyOptimizerProperties
	{
		double AtTheMoneyStrike { get; }
		double ContractSize { get; }
		DateTime[] Dates { get; }
		double Domestic { get; }
		double ExchangeRate { get; }
		double Factor { get; }
		double Foreign { get; }
		double Last { get; }
		double Risk { get; }
		double Step { get; set; }
		double StrikeIncrement { get; }
		DateTime TargetDate { get; }
		double TargetPrice { get; }
		List<double> Underlying { get; }
	}
}
