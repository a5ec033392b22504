/*
 * Builds one set of calculation helpers around a shared info provider and routes calls to them.
 * The constructor creates the filterer first, passes it into the positions calculator, then passes
 * that calculator into the risk calculator, so all three share the same objects. Public events are
 * not stored here; subscriptions go directly to the filterer or the positions calculator. The
 * simulated file manager is created only by ReadSimulatedPositions, so that method must run before
 * NumberOfSimulatedPositions or SaveSimulatedPositions are used. Both read methods convert any
 * failure into an ApplicationException whose message names which read failed.
 */
using System;
using EvtaTro.Tools.Common.Calculations;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.Common;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.RiskManager.Model.Calculations.Utils;
using EvtaTro.Tools.RiskManager.Model.Calculations.Utils.Simulated;
using EvtaTro.Tools.RiskManager.Model.Data;
using EvtaTro.Tools.RiskManager.Model.Data.Positions;

namespace EvtaTro.Tools.RiskManager.Model.Calculations
{
	public class RiskManagerCalculationsFacade : IRiskManagerCalculationsFacade
	{
		private readonly PositionsFilterer m_PositionsFilterer;
		private readonly PositionsCalculator m_PositionsCalculator;
		private readonly PositionsReader m_PositionsReader;
		private readonly RiskCalculator m_RiskCalculator;
		private readonly IRiskManagerInfoProvider m_Info;
		/// <summary>
		/// Not readonly because ReadSimulatedPositions replaces it on every call; it stays null
		/// until the first successful construction there.
		/// </summary>
		private SimulatedFileManager m_SimulatedFileManager;

		public event EventHandler<PositionsFilteredEventArgs> PositionsFiltered
		{
			add { m_PositionsFilterer.PositionsFiltered += value; }
			remove { m_PositionsFilterer.PositionsFiltered -= value; }
		}

		public event EventHandler<PositionCalculatedEventArgs> PositionCalculated
		{
			add { m_PositionsCalculator.PositionCalculated += value; }
			remove { m_PositionsCalculator.PositionCalculated -= value; }
		}

		public event EventHandler<TotalCalculatedEventArgs> TotalCalculated
		{
			add { m_PositionsCalculator.TotalCalculated += value; }
			remove { m_PositionsCalculator.TotalCalculated -= value; }
		}
		public event EventHandler<SummaryCalculatedEventArgs> SummaryCalculated
		{
			add { m_PositionsCalculator.SummaryCalculated += value; }
			remove { m_PositionsCalculator.SummaryCalculated -= value; }
		}

		/// <summary>
		/// The order of construction matters: each helper must exist before it is passed as a
		/// constructor argument to the next one.
		/// </summary>
		public RiskManagerCalculationsFacade(IRiskManagerInfoProvider info, IEvtaTroTraderService evtaTroTraderService, ILanguageService languageService)
		{
			m_Info = info;
			m_PositionsFilterer = new PositionsFilterer(info);
			m_PositionsCalculator = new PositionsCalculator(info, m_PositionsFilterer, evtaTroTraderService, languageService);
			m_PositionsReader = new PositionsReader(info, evtaTroTraderService, languageService);
			m_RiskCalculator = new RiskCalculator(info, m_PositionsCalculator, evtaTroTraderService, languageService);
		}

		public int NumberOfActualPositions
		{
			get { return m_PositionsReader.NumberOfPositions; }
		}

		public int NumberOfSimulatedPositions
		{
			// Depends on m_SimulatedFileManager, so ReadSimulatedPositions has to have created it
			// first.
			get { return m_SimulatedFileManager.NumberOfPositions; }
		}

		public void CalculateSimulatedPosition(int index, EvtaTro.Tools.Common.Data.Position position)
		{
			m_PositionsCalculator.CalculateSimulatedPosition(index, position);
		}
		public void CalculatePosition(EvtaTro.Tools.Common.Data.Position position)
		{
			m_PositionsCalculator.CalculatePosition(position);
		}
		public void SuspendFilterUpdates()
		{
			m_PositionsFilterer.SuspendUpdates();
		}

		public void ResumeFilterUpdates()
		{
			m_PositionsFilterer.ResumeUpdates();
		}

		public void FilterAll()
		{
			m_PositionsFilterer.FilterAll();
		}

		public void CalculatePositions()
		{
			m_PositionsCalculator.CalculatePositions();
		}

		public void ReadActualPositions()
		{
			try
			{
				m_PositionsReader.ReadPositions();
			}
			catch (Exception ex)
			{
				// Any exception is wrapped, with the original kept as InnerException and its
				// message appended in parentheses, so callers only need to catch
				// ApplicationException.
				throw new ApplicationException(string.Format("Actual positions could not be read ({0})", ex.Message), ex);
			}
		}

		public void ReadSimulatedPositions()
		{
			try
			{
				// The simulated file path is built from the btAppDataFolder, btLogin and
				// btRiskManagerSimulatedFile entries in the application's appSettings;
				// AppSettings.Get returns null for a missing key.
				var myDocumentFilePathProvider = new MyDocumentsFilePathProvider(
					System.Configuration.ConfigurationManager.AppSettings.Get("btAppDataFolder"),
					System.Configuration.ConfigurationManager.AppSettings.Get("btLogin"),
					System.Configuration.ConfigurationManager.AppSettings.Get("btRiskManagerSimulatedFile"));
				// A new manager is created on every read with the current header symbols, so a
				// later save writes to the path resolved by the most recent read.
				m_SimulatedFileManager = new SimulatedFileManager(
					myDocumentFilePathProvider.FilePath,
					m_Info.HeaderSymbols);

				var positions = m_SimulatedFileManager.ReadPositions();
				
				// The loaded positions replace the simulated set held by the info provider.
				m_Info.Positions.InitializeAllSimulated(positions);
			}
			catch (Exception ex)
			{
				// Configuration lookups, path building and file reading all fall inside this try
				// block, so failures from any of them surface with this same message prefix.
				throw new ApplicationException(string.Format("Simulated positions could not be read ({0})", ex.Message), ex);
			}
		}

		public void CalculateRisk()
		{
			m_RiskCalculator.CalculateRisk();
		}

		public NearByCalculator Calculator
		{
			get { return m_RiskCalculator.Calculator; }
		}
		public void SaveSimulatedPositions()
		{
			// Writes the full simulated set, not just a filtered subset, back through the manager
			// created by the last ReadSimulatedPositions call.
			m_SimulatedFileManager.WritePositions(m_Info.Positions.AllSimulated);
		}

		/// <summary>
		/// Will raise SummaryCalculated for all types
		/// </summary>
		public void CalculateSummary()
		{
			m_PositionsCalculator.CalculateSummary();
		}

		/// <summary>
		/// Will raise PositionCalculated
		/// Will raise TotalCalculated with isForPricing set to true
		/// Will raise LimitsChanged with isForPricing set to true
		/// </summary>
		public void CalculatePositionsForPricing()
		{
			m_PositionsCalculator.CalculatePositionsForPricing();
		}

		public bool IsPricingActive
		{
			// Write-only; the flag is stored only on the positions calculator.
			set { m_PositionsCalculator.IsPricingActive = value; }
		}
	}
}
