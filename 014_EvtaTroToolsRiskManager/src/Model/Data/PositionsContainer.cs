using System;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.RiskManager.Model.Data.Positions;

namespace EvtaTro.Tools.RiskManager.Model.Data
{
	/// <summary>
	/// Keeps full and filtered lists of both real and what-if positions, plus their totals.
	/// </summary>
	public class PositionsContainer
	{
		private bool m_UpdatesSuspended;

		//This flag array is used for determining if a position should be updated automatically to Actual directly when simulated position greed happens. If value is true, then position is updated into Actual directly
		private bool[] m_PositionFlags = new bool[0];

		private readonly PositionCollection m_AllActual = new PositionCollection();
		private readonly PositionCollection m_Actual = new PositionCollection(true);
		private readonly PositionCollection m_AllSimulated = new PositionCollection();
		private readonly PositionCollection m_Simulated = new PositionCollection(true);

		public event EventHandler ActualCleared;
		public event EventHandler SimulatedCleared;

		public Position ActualTotal
		{
			get { return m_Actual.Total; }
		}
		public Position SimulatedTotal
		{
			get { return m_Simulated.Total; }
		}

		public bool[] PositionFlags
		{
			// Returns the live array, so writes by callers change the container's flags.
			get { return m_PositionFlags; }
		}

		public Position[] Actual
		{
			get { return m_Actual.ToArray(); }
		}
		public Position[] AllActual
		{
			get { return m_AllActual.ToArray(); }
		}
		public Position[] Simulated
		{
			get { return m_Simulated.ToArray(); }
		}
		public Position[] AllSimulated
		{
			get { return m_AllSimulated.ToArray(); }
		}

		/// <summary>
		/// This flag array is used for determining if a position should be updated automatically to Actual directly when simulated position greed happens. If value is true, then position is updated into Actual directly
		/// </summary>
		/// <param name="length"></param>
		public void InitializePositionFlags(int length)
		{
			// Discards all earlier flags; every new entry starts false.
			m_PositionFlags = new bool[length];
		}

		public void InitializeAllSimulated(Position[] positions)
		{
			// The filtered list is sized from the full list's length, so the full list is set up
			// first.
			m_AllSimulated.Initialize(positions);
			m_Simulated.Initialize(positions.Length);
		}

		public void InitializeAllActual(Position[] positions)
		{
			m_AllActual.Initialize(positions);
			m_Actual.Initialize(positions.Length);
		}

		public void AddActual(Position position)
		{
			m_Actual.Add(position);
		}
		public void AddSimulated(Position position)
		{
			m_Simulated.Add(position);
		}

		public void ClearSimulated()
		{
			// Listeners are told only after the list has been reset.
			m_Simulated.Initialize(0);
			OnClearSimulated();
		}

		public void ClearActual()
		{
			m_Actual.Initialize(0);
			OnClearActual();
		}

		public void ClearAllActual()
		{
			// Unlike ClearActual, this raises no event.
			m_AllActual.Initialize(0);
		}

		/// <summary>
		/// While suspended, the clear events are dropped, not queued, and are not raised again by
		/// ResumeUpdates.
		/// </summary>
		public void SuspendUpdates()
		{
			m_UpdatesSuspended = true;
		}

		public void ResumeUpdates()
		{
			m_UpdatesSuspended = false;
		}

		public void ResetSimulatedTotal(Position total)
		{
			m_Simulated.ResetTotal(total);
		}

		public void ResetActualTotal(Position total)
		{
			m_Actual.ResetTotal(total);
		}

		private void OnClearSimulated()
		{
			if (m_UpdatesSuspended)
			{
				return;
			}
			if (SimulatedCleared != null)
			{
				SimulatedCleared(this, EventArgs.Empty);
			}
		}

		private void OnClearActual()
		{
			if (m_UpdatesSuspended)
			{
				return;
			}
			if (ActualCleared != null)
			{
				ActualCleared(this, EventArgs.Empty);
			}
		}
	}
}
