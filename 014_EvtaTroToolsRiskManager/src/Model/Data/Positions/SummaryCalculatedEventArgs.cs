/*
 * Carries the position type and the number of summary rows computed for that type; both values are
 * fixed when the object is created.
 */
using System;

namespace EvtaTro.Tools.RiskManager.Model.Data.Positions
{
	public class SummaryCalculatedEventArgs : EventArgs
	{
		private readonly PositionType m_PositionType;
		private readonly int m_NumberOfSummaryRows;

		public SummaryCalculatedEventArgs(PositionType type, int numberOfRows)
		{
			m_PositionType = type;
			m_NumberOfSummaryRows = numberOfRows;
		}

		public PositionType PositionType
		{
			get { return m_PositionType; }
		}

		public int NumberOfSummaryRows
		{
			get { return m_NumberOfSummaryRows; }
		}
	}
}
