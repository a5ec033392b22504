/*
 * Carries one immutable flag with the PositionsFiltered event, set at construction, that tells
 * whether a summary calculation caused the filtering.
 */
using System;

namespace EvtaTro.Tools.RiskManager.Model.Data.Positions
{
	public class PositionsFilteredEventArgs : EventArgs
	{
		private readonly bool m_IsFilteredBySummaryCalculation;

		public PositionsFilteredEventArgs(bool isFilteredBySummaryCalculation)
		{
			m_IsFilteredBySummaryCalculation = isFilteredBySummaryCalculation;
		}

		public bool IsFilteredBySummaryCalculation
		{
			get { return m_IsFilteredBySummaryCalculation; }
		}
	}
}
