/*
 * Wraps another calculations facade and forwards every event subscription, property read or write,
 * and method call to it without changing arguments or results. No code here adds work before or
 * after a forwarded call, so behaviour, exceptions and event timing are exactly those of the
 * wrapped facade. Because it implements the same interface, it can stand in wherever that
 * interface is expected.
 */
using System;
using EvtaTro.Tools.Common.Calculations;
using EvtaTro.Tools.RiskManager.Model.Data.Positions;

namespace EvtaTro.Tools.RiskManager.Model.Calculations
{
	public class FacadeWithLogging : IRiskManagerCalculationsFacade
	{
		/// <summary>
		/// The wrapped facade that receives every forwarded member; it is assigned once in the
		/// constructor.
		/// </summary>
		private readonly IRiskManagerCalculationsFacade m_Facade;

		/// <summary>
		/// The facade is stored as given, and every member goes through it, so it must be set for
		/// any member to work.
		/// </summary>
		public FacadeWithLogging(IRiskManagerCalculationsFacade facade)
		{
			m_Facade = facade;
		}

		/// <summary>
		/// The add and remove accessors attach handlers directly to the wrapped facade's event, so
		/// handlers are called with whatever sender and arguments that facade supplies.
		/// </summary>
		public event EventHandler<PositionsFilteredEventArgs> PositionsFiltered
		{
			add { m_Facade.PositionsFiltered += value; }
			remove { m_Facade.PositionsFiltered -= value; }
		}

		public event EventHandler<PositionCalculatedEventArgs> PositionCalculated
		{
			add { m_Facade.PositionCalculated += value; }
			remove { m_Facade.PositionCalculated -= value; }
		}

		public event EventHandler<TotalCalculatedEventArgs> TotalCalculated
		{
			add { m_Facade.TotalCalculated += value; }
			remove { m_Facade.TotalCalculated -= value; }
		}
		public event EventHandler<SummaryCalculatedEventArgs> SummaryCalculated
		{
			add { m_Facade.SummaryCalculated += value; }
			remove { m_Facade.SummaryCalculated -= value; }
		}
		/// <summary>
		/// Both position counts are read live from the wrapped facade on each access; nothing is
		/// cached here.
		/// </summary>
		public int NumberOfActualPositions
		{
			get { return m_Facade.NumberOfActualPositions; }
		}

		public int NumberOfSimulatedPositions
		{
			get { return m_Facade.NumberOfSimulatedPositions; }
		}

		public void SuspendFilterUpdates()
		{
			m_Facade.SuspendFilterUpdates();
		}

		public void ResumeFilterUpdates()
		{
			m_Facade.ResumeFilterUpdates();
		}

		public void FilterAll()
		{
			m_Facade.FilterAll();
		}

		public void ReadSimulatedPositions()
		{
			m_Facade.ReadSimulatedPositions();
		}

		public void ReadActualPositions()
		{
			m_Facade.ReadActualPositions();
		}

		public void CalculateSimulatedPosition(int index, EvtaTro.Tools.Common.Data.Position position)
		{
			m_Facade.CalculateSimulatedPosition(index, position);
		}
		public void CalculatePosition(EvtaTro.Tools.Common.Data.Position position)
		{
			m_Facade.CalculatePosition(position);
		}

		public void CalculatePositions()
		{
			m_Facade.CalculatePositions();
		}

		public void CalculateRisk()
		{
			m_Facade.CalculateRisk();
		}
		public NearByCalculator Calculator
		{
			get { return m_Facade.Calculator; }
		}
		public void SaveSimulatedPositions()
		{
			m_Facade.SaveSimulatedPositions();
		}

		/// <summary>
		/// Will raise SummaryCalculated for all types
		/// </summary>
		public void CalculateSummary()
		{
			m_Facade.CalculateSummary();
		}

		/// <summary>
		/// Will raise PositionCalculated
		/// Will raise TotalCalculated with isForPricing set to true
		/// Will raise LimitsChanged with isForPricing set to true
		/// </summary>
		public void CalculatePositionsForPricing()
		{
			m_Facade.CalculatePositionsForPricing();
		}

		/// <summary>
		/// This property is write-only here as in the wrapped facade; the value is passed straight
		/// to the wrapped facade's setter.
		/// </summary>
		public bool IsPricingActive
		{
			set { m_Facade.IsPricingActive = value; }
		}
	}
}
