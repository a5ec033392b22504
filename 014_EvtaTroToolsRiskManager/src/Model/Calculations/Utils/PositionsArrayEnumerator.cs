/*
 * Exposes the trader service's actual positions as a sequence that is fetched again each time it
 * is enumerated, with no caching in this class.
 */
using System.Collections;
using System.Collections.Generic;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;

namespace EvtaTro.Tools.RiskManager.Model.Calculations.Utils
{
	public class PositionsArrayEnumerator : IEnumerable<Position>
	{
		private readonly IEvtaTroTraderService m_Service;

		public PositionsArrayEnumerator(IEvtaTroTraderService service)
		{
			m_Service = service;
		}

		public IEnumerator<Position> GetEnumerator()
		{
			// Because this is an iterator method, the Ready check and the exception happen on the
			// first MoveNext, not when GetEnumerator is called.
			if (!m_Service.ActualPositions.Ready)
			{
				throw new System.ApplicationException("Can not enumerate positions if Ready is false.");
			}
			// Get is called once per enumeration, so each foreach sees a fresh result from the
			// service.
			var positions = m_Service.ActualPositions.Get();
			foreach (var position in positions)
			{
				yield return position;
			}
		}

		/// <summary>
		/// The non-generic enumerator reuses the generic one, so it has the same Ready check.
		/// </summary>
		IEnumerator IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}
	}
}
