/*
 * Supplies the optimizer's selected symbol and date, number formatting, and a NearByCalculator
 * built for a requested number of data points.
 */
using System;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
	public interface IStrategyOptimizerInfoProvider
	{
		SymbolData SelectedSymbol { get; }
		DateTime SelectedDate { get; }
		EvtaTro.Tools.Common.UI.Data.DoubleFormat DoubleFormat { get; }
		EvtaTro.Tools.Common.Calculations.NearByCalculator GetNearByCalculator(int numberOfDataPoints);
	}
}
