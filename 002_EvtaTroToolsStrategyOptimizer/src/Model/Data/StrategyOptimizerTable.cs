/*
 * Defines the optimizer's table as TableData of rows. Each row is a flat record of one strategy's
 * quantity, tenor and strike, entry, exit, profit/loss, risk, rate of return, expiry dates, and
 * per-leg tenor codes and entries.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
	#region Using Directives

	using System;
	
	using EvtaTro.Tools.Common.UI.Data;
	using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;

	#endregion

	public class StrategyOptimizerTable : TableData<StrategyOptimizerTableRow>
	{
	}

	public class StrategyOptimizerTableRow
	{
		/// <summary>
		/// Quantity is a double here, while SOResult.Qty is an int.
		/// </summary>
		public double Quantity { get; set; }
		public StrategyType Strategy { get; set; }
		public CompositeTenor Tenor { get; set; }
		public CompositeStrike Strike { get; set; }
		public double Entry { get; set; }
		public double EntryCurrency { get; set; }
		public double Exit { get; set; }
		public double ExitCurrency { get; set; }
		public double PL { get; set; }
		public double PLCurrency { get; set; }
		public double RiskCurrency { get; set; }
		public double RoR { get; set; }
		public DateTime ExpDate1 { get; set; }
		public DateTime ExpDate2 { get; set; }
		/// <summary>
		/// The legs' tenor codes for orders; Tenor holds their display text.
		/// </summary>
		public string Leg1Tenor { get; set; }
		public string Leg2Tenor { get; set; }
		public double EntryLeg1 { get; set; }
		public double EntryLeg2 { get; set; }
	}
}
