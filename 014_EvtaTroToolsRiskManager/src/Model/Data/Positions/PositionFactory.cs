/*
 * Creates blank positions for simulation in which every string field is empty, every numeric field
 * is zero, and both decimal-place fields are -1. The overload that takes a row differs in only two
 * ways. It stores the row in OrderNumber. It also sets OpeningExchRate and ContractSize to 999.99
 * instead of zero, so callers can tell these rows apart from positions built by the parameterless
 * overload.
 */
using System;
using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.RiskManager.Model.Data.Positions
{
	public static class PositionFactory
	{
		public static Position CreateSimulatedPosition()
		{
			// OrderDate is default(DateTime), which is the minimum DateTime value rather than the
			// current date.
			var pos = new Position
			              	{
			              		Product = string.Empty,
			              		BuySell = string.Empty,
			              		PosType = string.Empty,
			              		SortKey = string.Empty,
			              		OffsetType = string.Empty,
			              		Symbol = string.Empty,
			              		OrderDate = new DateTime(),
			              		Tenor = string.Empty,
			              		OrderNumber = 0,
			              		Strike = 0,
			              		Qty = 0,
			              		FilledPrice = 0,
			              		OpeningExchRate = 0,
			              		ContractSize = 0,
			              		HasErrors = false,
			              		SymbolPriceDecimalPlaces = -1,
								SymbolStrikeDecimalPlaces = -1
			              	};
			return pos;
		}

		/// <summary>
		/// Apart from OrderNumber, OpeningExchRate and ContractSize, the fields match the
		/// parameterless overload; for example, row 3 gives OrderNumber 3 and Strike 0.
		/// </summary>
		public static Position CreateSimulatedPosition(int row)
		{
			var pos = new Position
			              	{
			              		Product = string.Empty,
			              		Tenor = string.Empty,
								BuySell = string.Empty,
								PosType = string.Empty,
								SortKey = string.Empty,
								OffsetType = string.Empty,
								Symbol = string.Empty,
								OrderDate = new DateTime(),
			              		OrderNumber = row,
			              		Strike = 0,
			              		Qty = 0,
			              		FilledPrice = 0,
								OpeningExchRate = 999.99,	//to avoid overwriting of simulated rates
								ContractSize = 999.99,
								HasErrors = false,
								SymbolPriceDecimalPlaces = -1,
								SymbolStrikeDecimalPlaces = -1
			              	};
			return pos;
		}
	}
}
