using System;
using System.Collections.Generic;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;

namespace EvtaTro.Tools.StrategyOptimizer.View.ViewModel.Helpers
{
	/// <summary>
	/// Turns a results row into the orders of its legs, quantity from the row and each leg's entry
	/// premium as the requested price. Legs follow the strategies: spreads and calendar spreads
	/// buy leg 1 and sell leg 2; straddles and strangles are a call (leg 1) and a put (leg 2) on
	/// the same side.
	/// </summary>
	public class OrderFactory
	{
		private readonly StrategyOptimizerTableRow m_Row;
		private readonly string m_Symbol;
		private readonly DoubleFormat m_Format;

		public OrderFactory(StrategyOptimizerTableRow row, string symbol, DoubleFormat format)
		{
			m_Row = row;
			m_Symbol = symbol;
			m_Format = format;
		}

		public Order[] CreateFor(StrategyType strategy)
		{
			var strike = m_Row.Strike;
			var orders = new List<Order>();
			switch (strategy)
			{
				case StrategyType.LongCall:
				case StrategyType.LongPut:
				case StrategyType.ShortCallUnlimitedRisk:
				case StrategyType.ShortPutUnlimitedRisk:
					orders.Add(Create(strategy.ToString().StartsWith("Long"), strategy.ToString().Contains("Call"), m_Row.Leg1Tenor, m_Row.ExpDate1, strike.BasicValue, m_Row.EntryLeg1));
					break;
				case StrategyType.LongStraddle:
				case StrategyType.ShortStraddle:
				case StrategyType.LongStrangle:
				case StrategyType.ShortStrangle:
					var isLong = strategy == StrategyType.LongStraddle || strategy == StrategyType.LongStrangle;
					var straddle = strategy == StrategyType.LongStraddle || strategy == StrategyType.ShortStraddle;
					orders.Add(Create(isLong, true, m_Row.Leg1Tenor, m_Row.ExpDate1, straddle ? strike.BasicValue : strike.RightValue, m_Row.EntryLeg1));
					orders.Add(Create(isLong, false, m_Row.Leg2Tenor, m_Row.ExpDate2, straddle ? strike.BasicValue : strike.LeftValue, m_Row.EntryLeg2));
					break;
				default:
					var isCall = strategy.ToString().Contains("Call");
					orders.Add(Create(true, isCall, m_Row.Leg1Tenor, m_Row.ExpDate1, strike.PlusValue, m_Row.EntryLeg1));
					orders.Add(Create(false, isCall, m_Row.Leg2Tenor, m_Row.ExpDate2, strike.MinusValue, m_Row.EntryLeg2));
					break;
			}
			return orders.ToArray();
		}

		private Order Create(bool isLong, bool isCall, string tenor, DateTime expiry, double strike, double entry)
		{
			return new Order
			{
				BuySell = isLong ? BuySell.Buy : BuySell.Sell,
				Type = isCall ? Types.Call : Types.Put,
				Symbol = m_Symbol,
				Tenor = tenor,
				Expiry = expiry,
				Strike = strike,
				Quantity = (int)m_Row.Quantity,
				RequestedPrice = Math.Abs(entry),
				PriceFormat = m_Format
			};
		}
	}
}
