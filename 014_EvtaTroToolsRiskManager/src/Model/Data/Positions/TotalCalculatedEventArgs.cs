/*
 * Carries a total position, its position type, and whether the total was computed for pricing.
 */
using System;
using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.RiskManager.Model.Data.Positions
{
	public class TotalCalculatedEventArgs: EventArgs
	{
		private Position m_Position;
		private PositionType m_PositionType;
		private bool m_IsForPricing;

		public TotalCalculatedEventArgs(Position total, PositionType positionType, bool isForPricing)
		{
			// The result of total.Clone() is stored, not the caller's object; later reads of
			// Position return this same stored instance.
			m_Position = total.Clone();
			m_PositionType = positionType;
			m_IsForPricing = isForPricing;
		}
		/// <summary>
		/// Without the flag, the total is treated as not for pricing.
		/// </summary>
		public TotalCalculatedEventArgs(Position total, PositionType positionType) : this(total, positionType, false)
		{
			
		}

		public bool IsForPricing
		{
			get { return m_IsForPricing; }
		}

		/// <summary>
		/// Actual instance, not a clone! Be careful!
		/// </summary>
		public Position Position
		{
			get { return m_Position; }
		}
		public PositionType PositionType
		{
			get { return m_PositionType; }
		}
	}
}
