/*
 * Keeps the state behind a risk manager screen and drives its calculations. The state covers the
 * header filter selections (symbol, office, customer, tenor, trade, instrument, risk data type,
 * volatility, date), tables of actual and simulated positions, a risk table, a risk graph, and
 * current/modified pricing settings. The constructor builds the repositories, settings view
 * models, containers and a logging-wrapped calculations facade that receives this instance as its
 * info provider. Setup must run afterwards to log in, load accounts and positions, create the
 * table views and decide the person type. Edits to simulated rows mutate positions and recalculate
 * them through the facade, and facade events write the results back into table rows and raise
 * property-change notifications. m_Status records which results are still valid, so tab switches
 * recompute only stale data, and a lock-guarded pending flag decides whether an account Update
 * event triggers a refresh.
 */
namespace EvtaTro.Tools.RiskManager.View.ViewModel
{
    using BridgeTraderInterfaces;

    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Linq;

    using FxBPricesInterfaces;

    using EvtaTro.Tools.Common.Calculations;
    using EvtaTro.Tools.Common.Data;
    using EvtaTro.Tools.Common.Interfaces;
    using EvtaTro.Tools.Common.Services.EvtaTroTrader;
    using EvtaTro.Tools.Common.Services.Language;
    using EvtaTro.Tools.Common.Services.Logging;
    using EvtaTro.Tools.Common.Services.Style;
    using EvtaTro.Tools.Common.UI.Controls.Settings;
    using EvtaTro.Tools.Common.UI.Data;
    using EvtaTro.Tools.Common.UI.Helpers;
    using EvtaTro.Tools.Common.ViewModel;
    using EvtaTro.Tools.RiskManager.Model.Calculations;
    using EvtaTro.Tools.RiskManager.Model.Calculations.Data;
    using EvtaTro.Tools.RiskManager.Model.Calculations.Utils;
    using EvtaTro.Tools.RiskManager.Model.Data;
    using EvtaTro.Tools.RiskManager.Model.Data.Positions;
    using EvtaTro.Tools.RiskManager.Model.Data.Scenario;
    using EvtaTro.Tools.RiskManager.View.Data;
    using EvtaTro.Tools.RiskManager.View.Utils;

    /// <summary>
    /// Passes itself to the calculations facade, the positions row updater and the order placer,
    /// which read the current header selections and containers back through the implemented
    /// interfaces.
    /// </summary>
    public class RiskManagerViewModel : ViewModelBase, IPositionsTableInfoProvider, IRiskManagerInfoProvider, IEditableTableViewModel
    {
        #region Constructors

        /// <summary>
        /// The order of these steps matters. Repositories come first so the selected tenor,
        /// customer and office fields are non-null. Settings view models must exist before the
        /// DoubleFormat setter writes into them. The scenario container must exist before
        /// CreateRiskTable reads its InitialScenarioCount.
        /// </summary>
        public RiskManagerViewModel(IEvtaTroTraderService evtaTroTraderService, ILanguageService languageService, IStyleService StyleService)
            : base(evtaTroTraderService, languageService)
        {
            InitializeRepositories();
            InitializeSettingsViewModel();

            // The facade gets this instance as its info provider and is stored only inside the
            // logging wrapper, so every facade call in this class goes through FacadeWithLogging.
            var c = new RiskManagerCalculationsFacade(this, evtaTroTraderService, languageService);
            m_Facade = new FacadeWithLogging(c);
            // Facade events are wired before any facade call, so position, total, summary and
            // filter results reach the table handlers.
            SubscribeToFacadeEvents();
            CreatePositionRowUpdater();

            CreatePositionsContainer();
            CreateScenariosContainer();
            // If SelectedSymbol is still null or has an empty symbol here, the simulated tenor
            // list holds only TenorRepository.Null.
            CreateSimulatedTenors();
            CreateRiskTable();
            
            // The color properties read m_Style on every get, and CreateTableViews copies those
            // colors into the table factory, so the style must be set before Setup runs.
            ResetStyle(StyleService);
        }

        #endregion

        /// <summary>
        /// Property-name strings passed to OnPropertyChanged; a view compares the name it receives
        /// against these constants to know what to re-read.
        /// </summary>
        public const string RiskManagerGraphProperty = "RiskManagerGraph";

        public const string SelectedTabProperty = "SelectedTab";
        public const string DoubleFormatProperty = "DoubleFormat";
        public const string GraphFormatProperty = "GraphFormat";

        public const string HeaderLastProperty = "HeaderLast";
        public const string HeaderCustomersProperty = "HeaderCustomers";
        public const string SelectedHeaderCustomerProperty = "SelectedHeaderCustomer";
        public const string HeaderOfficesProperty = "HeaderOffices";
        public const string SelectedHeaderOfficeProperty = "SelectedHeaderOffice";
        public const string HeaderTenorsProperty = "HeaderTenors";
        public const string SelectedHeaderTenorProperty = "SelectedHeaderTenor";
        public const string HeaderDateProperty = "HeaderDate";
        public const string ActualPositionsTableViewProperty = "ActualPositionsTableView";
        public const string SimulatedPositionsTableViewProperty = "SimulatedPositionsTableView";
        public const string CurrentPositionsTableViewProperty = "CurrentPositionsTableView";
        public const string ModifiedPositionsTableViewProperty = "ModifiedPositionsTableView";
        public const string HeaderVolatilityProperty = "HeaderVolatility";
        public const string IsEditableProperty = "IsEditable";
        public const string RiskTableProperty = "RiskTable";

        /// <summary>
        /// SelectedSymbolProperty is raised after a double-click on a summary row selects one
        /// specific symbol.
        /// </summary>
        public const string SelectedHeaderSymbolProperty = "SelectedHeaderSymbol";
        public const string SelectedSymbolProperty = "SelectedSymbol";

        /// <summary>
        /// Raised after an account Update event arrives while a refresh is pending and Refresh has
        /// run; the sender is this instance and the event arguments are null.
        /// </summary>
        public event EventHandler AccountUpdateRefreshDone;

        /// <summary>
        /// Visibility and enabled flags for the view; the tab update methods, SetCustomerList and
        /// the person-type logic all write into this single instance.
        /// </summary>
        private readonly RiskManagerLayout m_Layout = new RiskManagerLayout();

        private RiskManagerGraph m_RiskGraph;

        private PositionsTableView m_ActualPositionsTable;
        private PositionsTableView m_SimulatedPositionsTable;
        private PositionsTableView m_CurrentPositionsTable;
        private PositionsTableView m_ModifiedPositionsTable;

        private RiskTable m_RiskTable;

        private bool m_Loaded;
        private PersonType m_PersonType;
        private RiskManagerGraphType m_GraphType;
        /// <summary>
        /// Validity tracker for computed results. User actions call Invalidate, and the tab updates
        /// call OnPositionsRecalculated, OnRiskRecalculated or OnPositionsForPricingRecalculated so
        /// later tab switches can reuse results instead of recalculating.
        /// </summary>
        private readonly CalculationStatus m_Status = new CalculationStatus();
        /// <summary>
        /// Set in Setup from the server's date plus its time of day, and replaced by the date
        /// picker through UpdateHeaderVariable.
        /// </summary>
        private DateTime m_SelectedHeaderDate;
        private RiskDataTypeData[] m_HeaderRiskDataTypes;
        private RiskDataTypeData m_SelectedHeaderRiskDataType;
        private TradeData m_SelectedHeaderTrade;
        private TradeData[] m_HeaderTrades;
        private InstrumentData[] m_HeaderInstruments;
        private InstrumentData m_SelectedHeaderInstrument;
        private TenorData[] m_HeaderTenors;
        private TenorData m_SelectedHeaderTenor;
        private TenorData[] m_SimulatedTenors;
        private SymbolData[] m_SimulatedSymbols;
        private bool m_HeaderLastChecked;
        private bool m_HeaderPendingChecked;
        private double m_HeaderVolatility;
        private CustomerData[] m_HeaderCustomers;
        private CustomerData m_SelectedHeaderCustomer;
        private OfficeData[] m_HeaderOffices;
        private OfficeData m_SelectedHeaderOffice;
        /// <summary>
        /// Maps an office number to the customer numbers visible under it; filled from the trader
        /// service's AllCustomerList and used by Setup to count accounts and by SetCustomerList to
        /// build the customer combo.
        /// </summary>
        private Dictionary<long, long[]> m_VisibleCustomers;
        /// <summary>
        /// When this holds more than one entry, SetCustomerList keeps the current office and
        /// customer selection and the office combo is shown.
        /// </summary>
        private accountInfoStruct[] m_VisibleOffices;
        private RiskManagerTab m_SelectedTab;
        private DoubleFormat m_DoubleFormat;
        private double m_HeaderLast;

        private PositionsContainer m_Positions;
        private ScenarioContainer m_Scenarios;

        /// <summary>
        /// Guards only m_AccountRefreshPending, through the AccountRefreshPending property.
        /// </summary>
        private readonly object m_RefreshLock = new object();

        private readonly FacadeWithLogging m_Facade;
        private PositionsTableRowUpdater m_PositionRowUpdater;

        private RiskManagerStyle m_Style;
        private TenorRepository m_TenorRepository;
        private CustomerRepository m_CustomerRepository;
        private OfficeRepository m_OfficeRepository;
        private SymbolRepository m_SymbolRepository;
        private SettingsViewModel m_ModifiedSettingsViewModel;
        private SettingsViewModel m_CurrentSettingsViewModel;
        private RiskManagerOrderPlacer m_OrderPlacer;
        /// <summary>
        /// Set by UpdatePricingTab when the symbol's best-price option feeds lack "0"; it makes
        /// PricingTabContentHiddenMessage return the not-applicable text.
        /// </summary>
        private bool m_IsPriceTabHiddenFor_No_Model_0_Symbol;

        /// <summary>
        /// The account object whose Update event this instance listens to; SetupAccountObject
        /// replaces it and moves the subscription, and OnRefreshClick and customer changes call
        /// Reload on it.
        /// </summary>
        public IBTAccount mAccount;

        public IBTAccount BaseAccount { get { return mAccount; } }

        /// <summary>
        /// True while a reload has been requested and its Update event has not yet been handled;
        /// Update events arriving while it is false are ignored.
        /// </summary>
        private bool m_AccountRefreshPending;

        private bool AccountRefreshPending
        {
            get
            {
                lock (m_RefreshLock)
                {
                    return m_AccountRefreshPending;
                }
            }
            set
            {
                lock (m_RefreshLock)
                {
                    m_AccountRefreshPending = value;
                }
            }
        }

        /// <summary>
        /// Runs on the account object's Update event. It refreshes only when a reload was
        /// requested, then notifies AccountUpdateRefreshDone subscribers.
        /// </summary>
        private void RiskManagerViewModel_AccountUpdate(accountUpdateEventArgs e)
        {
            if (!AccountRefreshPending) { return; }
            // Refresh clears the pending flag in its finally block, so a further Update event does
            // nothing until another reload is requested.
            Refresh();
            // Copying the delegate to a local before the null check means the invoked list cannot
            // become null between the check and the call.
            EventHandler handler = AccountUpdateRefreshDone;
            if (handler != null)
            {
                handler(this, null);
            }
        }

        public RiskManagerLayout Layout
        {
            get { return m_Layout; }
        }

        public double HeaderLast
        {
            get { return m_HeaderLast; }
            private set
            {
                m_HeaderLast = value;
                OnPropertyChanged(HeaderLastProperty);
            }
        }

        public DoubleFormat GraphFormat { get; private set; }

        /// <summary>
        /// The setter forwards the format to both settings view models, which must already exist
        /// (they are created in the constructor).
        /// </summary>
        public DoubleFormat DoubleFormat
        {
            get { return m_DoubleFormat; }
            private set
            {
                m_DoubleFormat = value;
                CurrentSettingsViewModel.DoubleFormat = value;
                ModifiedSettingsViewModel.DoubleFormat = value;
                OnPropertyChanged(DoubleFormatProperty);
            }
        }

        public RiskManagerTab SelectedTab
        {
            get { return m_SelectedTab; }
            private set
            {
                m_SelectedTab = value;
                OnPropertyChanged(SelectedTabProperty);
            }
        }

        public PositionsTableView ActualPositionsTableView
        {
            get { return m_ActualPositionsTable; }
        }

        public PositionsTableView SimulatedPositionsTableView
        {
            get { return m_SimulatedPositionsTable; }
        }

        public PositionsTableView CurrentPositionsTableView
        {
            get { return m_CurrentPositionsTable; }
        }

        public PositionsTableView ModifiedPositionsTableView
        {
            get { return m_ModifiedPositionsTable; }
        }

        public RiskTable RiskTable
        {
            get { return m_RiskTable; }
        }

        /// <summary>
        /// Builds a new array on each get with labels from LanguageService, so the labels follow
        /// the current culture; Types.NULL maps to an empty caption for the unset state.
        /// </summary>
        public LookUpEditItem<Types>[] TypesItems
        {
            get
            {
                return new[]
                           {
                               new LookUpEditItem<Types>(Types.NULL, string.Empty),
                               new LookUpEditItem<Types>(Types.CALL, LanguageService.GetString("lbl.order.type.call")),
                               new LookUpEditItem<Types>(Types.PUT, LanguageService.GetString("lbl.order.type.put")),
                               new LookUpEditItem<Types>(Types.CASH, LanguageService.GetString("lbl.order.type.cash")),
                               new LookUpEditItem<Types>(Types.FORWARD,
                                                         LanguageService.GetString("lbl.order.type.forward"))
                           };
            }
        }

        /// <summary>
        /// Same pattern as TypesItems: a fresh, localized array per get, with BuySell.NULL shown as
        /// empty text.
        /// </summary>
        public LookUpEditItem<BuySell>[] BuySellItems
        {
            get
            {
                return new[]
                           {
                               new LookUpEditItem<BuySell>(BuySell.NULL, string.Empty),
                               new LookUpEditItem<BuySell>(BuySell.BUY, LanguageService.GetString("lbl.order.buy")),
                               new LookUpEditItem<BuySell>(BuySell.SELL, LanguageService.GetString("lbl.order.sell"))
                           };
            }
        }

        /// <summary>
        /// Returns the simulated-grid tenors (Null plus the symbol's configured tenors), not the
        /// header tenor list held in m_HeaderTenors.
        /// </summary>
        public TenorData[] Tenors { get { return m_SimulatedTenors; } }

        public Color CurrentColor { get { return m_Style.currentColor.ToCLRColor(); } }

        public Color ModifiedColor { get { return m_Style.modifiedColor.ToCLRColor(); } }

        public Color ColorActual { get { return m_Style.colorActual.ToCLRColor(); } }

        public Color ColorCombined { get { return m_Style.colorCombined.ToCLRColor(); } }

        public Color ColorSimulated { get { return m_Style.colorSimulated.ToCLRColor(); } }

        /// <summary>
        /// Alias of the base class Symbols array, so the header combo and the base selection logic
        /// share one list.
        /// </summary>
        public SymbolData[] HeaderSymbols { get { return Symbols; } }

        public SymbolData[] GridSymbols { get { return m_SimulatedSymbols; } }

        public DateTime HeaderDate { get { return m_SelectedHeaderDate; } }

        public double HeaderVolatility
        {
            get
            {
                return m_HeaderVolatility;
            }
            set
            {
                m_HeaderVolatility = value;
                OnPropertyChanged(HeaderVolatilityProperty);
            }
        }

        public TenorData[] HeaderTenors
        {
            get { return m_HeaderTenors; }
            private set
            {
                m_HeaderTenors = value;
                OnPropertyChanged(HeaderTenorsProperty);
            }
        }

        public TenorData SelectedHeaderTenor
        {
            get { return m_SelectedHeaderTenor; }
            private set
            {
                m_SelectedHeaderTenor = value;
                OnPropertyChanged(SelectedHeaderTenorProperty);
            }
        }

        public TradeData[] HeaderTrades { get { return m_HeaderTrades; } }

        public InstrumentData[] HeaderInstruments { get { return m_HeaderInstruments; } }

        public RiskDataTypeData[] HeaderRiskDataTypes { get { return m_HeaderRiskDataTypes; } }

        public SymbolData SelectedHeaderSymbol { get { return SelectedSymbol; } }

        /// <summary>
        /// Returns -1 when All or Summary is selected; UpdatePositionsTableSymbolPrecision passes
        /// this value on unchanged to all four tables.
        /// </summary>
        public Int32 SelectedSymbolDecimalPlaces
        {
            get
            {
                if (IsRealSymbolSelected)
                {
                    return m_EvtaTroTraderService.GetDecimalPlaces(SelectedSymbol.Symbol);
                }
                return -1;
            }
        }

        public TradeData SelectedHeaderTrade { get { return m_SelectedHeaderTrade; } }
        /// <summary>
        /// IncludeActual is false only when the trade selection is exactly Simulated, and
        /// IncludeSimulated is false only when it is exactly Actual; every combined choice, such as
        /// ActualSimulated, includes both. m_SelectedHeaderTrade is first set in SetupTrades during
        /// Setup.
        /// </summary>
        Boolean IRiskManagerInfoProvider.IncludeActual { get { return !(m_SelectedHeaderTrade.Value == Model.Data.Trade.Simulated); } }
        Boolean IRiskManagerInfoProvider.IncludeSimulated { get { return !(m_SelectedHeaderTrade.Value == Model.Data.Trade.Actual); } }

        public InstrumentData SelectedHeaderInstrument { get { return m_SelectedHeaderInstrument; } }

        public RiskDataTypeData SelectedHeaderRiskDataType { get { return m_SelectedHeaderRiskDataType; } }

        public SettingsViewModel CurrentSettingsViewModel { get { return m_CurrentSettingsViewModel; } }

        public SettingsViewModel ModifiedSettingsViewModel { get { return m_ModifiedSettingsViewModel; } }

        public CustomerData[] HeaderCustomers
        {
            get { return m_HeaderCustomers; }
            private set
            {
                m_HeaderCustomers = value;
                OnPropertyChanged(HeaderCustomersProperty);
            }
        }

        public CustomerData SelectedHeaderCustomer
        {
            get { return m_SelectedHeaderCustomer; }
            private set
            {
                m_SelectedHeaderCustomer = value;
                OnPropertyChanged(SelectedHeaderCustomerProperty);
            }
        }

        public OfficeData[] HeaderOffices
        {
            get { return m_HeaderOffices; }
            private set
            {
                m_HeaderOffices = value;
                OnPropertyChanged(HeaderOfficesProperty);
            }
        }

        public OfficeData SelectedHeaderOffice
        {
            get { return m_SelectedHeaderOffice; }
            private set
            {
                m_SelectedHeaderOffice = value;
                OnPropertyChanged(SelectedHeaderOfficeProperty);
            }
        }

        public IEnumerable<KeyValuePair<long, long[]>> VisibleCustomers
        {
            get { return m_VisibleCustomers; }
        }

        /// <summary>
        /// Compares the selection with the repository's Blank instance; Blank is the initial
        /// selection and the fallback whenever SetCustomerList finds no matching customer.
        /// </summary>
        public bool IsBlankCustomerSelected
        {
            get { return m_SelectedHeaderCustomer == m_CustomerRepository.Blank; }
        }

        public bool IsBlankOfficeSelected
        {
            get { return m_SelectedHeaderOffice == m_OfficeRepository.Blank; }
        }

        /// <summary>
        /// Resolves the customer for margin display. A real selected customer gives its number as
        /// text; otherwise a Customer person type gives the logged-in user's ID. Any other case
        /// gives an empty string, which makes RequiredMarginVisible false.
        /// </summary>
        public string ActiveCustomer
        {
            get
            {
                if (m_SelectedHeaderCustomer.IsRealCustomer) { return SelectedHeaderCustomer.Value.ToString(); }
                
                if (m_PersonType == PersonType.Customer)
                {
                    return m_EvtaTroTraderService.BridgeTrader.UserID;
                }
                
                return string.Empty;
            }
        }

        public RiskManagerGraphType SelectedGraphType
        {
            get { return m_GraphType; }
        }

        public Color ConstantLineColor { get { return m_Style.constantLineColor.ToCLRColor(); } }

        public Color OneSigmaStripColor { get { return m_Style.oneSigmaStripColor.ToCLRColor(); } }

        public Color TwoSigmaStripColor { get { return m_Style.twoSigmaStripColor.ToCLRColor(); } }

        public Color ThreeSigmaStripColor { get { return m_Style.threeSigmaStripColor.ToCLRColor(); } }

        public RiskManagerGraph RiskManagerGraph
        {
            get { return m_RiskGraph; }
            private set
            {
                m_RiskGraph = value;
                OnPropertyChanged(RiskManagerGraphProperty);
            }
        }

        public Int32[] RiskMarkedRows
        {
            // Returns a new array on each get holding the fixed row indexes 9 and 10.
            get { return new[] { 9, 10 }; }
        }

        public PersonType PersonType { get { return m_PersonType; } }

        public Settings ModifiedSettings { get { return m_ModifiedSettingsViewModel.Settings; } }

        public PositionsContainer Positions { get { return m_Positions; } }

        public ScenarioContainer Scenarios { get { return m_Scenarios; } }

        public Boolean CheckBoxLastChecked { get { return m_HeaderLastChecked; } }

        public Boolean CheckBoxPendingChecked { get { return m_HeaderPendingChecked; } }

        public Boolean IsRealSymbolSelected { get { return IsRealSymbol(SelectedSymbol); } }

        public Boolean IsSummarySymbolSelected { get { return SelectedSymbol == m_SymbolRepository.Summary; } }

        public Boolean RequiredMarginVisible { get { return IsRealSymbolSelected && !string.IsNullOrEmpty(ActiveCustomer); } }

        /// <summary>
        /// False only for Summary; All and any real symbol leave the grid editable.
        /// </summary>
        public Boolean IsEditable { get { return SelectedSymbol != m_SymbolRepository.Summary; } }

        /// <summary>
        /// DateTime.Today is local midnight, and ToUniversalTime shifts it before formatting. For
        /// example, at UTC+2 it becomes 22:00 on the previous day, and that date is what is shown.
        /// </summary>
        public String LegendTodayText { get { return DateTime.Today.ToUniversalTime().ToShortDateString(); } }

        public String LegendDateText { get { return HeaderDate.ToShortDateString(); } }

        public SymbolRepository SymbolRepository { get { return m_SymbolRepository; } }

        public String PositionsTabContentHiddenMessage
        {
            get
            {
                return LanguageService.GetString("message.choose.customer.risk.analysis.titlecase");
            }
        }

        /// <summary>
        /// The missing-customer message wins over the missing-symbol message, because the tab is
        /// also hidden when the customer is blank.
        /// </summary>
        public String RiskTableTabContentHiddenMessage
        {
            get
            {
                if (IsBlankCustomerSelected)
                {
                    return LanguageService.GetString("message.choose.customer.risk.analysis.titlecase");
                }

                return LanguageService.GetString("message.choose.symbol.risk.analysis.titlecase");
            }
        }

        public String RiskGraphTabContentHiddenMessage
        {
            get
            {
                if (IsBlankCustomerSelected)
                {
                    return LanguageService.GetString("message.choose.customer.risk.analysis.titlecase");
                }

                return LanguageService.GetString("message.choose.symbol.risk.analysis.titlecase");
            }
        }

        /// <summary>
        /// Message priority: first, the symbol has no "0" option feed; then, the customer is blank;
        /// otherwise, the message asks for a symbol and tenor.
        /// </summary>
        public String PricingTabContentHiddenMessage
        {
            get
            {
                if (m_IsPriceTabHiddenFor_No_Model_0_Symbol)
                {
                    return LanguageService.GetString("lbl.no.applicable");
                }
                if (IsBlankCustomerSelected)
                {
                    return LanguageService.GetString("message.choose.customer.pricing.analysis.titlecase");
                }

                return LanguageService.GetString("message.choose.symbol.tenor.pricing.analysis.titlecase");
            }
        }

        #region Public methods

        /// <summary>
        /// Loads everything the screen needs after construction. m_Loaded stays false until every
        /// step succeeds, and while it is false SetCustomerList, SetTenorList, ShowSummary and
        /// OnPersonTypeChanged do nothing. An exception in any step is logged by the outer catch,
        /// and the symbol selection still runs afterwards.
        /// </summary>
        public void Setup()
        {
            m_Loaded = false;
            try
            {
                m_EvtaTroTraderService.Login();
                UpdateVisibleAccounts();
                SetupOrderPlacer();
                SetupWindowTitle();
                SetupSymbols(m_SymbolRepository.Summary, m_SymbolRepository.All);
                // Only runs when there are more than two symbols, passing one less than the symbol
                // count; for example, five symbols give 4.
                if (Symbols.Length > 2)
                {
                    m_Positions.InitializePositionFlags(Symbols.Length - 1);
                }
                // Needs the Symbols array set just above, because the simulated list is built from
                // its real symbols.
                CreateSimulatedSymbols();

                // Each read has its own try block, so a failure reading actual positions still
                // lets simulated positions load; the error is logged and shown, and Setup
                // continues.
                try
                {
                    m_Facade.ReadActualPositions();
                }
                catch (Exception ex)
                {
                    LoggingService.Instance.Log(ex, true);
                    InvokeShowMessage(
                        GetErrorReadingPositionsMessage(ex),
                        WindowTitle);
                }

                try
                {
                    m_Facade.ReadSimulatedPositions();
                }
                catch (Exception ex)
                {
                    LoggingService.Instance.Log(ex, true);
                    InvokeShowMessage(
                        GetErrorReadingPositionsMessage(ex),
                        WindowTitle);
                }
                // The table views are sized from the counts the facade reports after the two
                // reads, so this must follow them.
                CreateTableViews(m_Facade.NumberOfActualPositions, m_Facade.NumberOfSimulatedPositions);

                // Person type: a dealer if the service says so. Otherwise the customer numbers
                // across all offices are counted: more than one gives NonDealerMultipleAccounts;
                // otherwise a trader becomes Customer with an account object for their own user
                // ID; otherwise exactly one account gives NonDealerMultipleAccounts. For example,
                // {10: [1, 2]} gives 2 accounts. With zero accounts and a non-trader, m_PersonType
                // keeps its previous value.
                if (m_EvtaTroTraderService.IsBTPTDealer)
                {
                    m_PersonType = PersonType.Dealer;
                }
                else
                {
                    Int32 numberOfAccounts = m_VisibleCustomers.Values.Sum(l => l.Length);
                    if (numberOfAccounts > 1)
                    {
                        m_PersonType = PersonType.NonDealerMultipleAccounts;
                    }
                    else if (m_EvtaTroTraderService.BridgeTrader.PersonType ==
                        BridgeTraderPersonTypes.Trader)
                    {
                        m_PersonType = PersonType.Customer;
                        // Convert.ToInt64 throws for a non-numeric user ID; the outer catch then
                        // logs it and m_Loaded stays false.
                        SetupAccountObject(Convert.ToInt64(m_EvtaTroTraderService.BridgeTrader.UserID));
                        mAccount.Reload();
                    }
                    else if (numberOfAccounts == 1)
                    {
                        m_PersonType = PersonType.NonDealerMultipleAccounts;
                    }
                }

                // Only a dealer turns on pricing in the facade.
                if (m_PersonType == PersonType.Dealer)
                {
                    m_Facade.IsPricingActive = true;
                }
                // Only the Customer and NonDealerMultipleAccounts types change the radio group,
                // pricing tab and customer combo; the dealer keeps the layout defaults. The office
                // combo is set for every type.
                UpdateLayoutAccordingToPersonType();

                // The header date, trade, instrument and risk-data-type lists are filled here,
                // each defaulting to its first entry, before m_Loaded becomes true.
                SetSelectedHeaderDate();
                SetupTrades();
                SetupInstruments();
                SetupRiskDataTypes();
                m_Loaded = true;
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
            }

            // Runs even when Setup failed. It invalidates the status and runs OnSymbolSelectedCore
            // with header updates, whose customer and tenor lists fill only when m_Loaded is true.
            OnSymbolSelected(SelectedSymbol);
        }

        /// <summary>
        /// Replaces the style object; the color properties read it on each get, so later gets
        /// return the new colors.
        /// </summary>
        public void ResetStyle(IStyleService styleService)
        {
            m_Style = styleService.CreateStyle<RiskManagerStyle>();
        }

        /// <summary>
        /// Relies on the enum order: every PositionsTableColumns value from Symbol through
        /// ProductSysCode inclusive is editable.
        /// </summary>
        public Boolean CanEditColumn(PositionsTableColumns column)
        {
            return column >= PositionsTableColumns.Symbol && column <= PositionsTableColumns.ProductSysCode;
        }

        /// <summary>
        /// Decides whether a cell may enter edit mode and which editor to show. columnToFocus is
        /// set only when the row has no real symbol, to send the user to the Symbol cell first.
        /// </summary>
        public Boolean CanEditRowCell(PositionsTableRow row, PositionsTableColumns column, out EditorProperties properties, out PositionsTableColumns? columnToFocus)
        {
            columnToFocus = null;
            properties = null;

            if (row == null) { return false; }

            // A row without a real symbol (no index, a negative index, All or Summary) accepts
            // edits only in its Symbol column.
            if (!IsRealSymbol(row.Symbol) && column != PositionsTableColumns.Symbol)
            {
                columnToFocus = PositionsTableColumns.Symbol;
                return false;
            }

            // Cash and forward rows have no strike, so their Strike cell stays read-only.
            if ((row.Type == Types.CASH || row.Type == Types.FORWARD) && column == PositionsTableColumns.Strike)
            {
                return false;
            }

            // This may be null for an editable column that has no special editor (the default
            // branch of GetShowingEditorProperties).
            properties = GetShowingEditorProperties(row, column);

            return true;
        }

        /// <summary>
        /// Rebuilds the graph from the existing scenarios without invalidating or recalculating
        /// risk; only the series type changes.
        /// </summary>
        public void OnGraphTypeSelected(RiskManagerGraphType type)
        {
            m_GraphType = type;
            UpdateRiskGraph();
        }

        /// <summary>
        /// Stores the tab in the field directly, so no SelectedTab change notification is raised
        /// here. The tab refresh runs between SuspendFilterUpdates and ResumeFilterUpdates, and the
        /// finally block keeps the pair balanced if a calculation throws.
        /// </summary>
        public void OnTabSelected(RiskManagerTab selectedTab)
        {
            m_SelectedTab = selectedTab;
            try
            {
                m_Facade.SuspendFilterUpdates();
                switch (selectedTab)
                {
                    case RiskManagerTab.Positions:
                        UpdatePositionsTab();
                        break;
                    case RiskManagerTab.RiskTable:
                        UpdateRiskTableTab();
                        break;
                    case RiskManagerTab.RiskGraph:
                        UpdateRiskGraphTab();
                        break;
                    case RiskManagerTab.Pricing:
                        UpdatePricingTab();
                        break;
                }
            }
            finally
            {
                m_Facade.ResumeFilterUpdates();
            }
        }

        /// <summary>
        /// Each call creates a new filter bound to the shared symbol repository;
        /// isForSummaryCalculation is passed through unchanged.
        /// </summary>
        public ISymbolFilter CreateSymbolFilterFor(SymbolData symbol, Boolean isForSummaryCalculation)
        {
            return new SymbolFilter(symbol, m_SymbolRepository, isForSummaryCalculation);
        }

        /// <summary>
        /// Invalidates every cached result, stores the changed value through UpdateHeaderVariable,
        /// then reacts according to which control changed. An unlisted component throws in
        /// UpdateHeaderVariable before this switch is reached.
        /// </summary>
        public void OnHeaderFilterChanged(HeaderFilter filter, HeaderFilterComponent sender)
        {
            m_Status.Invalidate();
            UpdateHeaderVariable(sender, filter);

            switch (sender)
            {
                // UpdateHeaderVariable has already reset the customer to Blank, so the rebuilt
                // customer list starts with no customer chosen.
                case HeaderFilterComponent.OfficeCombo:
                    SetCustomerList();
                    break;
                case HeaderFilterComponent.TradeCombo:
                case HeaderFilterComponent.InstrumentCombo:
                case HeaderFilterComponent.CustomerCombo:
                case HeaderFilterComponent.PendingCheckBox:
                    // Choosing a real customer with no actual positions loaded (for example, right
                    // after SetupAccountObject cleared them for a new account) requests an account
                    // reload instead of filtering. The resulting Update event runs Refresh because
                    // the pending flag is set.
                    if (sender == HeaderFilterComponent.CustomerCombo && !IsBlankCustomerSelected && m_Positions.AllActual.Length == 0)
                    {
                        ShowWorking();
                        AccountRefreshPending = true;
                        mAccount.Reload();
                    }
                    else
                    {
                        FilterPositions();
                    }
                    break;
                case HeaderFilterComponent.TenorCombo:
                    OnTenorHeaderFilterChanged();
                    break;
                // The Last checkbox and the date picker only change how the current tab is
                // computed, so the tab is simply recomputed.
                case HeaderFilterComponent.LastCheckBox:
                case HeaderFilterComponent.DateTimePicker:
                    OnTabSelected(SelectedTab);
                    break;
                // On the Pricing tab, the tenor handling (filtering, settings and pricing
                // recalculation) runs first; positions are then filtered again for every tab.
                case HeaderFilterComponent.VolatilityTextBox:
                    if (SelectedTab == RiskManagerTab.Pricing)
                    {
                        OnTenorHeaderFilterChanged();
                    }

                    FilterPositions();
                    break;
                case HeaderFilterComponent.RiskDataTypeCombo:
                    OnRiskDataTypeChanged();
                    break;
                default:
                    throw new ApplicationException("Header filter not supported: " + sender);
            }
        }

        /// <summary>
        /// Applies a buy/sell choice to simulated row rowIndex. NULL clears the side and zeroes the
        /// filled price. A side seeds a zero filled price with the current Offset. After the first
        /// calculation, the Offset it left is copied into FilledPrice and the row is calculated
        /// again, so the filled price follows the new offset.
        /// </summary>
        public void OnBuySellChanged(Int32 rowIndex, BuySell buySell)
        {
            m_Status.Invalidate();

            var position = m_Positions.Simulated[rowIndex];
            if (buySell == BuySell.NULL)
            {
                position.BuySell = string.Empty;
                position.FilledPrice = 0;
            }
            else
            {
                position.BuySell = buySell.ToString();
                if (position.FilledPrice == 0)
                {
                    position.FilledPrice = position.Offset;
                }
            }
            m_Facade.CalculateSimulatedPosition(rowIndex, position);

            if (buySell != BuySell.NULL)
            {
                position.FilledPrice = position.Offset;
                m_Facade.CalculateSimulatedPosition(rowIndex, position);
            }
            UpdateOrderPlacer();
        }

        /// <summary>
        /// Applies a symbol choice to simulated row rowIndex. A bad index is logged and ignored. A
        /// null symbol (used after orders are placed) or an empty symbol on a row that had one
        /// clears the row: its values are zeroed, a clone is stored in AllSimulated under its
        /// OrderNumber, and the symbol view is refreshed without resetting header filters or
        /// modified settings.
        /// </summary>
        public void OnSymbolChanged(Int32 rowIndex, SymbolData symbol)
        {
            Position position;
            try
            {
                position = m_Positions.Simulated[rowIndex];
            }
            catch (Exception ex)
            {
                position = null;
                LoggingService.Instance.Log("[RiskManagerViewModel.OnSymbolChanged] Error in getting simulated position (index " + rowIndex + "): " + ex.ToString());
            }
            if (position == null) { return; }

            m_Status.Invalidate();

            // True only when the row moves from a non-empty symbol to none; for example, ""
            // replacing a set symbol clears it, while "" replacing "" does not.
            var clearPosition = (symbol == null || string.IsNullOrEmpty(symbol.Symbol))
                                && !string.IsNullOrEmpty(position.Symbol);
            
            if (symbol != null)
            {
                position.Product = symbol.DisplayText;
                position.Symbol = symbol.Symbol;
            }
            else
            {
                position.Product = "";
                position.Symbol = "";
            }
            if (clearPosition)
            {
                PositionClearer.SetZerosForPosition(position);

                m_Positions.AllSimulated[position.OrderNumber] = position.Clone();
                OnSymbolSelectedCore(false, false);
            }

            // Two-pass calculation, as in the other edit handlers: calculate, copy the resulting
            // Offset into FilledPrice, then calculate again.
            m_Facade.CalculateSimulatedPosition(rowIndex, position);
            position.FilledPrice = position.Offset;
            m_Facade.CalculateSimulatedPosition(rowIndex, position);

            UpdateOrderPlacer();
        }

        /// <summary>
        /// A real tenor sets the caption and tenor name, turns a cash row into a call, and snaps
        /// the strike to the default for that tenor. A non-real tenor (the Null entry) strips the
        /// expiry to DateTime.MinValue and makes the row cash.
        /// </summary>
        public void OnTenorChanged(Int32 rowIndex, TenorData Tenor)
        {
            m_Status.Invalidate();

            var position = m_Positions.Simulated[rowIndex];
            if (Tenor.IsRealTenor)
            {
                position.Tenor = Tenor.Caption;
                position.SetTenorName(Tenor.TenorName);

                if (position.IsCash())
                {
                    position.SetCall();
                }

                UpdatePositionStrike(Tenor, position);
            }
            else
            {
                position.Tenor = string.Empty;
                position.Expiry = DateTime.MinValue;
                position.SetCash();
            }
            m_Facade.CalculateSimulatedPosition(rowIndex, position);
            position.FilledPrice = position.Offset;
            m_Facade.CalculateSimulatedPosition(rowIndex, position);

            UpdateOrderPlacer();
        }

        /// <summary>
        /// Date overload. It uses the matching simulated tenor when one has this expiry, otherwise
        /// an ad-hoc TenorData whose caption is the date in the option-sheet pattern.
        /// </summary>
        public void OnTenorChanged(Int32 rowIndex, DateTime Tenor)
        {
            var tenorData = GetTenorDataByValue(Tenor);
            if (tenorData == null) { tenorData = new TenorData(LanguageService.FormatDate(Tenor, LanguageService.GetString("other.format.option.sheet.date.pattern")), Tenor); }
            OnTenorChanged(rowIndex, tenorData);
        }

        /// <summary>
        /// The edit mode is chosen from the row's quantity alone, through GetTenorEditMode.
        /// </summary>
        public LookUpDateEditMode TenorEditMode(Int32 rowIndex)
        {
            var position = m_Positions.Simulated[rowIndex];
            
            return GetTenorEditMode(position.Qty);
        }

        /// <summary>
        /// Changing the type discards the filled price and offset. A non-cash row with no tenor
        /// gets the earliest real simulated tenor; for example, tenors expiring in March and
        /// January give January. Its strike is then snapped to the default.
        /// </summary>
        public void OnTypeChanged(Int32 rowIndex, Types type)
        {
            m_Status.Invalidate();

            var position = m_Positions.Simulated[rowIndex];
            
            position.FilledPrice = 0;
            position.Offset = 0;
            
            position.PosType = type == Types.NULL ? string.Empty : type.ToString();
            
            if (!position.IsCash())
            {
                if (position.Tenor == string.Empty)
                {
                    // Where never returns null, so the Count check is what skips a list holding
                    // only the Null tenor.
                    var tenors = m_SimulatedTenors.Where(t => t.IsRealTenor);
                    if (tenors != null && tenors.Count() > 0)
                    {
                        var tenor = tenors.OrderBy(t => t.Value).First();
                        position.TenorName = tenor.TenorName;
                        position.Expiry = tenor.Value;
                        position.Tenor = LanguageService.FormatDate(position.Expiry, LanguageService.GetString("other.format.option.sheet.date.pattern"));
                    }
                }

                UpdatePositionStrike(position);
            }
            m_Facade.CalculateSimulatedPosition(rowIndex, position);
            position.FilledPrice = position.Offset;
            m_Facade.CalculateSimulatedPosition(rowIndex, position);

            UpdateOrderPlacer();
        }

        /// <summary>
        /// The old quantity is passed along so UpdatePositionOnConfigChange sees the change and
        /// recalculates even if expiry and strike stay the same.
        /// </summary>
        public void OnQuantityChanged(Int32 rowIndex, Int32 quantity)
        {
            m_Status.Invalidate();

            var position = m_Positions.Simulated[rowIndex];
            var oldQuantity = position.Qty;
            position.Qty = quantity;

            UpdatePositionOnConfigChange(rowIndex, position, oldQuantity);

            UpdateOrderPlacer();
        }

        /// <summary>
        /// A typed filled price is kept as entered: one calculation, with no copy of Offset into
        /// FilledPrice.
        /// </summary>
        public void OnFilledPriceChanged(Int32 rowIndex, Double filled)
        {
            m_Status.Invalidate();

            var position = m_Positions.Simulated[rowIndex];
            position.FilledPrice = filled;
            m_Facade.CalculateSimulatedPosition(rowIndex, position);
        }

        public void OnStrikeChanged(Int32 rowIndex, Double strike)
        {
            m_Status.Invalidate();

            var position = m_Positions.Simulated[rowIndex];

            position.Strike = strike;
            m_Facade.CalculateSimulatedPosition(rowIndex, position);
            position.FilledPrice = position.Offset;
            m_Facade.CalculateSimulatedPosition(rowIndex, position);

            UpdateOrderPlacer();
        }

        /// <summary>
        /// The status is invalidated even before loading finishes, but the new type is stored and
        /// the tab recomputed only once Setup has completed.
        /// </summary>
        public void OnPersonTypeChanged(PersonType personType)
        {
            m_Status.Invalidate();

            if (!m_Loaded) { return; }

            m_PersonType = personType;
            OnTabSelected(SelectedTab);
        }

        public void UnsubscribeToAccountUpdates()
        {
            if (mAccount != null)
                mAccount.Update -= RiskManagerViewModel_AccountUpdate;
        }

        /// <summary>
        /// Calls the base selection directly, so the override's extra steps do not run; the header
        /// symbol notification and the full core refresh are done here instead.
        /// </summary>
        public void OnSummaryClick()
        {
            m_Status.Invalidate();

            base.OnSymbolSelected(m_SymbolRepository.Summary);

            OnPropertyChanged(SelectedHeaderSymbolProperty);

            OnSymbolSelectedCore();
        }

        /// <summary>
        /// Re-reads the last price and settings without touching header filters or modified
        /// settings, then recomputes the current tab.
        /// </summary>
        public void OnGetLivePricesClick()
        {
            m_Status.Invalidate();

            OnSymbolSelectedCore(false, false);
            OnTabSelected(SelectedTab);
        }

        /// <summary>
        /// Does nothing with a blank customer or no account object; otherwise it only requests a
        /// reload, and the refresh itself happens when the account's Update event arrives.
        /// </summary>
        public void OnRefreshClick()
        {
            if (IsBlankCustomerSelected)
            {
                return;
            }

            if (mAccount != null)
            {
                AccountRefreshPending = true;
                mAccount.Reload();
            }
        }

        /// <summary>
        /// Re-reads actual positions, re-runs the full symbol refresh and recomputes the current
        /// tab. A read failure is logged and shown, and the finally block hides the busy indicator
        /// and clears the pending flag in every case.
        /// </summary>
        private void Refresh()
        {
            if (IsBlankCustomerSelected)
            {
                return;
            }

            m_Status.Invalidate();
            try
            {
                ShowWorking();
                
                m_Facade.ReadActualPositions();
                
                OnSymbolSelectedCore();
                OnTabSelected(SelectedTab);
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex, true);
                InvokeShowMessage(
                    GetErrorReadingPositionsMessage(ex),
                    WindowTitle);
            }
            finally
            {
                HideWorking();
                AccountRefreshPending = false;
            }
        }

        /// <summary>
        /// Only acts while Summary is shown; the row's symbol index is turned into a symbol through
        /// GetSymbolByIndex, which throws unless exactly one symbol has that value.
        /// </summary>
        public void OnSymbolDoubleClick(Int32 symbolIndex)
        {
            if (!IsSummarySymbolSelected)
            {
                return;
            }

            OnSymbolSelected(GetSymbolByIndex(symbolIndex));
            OnPropertyChanged(SelectedSymbolProperty);
        }

        public void Invalidate()
        {
            m_Status.Invalidate();
            OnTabSelected(SelectedTab);
        }

        /// <summary>
        /// Order matters: invalidate, let the base store the selection, refresh everything that
        /// depends on the symbol, then let the order placer re-read the rows.
        /// </summary>
        public override void OnSymbolSelected(SymbolData symbol)
        {
            m_Status.Invalidate();

            base.OnSymbolSelected(symbol);

            OnSymbolSelectedCore();

            UpdateOrderPlacer();
        }

        #endregion

        #region Protected methods

        /// <summary>
        /// Null until Setup has created the order placer.
        /// </summary>
        protected override IOrderPlacer GetOrderPlacer()
        {
            return m_OrderPlacer;
        }

        /// <summary>
        /// Re-snaps expiry and strike for each simulated row that has a symbol. The current
        /// quantity is passed as the old one, so only expiry or strike changes trigger
        /// recalculation.
        /// </summary>
        protected override void OnConfigurationEvent()
        {
            for (int i = 0; i < m_Positions.Simulated.Length; i++)
            {
                var position = m_Positions.Simulated[i];
                if (position == null || string.IsNullOrEmpty(position.Symbol))
                {
                    continue;
                }
                UpdatePositionOnConfigChange(i, position);
            }

            UpdateOrderPlacer();
        }

        /// <summary>
        /// Reloads the visible offices and customers from the service and rebuilds the office and
        /// customer combos.
        /// </summary>
        protected override void OnAccountUpdateEvent()
        {
            UpdateVisibleAccounts();
            SetCustomerList();
        }

        /// <summary>
        /// Relabels the title, table headings and header tenors for the new culture; passing false
        /// keeps the selected tenor.
        /// </summary>
        protected override void UpdateOnCultureChange()
        {
            base.UpdateOnCultureChange();
            SetupWindowTitle();
            UpdatePositionsTableViewLocalization();
            SetTenorList(false);
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Server date plus the time of day of the server clock; for example, today at 00:00 plus
        /// 14:30 gives today 14:30.
        /// </summary>
        private void SetSelectedHeaderDate()
        {
            m_SelectedHeaderDate = m_EvtaTroTraderService
                .GetServerToday()
                + m_EvtaTroTraderService.GetServerTime().TimeOfDay;
        }

        /// <summary>
        /// Settings edits are acted on only while the pricing tab content is shown.
        /// </summary>
        private bool ShouldProcessSettingsUpdates
        {
            get
            {
                return !m_Layout.PricingTabContentHidden;
            }
        }

        private void UpdateOrderPlacer()
        {
            if (m_OrderPlacer != null)
            {
                m_OrderPlacer.Update();
            }
        }

        private void SetupOrderPlacer()
        {
            m_OrderPlacer = new RiskManagerOrderPlacer(this, m_EvtaTroTraderService.GetOrderService());
            m_OrderPlacer.PropertyChanged += m_OrderPlacer_PropertyChanged;
            m_OrderPlacer.OrdersPlaced += m_OrderPlacer_OrdersPlaced;
        }

        /// <summary>
        /// Mirrors the order placer's CanCreateOrders into the base ExecuteEnabled whenever that
        /// property changes.
        /// </summary>
        private void m_OrderPlacer_PropertyChanged(Object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "CanCreateOrders")
            {
                ExecuteEnabled = m_OrderPlacer.CanCreateOrders;
            }
        }

        private void OnSymbolSelectedCore()
        {
            OnSymbolSelectedCore(true, true);
        }

        /// <summary>
        /// Refreshes everything tied to the selected symbol. updateHeaderFilters controls the
        /// IsEditable notification, position filtering and the customer and tenor lists;
        /// resetModifiedSettings controls whether the modified settings are fully replaced. The
        /// busy indicator is hidden in the finally block even on failure.
        /// </summary>
        private void OnSymbolSelectedCore(Boolean updateHeaderFilters, Boolean resetModifiedSettings)
        {
            if (updateHeaderFilters)
            {
                OnPropertyChanged(IsEditableProperty);
            }

            try
            {
                ShowWorking();
                
                double last;
                if (IsRealSymbolSelected)
                {
                    last = m_EvtaTroTraderService.GetPricesService(SelectedSymbol.Symbol).GetLast();
                    m_Layout.TextBoxHeaderLastEnabled = true;
                }
                else
                {
                    last = 0;
                    m_Layout.TextBoxHeaderLastEnabled = false;

                    // Relies on the RiskManagerTab order. Without a real symbol, a tab before
                    // Pricing (the risk table or graph) falls back to Positions; Pricing itself is
                    // left alone.
                    if (SelectedTab < RiskManagerTab.Pricing)
                    {
                        SelectedTab = RiskManagerTab.Positions;
                    }
                }
                // The price magnitude picks the display precision: 12.5 gives two decimals, while
                // 1.2345, or 0 when no real symbol is chosen, gives four.
                DoubleFormat = last > 10 ? DoubleFormat.TwoDecimalDigits : DoubleFormat.FourDecimalDigits;
                HeaderLast = last;
                UpdateSettings(resetModifiedSettings);
                UpdatePositionsTableSymbolPrecision();

                if (updateHeaderFilters)
                {
                    FilterPositions();
                }

                if (updateHeaderFilters)
                {
                    SetCustomerList();
                    SetTenorList();
                }
            }
            finally
            {
                HideWorking();
            }
        }

        /// <summary>
        /// On the Pricing tab, filtering runs with facade filter updates suspended, and pricing
        /// positions are recalculated; other tabs only filter and reload settings.
        /// </summary>
        private void OnTenorHeaderFilterChanged()
        {
            if (SelectedTab == RiskManagerTab.Pricing)
            {
                FilterPositions(true);
                UpdateSettings();
                UpdatePricingTab();
            }
            else
            {
                FilterPositions(false);
                UpdateSettings();
            }
        }

        private void OnRiskDataTypeChanged()
        {
            UpdateRiskTable();
        }

        private void UpdateSettings()
        {
            UpdateSettings(true);
        }

        /// <summary>
        /// Needs a real symbol and a real tenor (All is not one); otherwise both settings view
        /// models keep their previous settings. Current settings are replaced each time. Modified
        /// settings are either replaced too or have only their original settings changed, through
        /// ChangeOriginalSettings.
        /// </summary>
        private void UpdateSettings(bool resetModified)
        {
            if (!IsRealSymbolSelected || !SelectedHeaderTenor.IsRealTenor)
            {
                return;
            }

            var creator = new RiskManagerSettingsFactory(m_EvtaTroTraderService.GetPricesSettingsService(
                SelectedSymbol.Symbol,
                SelectedHeaderTenor.TenorName));

            var settings = creator.Create();
            UpdateSettingsViewModel(m_CurrentSettingsViewModel, settings);
            if (resetModified)
            {
                UpdateSettingsViewModel(m_ModifiedSettingsViewModel, settings);
            }
            else
            {
                UpdateModifiedSettingsOnlyOriginal(settings);
            }
        }

        /// <summary>
        /// Each subscribe follows an unsubscribe in a try/finally block, and removing a handler
        /// that is absent does nothing, so these pairs leave exactly one SettingsInputChanged
        /// subscription.
        /// </summary>
        private void SubscribeToSettingsUpdates()
        {
            m_ModifiedSettingsViewModel.SettingsInputChanged += m_ModifiedSettingsViewModel_SettingsInputChanged;
        }

        private void UnsubscribeFromSettingsUpdates()
        {
            m_ModifiedSettingsViewModel.SettingsInputChanged -= m_ModifiedSettingsViewModel_SettingsInputChanged;
        }

        /// <summary>
        /// The handler is detached while settings are assigned, so any SettingsInputChanged raised
        /// by the assignment does not invalidate and refilter.
        /// </summary>
        private void UpdateSettingsViewModel(SettingsViewModel model, Settings settings)
        {
            try
            {
                UnsubscribeFromSettingsUpdates();
                model.Settings = settings;
            }
            finally
            {
                SubscribeToSettingsUpdates();
            }
        }

        private void UpdateModifiedSettingsOnlyOriginal(Settings settings)
        {
            try
            {
                UnsubscribeFromSettingsUpdates();
                m_ModifiedSettingsViewModel.ChangeOriginalSettings(settings);
            }
            finally
            {
                SubscribeToSettingsUpdates();
            }
        }

        /// <summary>
        /// Only the Greek graph types set five decimals; any other type leaves GraphFormat at its
        /// previous value (its default until one of these types is chosen).
        /// </summary>
        private void SetupGraphFormat()
        {
            switch (m_GraphType)
            {
                case RiskManagerGraphType.Delta:
                case RiskManagerGraphType.DeltaPercentage:
                case RiskManagerGraphType.Theta:
                case RiskManagerGraphType.ThetaPercentage:
                case RiskManagerGraphType.Vega:
                case RiskManagerGraphType.VegaPercentage:
                case RiskManagerGraphType.Gamma:
                    GraphFormat = DoubleFormat.FiveDecimalDigits;
                    break;
            }
        }

        /// <summary>
        /// Sets the starting selections: the All tenor, and the Blank customer and office. Blank is
        /// what hides the tabs until a customer is chosen.
        /// </summary>
        private void InitializeRepositories()
        {
            m_TenorRepository = new TenorRepository(LanguageService);
            m_SelectedHeaderTenor = m_TenorRepository.All;

            m_CustomerRepository = new CustomerRepository(LanguageService);
            m_OfficeRepository = new OfficeRepository(LanguageService);
            m_SelectedHeaderCustomer = m_CustomerRepository.Blank;
            m_SelectedHeaderOffice = m_OfficeRepository.Blank;
            m_SymbolRepository = new SymbolRepository(LanguageService);
        }

        private void InitializeSettingsViewModel()
        {
            m_CurrentSettingsViewModel
                = new SettingsViewModel(SettingsUserControlType.Current, LanguageService, false);

            m_ModifiedSettingsViewModel
                = new SettingsViewModel(SettingsUserControlType.Modified, LanguageService, false);
        }

        /// <summary>
        /// Builds the tenor choices for the simulated grid: Null first, then one entry per
        /// configured tenor of the selected symbol, captioned with its expiration date in the
        /// option-sheet pattern.
        /// </summary>
        public void CreateSimulatedTenors()
        {
            List<TenorData> TenorDatas = new List<TenorData> { TenorRepository.Null };

            if (SelectedSymbol != null && SelectedSymbol.Symbol != "")
            {
                foreach (IPricesSettings config in m_EvtaTroTraderService.GetCurrentPrice(SelectedSymbol.Symbol).ConfiguredTenors)
                {
                    string caption = LanguageService.FormatDate(config.ExpirationDate, LanguageService.GetString("other.format.option.sheet.date.pattern"));
                    TenorDatas.Add(new TenorData(caption, config.ExpirationDate, config.Tenor));
                }
            }
            m_SimulatedTenors = TenorDatas.ToArray();
        }

        private void ResetRiskTable()
        {
            // The table size follows the current underlying scenario count, so each row has one
            // underlying scenario.
            ResetRiskTable(m_Scenarios.Underlying.Count);
        }

        private void ResetRiskTable(Int32 size)
        {
            m_RiskTable = new RiskTable(size);
        }

        private void CreateRiskTable()
        {
            ResetRiskTable(m_Scenarios.InitialScenarioCount);
        }

        private void SetTenorList()
        {
            SetTenorList(true);
        }

        /// <summary>
        /// Builds the header tenor combo: All, then for a real symbol the tenor names "1M" to
        /// "12M", each asked for its expiration date as of now and labelled with that date's short
        /// month name. For example, "3M" expiring in June is labelled with June's name.
        /// resetToDefaultTenor selects All.
        /// </summary>
        private void SetTenorList(Boolean resetToDefaultTenor)
        {
            if (!m_Loaded)
            {
                return;
            }

            var TenorDatas = new List<TenorData> { m_TenorRepository.All };

            var monthNames = new List<String>();
            for (Int16 monthNumber = 1; monthNumber <= 12; monthNumber++)
            {
                monthNames.Add(LanguageService.GetShortMonthName(monthNumber));
            }

            if (IsRealSymbolSelected)
            {
                for (short m = 1; m <= 12; m++)
                {
                    string tenorName = m.ToString() + "M";
                    var expirationDate = m_EvtaTroTraderService.GetCurrentPrice(SelectedSymbol.Symbol).Settings.get_PricesSettings(tenorName, DateTime.UtcNow).ExpirationDate;
                    Int32 monthIndex = expirationDate.Month - 1;
                    TenorDatas.Add(new TenorData(monthNames[monthIndex], expirationDate, tenorName));
                }
            }

            if (resetToDefaultTenor)
            {
                SelectedHeaderTenor = TenorDatas.First();
            }
            HeaderTenors = TenorDatas.ToArray();
        }

        /// <summary>
        /// Rebuilds the office and customer combos and reselects values. The initial office and
        /// customer come from the current selection when several offices are visible; from the
        /// current customer and the first visible office for non-customers; or from the logged-in
        /// user's office and ID for a customer. A selection with no match falls back to Blank,
        /// which is then added to its list, and a blank customer hides all four tab contents.
        /// </summary>
        private void SetCustomerList()
        {
            if (!m_Loaded)
            {
                return;
            }

            var offices = new List<OfficeData> { m_OfficeRepository.All };
            var customersInColdFusion = new List<CustomerData>();

            long initialOffice;
            long initialCustomer;
            var isCashCouPro = m_VisibleOffices.Length > 1;
            if (isCashCouPro)
            {
                initialOffice = m_SelectedHeaderOffice.Value;
                initialCustomer = m_SelectedHeaderCustomer.Value;
            }
            else if (m_PersonType != PersonType.Customer)
            {
                initialCustomer = m_SelectedHeaderCustomer.Value;
                // Takes the first visible office number, or -1 when none is visible.
                initialOffice = m_VisibleOffices.Select(o => Convert.ToInt64(o.PersonNumber)).DefaultIfEmpty(-1L).First();
            }
            else
            {
                // TryParse leaves 0 in the output when the text is not a number.
                long.TryParse(m_EvtaTroTraderService.BridgeTrader.OfficeNumber, out initialOffice);
                long.TryParse(m_EvtaTroTraderService.BridgeTrader.UserID, out initialCustomer);
            }

            foreach (var office in m_VisibleOffices)
            {
                offices.Add(new OfficeData(LanguageService, office.PersonNumber, office.IsDemoAccount));
            }

            SelectedHeaderOffice = offices.Where(o => o.Value == initialOffice).DefaultIfEmpty(m_OfficeRepository.Blank).First();

            // With a blank office the customer list receives nothing here, so the customer
            // selection below falls back to Blank.
            if (IsBlankOfficeSelected)
            {
                offices.Add(m_OfficeRepository.Blank);
            }
            else
            {
                long[] visibleCustomers = null;
                if (SelectedHeaderOffice.IsRealOffice)
                {
                    // An office missing from the map leaves visibleCustomers null, so only the All
                    // customer is offered.
                    m_VisibleCustomers.TryGetValue(initialOffice, out visibleCustomers);
                }
                else
                {
                    // The All office is not a real office, so the customers of every office are
                    // merged into one list.
                    visibleCustomers =
                        m_VisibleCustomers.SelectMany(kvp => kvp.Value).ToArray();
                }
                if (visibleCustomers != null && visibleCustomers.Length > 0)
                {
                    foreach (var cinCold in visibleCustomers)
                    {
                        customersInColdFusion.Add(new CustomerData(cinCold));
                    }
                }
                customersInColdFusion.Add(m_CustomerRepository.All);
            }

            // Sorts by number with All forced last; for example, offices 30, 10 and All become 10,
            // 30, All.
            HeaderOffices = offices.OrderBy(o => o == m_OfficeRepository.All ? Int64.MaxValue : o.Value).ToArray();
            SelectedHeaderCustomer = customersInColdFusion.Where(c => c.Value == initialCustomer).DefaultIfEmpty(m_CustomerRepository.Blank).First();

            if (IsBlankCustomerSelected)
            {
                customersInColdFusion.Add(m_CustomerRepository.Blank);
            }

            HeaderCustomers = customersInColdFusion.OrderBy(c => c == m_CustomerRepository.All ? Int64.MaxValue : c.Value).ToArray();

            m_Layout.PositionsTabContentHidden = IsBlankCustomerSelected;
            m_Layout.RiskTableHidden = IsBlankCustomerSelected;
            m_Layout.RiskGraphHidden = IsBlankCustomerSelected;
            m_Layout.PricingTabContentHidden = IsBlankCustomerSelected;
        }

        void UpdateVisibleAccounts()
        {
            m_VisibleOffices = m_EvtaTroTraderService.OfficeList;
            m_VisibleCustomers = m_EvtaTroTraderService.AllCustomerList;
        }

        private void FilterPositions()
        {
            FilterPositions(false);
        }

        /// <summary>
        /// Runs FilterAll, optionally inside its own suspend/resume pair; the finally block resumes
        /// only when it also suspended.
        /// </summary>
        private void FilterPositions(Boolean suspendFilterUpdates)
        {
            try
            {
                if (suspendFilterUpdates)
                {
                    m_Facade.SuspendFilterUpdates();
                }

                m_Facade.FilterAll();
            }
            finally
            {
                if (suspendFilterUpdates)
                {
                    m_Facade.ResumeFilterUpdates();
                }
            }
        }

        private void SetupWindowTitle()
        {
            WindowTitle = LanguageService.GetString("label.risk.manager.titlecase");
        }

        private void UpdateLayoutAccordingToPersonType()
        {
            switch (m_PersonType)
            {
                case PersonType.Customer:
                    m_Layout.RadioGroupDealerCustomerVisible = false;
                    m_Layout.TabPagePricingVisible = false;
                    m_Layout.ComboCustomersVisible = false;
                    break;
                case PersonType.NonDealerMultipleAccounts:
                    m_Layout.RadioGroupDealerCustomerVisible = false;
                    m_Layout.TabPagePricingVisible = false;
                    m_Layout.ComboCustomersVisible = true;
                    break;
            }
            // The office combo is shown only when more than one office is visible, whatever the
            // person type.
            m_Layout.ComboOfficesVisible = m_VisibleOffices.Length > 1;
        }

        /// <summary>
        /// Instrument choices for the header filter; the first, AllTrades, is the default
        /// selection.
        /// </summary>
        private void SetupInstruments()
        {
            IList<InstrumentData> instruments = new List<InstrumentData>
                                                    {
                                                        new InstrumentData(Instrument.AllTrades, LanguageService.GetString("label.all.trades.uppercase.titlecase")),
                                                        new InstrumentData(Instrument.Cash, LanguageService.GetString("lbl.cash")),
                                                        new InstrumentData(Instrument.Options, LanguageService.GetString("title.options")),
                                                        new InstrumentData(Instrument.Calls, LanguageService.GetString("lbl.calls")),
                                                        new InstrumentData(Instrument.Puts, LanguageService.GetString("lbl.puts")),
                                                        new InstrumentData(Instrument.CashPlusCalls, LanguageService.GetString("label.cash.plus.calls.titlecase")),
                                                        new InstrumentData(Instrument.CashPlusPuts, LanguageService.GetString("label.cash.plus.puts.titlecase"))
                                                    };

            m_HeaderInstruments = instruments.ToArray();
            m_SelectedHeaderInstrument = instruments.First();
        }

        private void UpdatePositionsTableViewLocalization()
        {
            PositionsTableViewFactory.UpdatePositionsTableViewLocalization(m_ActualPositionsTable);
            PositionsTableViewFactory.UpdatePositionsTableViewLocalization(m_SimulatedPositionsTable);
            PositionsTableViewFactory.UpdatePositionsTableViewLocalization(m_CurrentPositionsTable);
            PositionsTableViewFactory.UpdatePositionsTableViewLocalization(m_ModifiedPositionsTable);
        }

        private void UpdatePositionsTableSymbolPrecision()
        {
            Int32 decimalPlaces = SelectedSymbolDecimalPlaces;

            PositionsTableViewFactory.UpdatePositionsTableViewSymbolPrecision(m_ActualPositionsTable, decimalPlaces);
            PositionsTableViewFactory.UpdatePositionsTableViewSymbolPrecision(m_SimulatedPositionsTable, decimalPlaces);
            PositionsTableViewFactory.UpdatePositionsTableViewSymbolPrecision(m_CurrentPositionsTable, decimalPlaces);
            PositionsTableViewFactory.UpdatePositionsTableViewSymbolPrecision(m_ModifiedPositionsTable, decimalPlaces);
        }

        /// <summary>
        /// Trade choices for the header filter; the first, CombinedActualSimulated, is the default
        /// and includes both actual and simulated positions.
        /// </summary>
        private void SetupTrades()
        {
            IList<TradeData> trades = new List<TradeData>
                                          {
                                              new TradeData(Trade.CombinedActualSimulated, LanguageService.GetString("label.combined.actual.and.simulated.titlecase")),
                                              new TradeData(Trade.Combined, LanguageService.GetString("label.combined.titlecase")),
                                              new TradeData(Trade.Actual, LanguageService.GetString("label.actual.titlecase")),
                                              new TradeData(Trade.Simulated, LanguageService.GetString("label.simulated.titlecase")),
                                              new TradeData(Trade.CombinedActual, LanguageService.GetString("label.combined.and.actual.titlecase")),
                                              new TradeData(Trade.CombinedSimulated, LanguageService.GetString("label.combined.and.simulated.titlecase")),
                                              new TradeData(Trade.ActualSimulated, LanguageService.GetString("label.actual.and.simulated.titlecase"))
                                          };
            m_HeaderTrades = trades.ToArray();
            m_SelectedHeaderTrade = trades.First();
        }

        /// <summary>
        /// Risk table data choices; the default, Combined, makes the risk table use the total
        /// scenarios.
        /// </summary>
        private void SetupRiskDataTypes()
        {
            IList<RiskDataTypeData> riskData = new List<RiskDataTypeData>
                                                   {
                                                       new RiskDataTypeData(RiskDataType.Combined, LanguageService.GetString("label.combined.full.titlecase")),
                                                       new RiskDataTypeData(RiskDataType.Actual, LanguageService.GetString("label.actual.titlecase")),
                                                       new RiskDataTypeData(RiskDataType.Simulated, LanguageService.GetString("label.simulated.titlecase"))
                                                   };
            m_HeaderRiskDataTypes = riskData.ToArray();
            m_SelectedHeaderRiskDataType = riskData.First();
        }

        /// <summary>
        /// Hides the trade combo, which only the graph tab uses. With a blank customer it hides the
        /// content and stops. Otherwise it recalculates the summary or the symbol's positions on
        /// every call, with no validity check, then marks positions as recalculated.
        /// </summary>
        private void UpdatePositionsTab()
        {
            m_Layout.ComboTradesVisible = false;

            if (IsBlankCustomerSelected)
            {
                m_Layout.PositionsTabContentHidden = true;
                return;
            }

            try
            {
                ShowWorking();

                if (SelectedSymbol == m_SymbolRepository.Summary)
                {
                    ShowSummary();
                }
                else
                {
                    m_Facade.CalculatePositions();
                }

                m_Layout.PositionsTabContentHidden = false;
                m_Status.OnPositionsRecalculated();
            }
            finally
            {
                HideWorking();
            }
        }

        /// <summary>
        /// Needs a real symbol and a customer. When the risks are still valid it only rebuilds the
        /// table from the stored scenarios; otherwise it calculates the risk first and then marks
        /// the risks as valid.
        /// </summary>
        private void UpdateRiskTableTab()
        {
            m_Layout.ComboTradesVisible = false;

            if (!IsRealSymbolSelected || IsBlankCustomerSelected)
            {
                m_Layout.RiskTableHidden = true;
                return;
            }

            if (m_Status.RisksValid)
            {
                UpdateRiskTable();
                m_Layout.RiskTableHidden = false;

                return;
            }

            try
            {
                ShowWorking();

                m_Facade.CalculateRisk();
                UpdateRiskTable();
                m_Layout.RiskTableHidden = false;

                m_Status.OnRiskRecalculated();
            }
            finally
            {
                HideWorking();
            }
        }

        /// <summary>
        /// Builds a fresh table sized to the underlying scenarios and fills row i from underlying
        /// scenario i and the matching entry of the chosen set (actual, simulated or total). Each
        /// chosen array must be at least as long as the underlying list. The underlying format uses
        /// the same threshold of 10 as DoubleFormat.
        /// </summary>
        private void UpdateRiskTable()
        {
            var underlyingDoubleFormat = m_EvtaTroTraderService
                .GetPricesService(SelectedSymbol.Symbol).GetLast() > 10 ? DoubleFormat.TwoDecimalDigits : DoubleFormat.FourDecimalDigits;

            ResetRiskTable();
            m_RiskTable.UnderlyingFormat = underlyingDoubleFormat;
            Position[] scenariosToCombine = null;

            switch (SelectedHeaderRiskDataType.Value)
            {
                case RiskDataType.Actual:
                    scenariosToCombine = m_Scenarios.Actual;
                    break;
                case RiskDataType.Simulated:
                    scenariosToCombine = m_Scenarios.Simulated;
                    break;
                case RiskDataType.Combined:
                    scenariosToCombine = m_Scenarios.Total;
                    break;
            }
            for (Int32 i = 0; i < m_RiskTable.Rows.Length; i++)
            {
                RiskTableRowUpdater.UpdateRiskRow(m_RiskTable.Rows[i], m_Scenarios.Underlying[i], scenariosToCombine[i]);
            }
            OnPropertyChanged(RiskTableProperty);
        }

        /// <summary>
        /// Same validity logic as the risk table tab; the trade combo is shown because the graph
        /// series depend on the selected trade.
        /// </summary>
        private void UpdateRiskGraphTab()
        {
            m_Layout.ComboTradesVisible = true;

            if (!IsRealSymbolSelected || IsBlankCustomerSelected)
            {
                m_Layout.RiskGraphHidden = true;
                return;
            }

            if (m_Status.RisksValid)
            {
                UpdateRiskGraph();
                m_Layout.RiskGraphHidden = false;

                return;
            }

            try
            {
                ShowWorking();

                m_Facade.CalculateRisk();
                UpdateRiskGraph();
                m_Layout.RiskGraphHidden = false;
                m_Status.OnRiskRecalculated();
            }
            finally
            {
                HideWorking();
            }
        }

        /// <summary>
        /// Uses the facade's calculator when it has one; otherwise it builds a new one from the
        /// header state on each access.
        /// </summary>
        private NearByCalculator Calculator { get { return m_Facade.Calculator ?? GetCalculator(); } }

        /// <summary>
        /// A new calculator on each call, built from the selected symbol, header date, volatility,
        /// display format and the initial scenario count.
        /// </summary>
        private NearByCalculator GetCalculator()
        {
            return new NearByCalculator(m_EvtaTroTraderService, SelectedHeaderSymbol.Symbol, HeaderDate,
                                        HeaderVolatility, DoubleFormat, Scenarios.InitialScenarioCount);
        }

        NearByCalculator IRiskManagerInfoProvider.GetCalculator()
        {
            return GetCalculator();
        }

        /// <summary>
        /// Builds the graph from the stored scenarios for the selected trade and graph type, and
        /// shows a legend label only for a series that has points. TimeSpan.Days truncates, so a
        /// header date 10 hours from UTC-converted today counts as 0 days and hides the legend
        /// lines, while 1.5 days counts as 1 and shows them. The graph is assigned last, after the
        /// layout flags.
        /// </summary>
        private void UpdateRiskGraph()
        {
            var radiofactory = new RiskGraphFactory(m_Scenarios, Calculator);
            var riskGraph = radiofactory.CreateRiskGraph(m_SelectedHeaderTrade.Value, m_GraphType);

            m_Layout.LegendLabelActualVisible = riskGraph.ActualSeries.Points.Length != 0;
            m_Layout.LegendLabelCombinedVisible = riskGraph.CombinedSeries.Points.Length != 0;
            m_Layout.LegendLabelSimulatedVisible = riskGraph.SimulatedSeries.Points.Length != 0;
            m_Layout.LegendLinesVisible
                = (HeaderDate - DateTime.Today.ToUniversalTime()).Days != 0;

            SetupGraphFormat();

            RiskManagerGraph = riskGraph;
        }

        /// <summary>
        /// Hides the content unless there is a real symbol, a customer, an option feed list
        /// containing "0" and a real tenor. Each check resets or sets the not-applicable flag read
        /// by PricingTabContentHiddenMessage. Valid pricing positions are reused. Otherwise they
        /// are recalculated with the settings handler detached, so SettingsInputChanged raised
        /// meanwhile does not invalidate and refilter.
        /// </summary>
        private void UpdatePricingTab()
        {
            m_Layout.ComboTradesVisible = false;

            m_IsPriceTabHiddenFor_No_Model_0_Symbol = false;

            if (!IsRealSymbolSelected || IsBlankCustomerSelected)
            {
                if (!IsRealSymbolSelected)
                {
                    m_IsPriceTabHiddenFor_No_Model_0_Symbol = false;
                }
                m_Layout.PricingTabContentHidden = true;
                return;
            }

            var models = m_EvtaTroTraderService.BestPriceOptionFeeds(SelectedSymbol.Symbol);
            if (models == null || !models.Contains("0"))
            {
                m_IsPriceTabHiddenFor_No_Model_0_Symbol = true;

                m_Layout.PricingTabContentHidden = true;
                return;
            }

            if (!SelectedHeaderTenor.IsRealTenor)
            {
                m_IsPriceTabHiddenFor_No_Model_0_Symbol = false;

                m_Layout.PricingTabContentHidden = true;
                return;
            }

            if (m_Status.PositionsForPricingValid)
            {
                m_Layout.PricingTabContentHidden = false;
                return;
            }

            try
            {
                ShowWorking();
                UnsubscribeFromSettingsUpdates();

                m_Facade.CalculatePositionsForPricing();
                m_Status.OnPositionsForPricingRecalculated();
            }
            finally
            {
                HideWorking();
                SubscribeToSettingsUpdates();
            }
            m_Layout.PricingTabContentHidden = false;
        }

        /// <summary>
        /// Skipped until Setup completes. The tables are first sized to the facade's position
        /// counts; the SummaryCalculated event then resizes them to the number of summary rows.
        /// </summary>
        private void ShowSummary()
        {
            if (!m_Loaded)
            {
                return;
            }

            ResizeTables(m_Facade.NumberOfActualPositions, m_Facade.NumberOfSimulatedPositions);
            m_Facade.CalculateSummary();
        }

        /// <summary>
        /// The factory's static language and color properties are set before any table is created,
        /// because the Create methods read them. The actual table sorts on the five chained
        /// columns, and the current and modified tables take no row count.
        /// </summary>
        private void CreateTableViews(Int32 actualPositionsNumber, Int32 simulatedPositionsNumber)
        {
            PositionsTableViewFactory.LanguageService = LanguageService;
            PositionsTableViewFactory.ColorActual = ColorActual;
            PositionsTableViewFactory.ColorCombined = ColorCombined;
            PositionsTableViewFactory.ColorSimulated = ColorSimulated;

            m_ActualPositionsTable = PositionsTableViewFactory.CreateActual(actualPositionsNumber);
            m_ActualPositionsTable.TableData
                                  .SortOnColumn(PositionsTableColumns.Symbol)
                                  .SortOnColumn(PositionsTableColumns.Strike)
                                  .SortOnColumn(PositionsTableColumns.Tenor)
                                  .SortOnColumn(PositionsTableColumns.Type)
                                  .SortOnColumn(PositionsTableColumns.BuySell);

            m_SimulatedPositionsTable = PositionsTableViewFactory.CreateSimulated(simulatedPositionsNumber);

            m_CurrentPositionsTable = PositionsTableViewFactory.CreateCurrent();
            m_ModifiedPositionsTable = PositionsTableViewFactory.CreateModified();
        }

        private void CreatePositionRowUpdater()
        {
            m_PositionRowUpdater = new PositionsTableRowUpdater(this);
        }

        /// <summary>
        /// The container's clear events empty the matching table rows, for example when
        /// SetupAccountObject clears the actual positions.
        /// </summary>
        private void CreatePositionsContainer()
        {
            m_Positions = new PositionsContainer();
            m_Positions.SimulatedCleared += m_Positions_SimulatedCleared;
            m_Positions.ActualCleared += m_Positions_ActualCleared;
        }

        private void CreateScenariosContainer()
        {
            m_Scenarios = new ScenarioContainer();
        }

        /// <summary>
        /// Stores one header value per control, mostly into fields without change notification; the
        /// customer goes through its property and so notifies. Any other component throws
        /// NotSupportedException.
        /// </summary>
        private void UpdateHeaderVariable(HeaderFilterComponent sender, HeaderFilter filter)
        {
            switch (sender)
            {
                case HeaderFilterComponent.VolatilityTextBox:
                    m_HeaderVolatility = filter.Volatility;
                    break;
                case HeaderFilterComponent.DateTimePicker:
                    m_SelectedHeaderDate = filter.Date;
                    break;
                case HeaderFilterComponent.LastCheckBox:
                    m_HeaderLastChecked = filter.IsLastChecked;
                    break;
                case HeaderFilterComponent.TenorCombo:
                    m_SelectedHeaderTenor = filter.Tenor;
                    break;
                case HeaderFilterComponent.InstrumentCombo:
                    m_SelectedHeaderInstrument = filter.Instrument;
                    break;
                case HeaderFilterComponent.TradeCombo:
                    m_SelectedHeaderTrade = filter.Trade;
                    break;
                case HeaderFilterComponent.CustomerCombo:
                    // Keeps the current account object when it is "All" or its number equals the
                    // selected office's value. For example, account "1234" with office 1234 is
                    // kept, while account "555" with office 1234 is replaced.
                    if (mAccount == null || (mAccount.AccountNumber != "All" && mAccount.AccountNumber != filter.Office.Value.ToString()))
                        SetupAccountObject(filter.Customer.Value, filter.Office.Value);

                    SelectedHeaderCustomer = filter.Customer;
                    break;
                case HeaderFilterComponent.OfficeCombo:
                    m_SelectedHeaderOffice = filter.Office;
                    // An office change drops the customer selection; SetCustomerList then rebuilds
                    // the lists for the new office.
                    m_SelectedHeaderCustomer = m_CustomerRepository.Blank;
                    break;
                case HeaderFilterComponent.PendingCheckBox:
                    m_HeaderPendingChecked = filter.IsPendingChecked;
                    break;
                case HeaderFilterComponent.RiskDataTypeCombo:
                    m_SelectedHeaderRiskDataType = filter.RiskDataType;
                    break;
                default:
                    throw new NotSupportedException("HeaderFilterComponent not supported: " + sender);
            }
        }

        private void SetupAccountObject(Int64 accountNumber)
        {
            SetupAccountObject(accountNumber, -1);
        }

        /// <summary>
        /// Swaps the account object. Actual positions are cleared, the old Update handler is
        /// detached, and the account number is chosen as the customer when positive, else the
        /// default account when positive, else "All". For example, (7, 42) gives "7", (0, 42) gives
        /// "42" and (0, -1) gives "All".
        /// </summary>
        private void SetupAccountObject(Int64 accountNumber, Int64 defaultAccount)
        {
            m_Positions.ClearAllActual();
            UnsubscribeToAccountUpdates();
            var accountNumberStr = "All";
            if (accountNumber > 0)
            {
                accountNumberStr = accountNumber.ToString();
            }
            else if (defaultAccount > 0)
            {
                accountNumberStr = defaultAccount.ToString();
            }

            // Set before the new account is fetched and subscribed, so its first Update event runs
            // Refresh.
            AccountRefreshPending = true;

            // Get Account Object   
            mAccount = m_EvtaTroTraderService.AccountsManager.GetAccountObject(accountNumberStr);
            
            // Subscribe To Account Updates From BTPro
            mAccount.Update += RiskManagerViewModel_AccountUpdate;
        }
        
        private void ResizeTables()
        {
            // Sizes the tables to the current filtered arrays, unlike ShowSummary, which uses the
            // facade's counts.
            ResizeTables(m_Positions.Actual.Length, m_Positions.Simulated.Length);
        }

        private void ResizeTables(Int32 actualLength, Int32 simulatedLength)
        {
            m_ActualPositionsTable.Resize(actualLength);
            m_SimulatedPositionsTable.Resize(simulatedLength);
        }

        /// <summary>
        /// Builds the grid symbol choices: every real symbol (not All or Summary), with the Null
        /// entry first.
        /// </summary>
        private void CreateSimulatedSymbols()
        {
            var simulatedSymbols = Symbols.Where(IsRealSymbol).ToList();
            simulatedSymbols.Insert(0, m_SymbolRepository.Null);
            m_SimulatedSymbols = simulatedSymbols.ToArray();
        }

        private Boolean IsRealSymbol(Int32? symbol)
        {
            // A missing or negative index is not real; any other index is resolved through
            // GetSymbolByIndex, which throws when no symbol or more than one symbol has that
            // value.
            return symbol.HasValue && symbol.Value > -1 && IsRealSymbol(GetSymbolByIndex(symbol.Value));
        }

        private Boolean IsRealSymbol(SymbolData symbol)
        {
            // True for any symbol that is neither the repository's All instance nor its Summary
            // instance.
            return symbol != m_SymbolRepository.All && symbol != m_SymbolRepository.Summary;
        }

        private SymbolData GetSymbolByIndex(Int32 symbolIndex)
        {
            return Symbols.Where(s => s.Value == symbolIndex).Single();
        }

        private Boolean IsAllSymbolSelected { get { return SelectedSymbol == m_SymbolRepository.All; } }

        /// <summary>
        /// Only Symbol, Strike, Quantity and Filled get a custom editor; every other column gets
        /// null.
        /// </summary>
        private EditorProperties GetShowingEditorProperties(PositionsTableRow row, PositionsTableColumns column)
        {
            switch (column)
            {
                case PositionsTableColumns.Symbol:
                    return GetSymbolEditorProperties();
                case PositionsTableColumns.Strike:
                    return GetStrikeEditorProperties(row);
                case PositionsTableColumns.Quantity:
                    return GetQuantityEditorProperties();
                case PositionsTableColumns.Filled:
                    return GetFilledEditorProperties(row);
                default:
                    return null;
            }
        }

        /// <summary>
        /// The spin step follows the price magnitude: a last price of 12.5 steps by 0.01, while
        /// 1.2345 steps by 0.0001. The default value is the row's offset, or 0 when it has none.
        /// </summary>
        private EditorProperties GetFilledEditorProperties(PositionsTableRow row)
        {
            var symbol = GetSymbolByIndex((Int32)row.Symbol).Symbol;
            var last = m_EvtaTroTraderService.GetPricesService(symbol).GetLast();

            return new SpinEditorProperties
            {
                Increment = last > 10 ? (Decimal)0.01 : (Decimal)0.0001,
                DefaultValue = Convert.ToDecimal(row.Offset ?? 0)
            };
        }

        /// <summary>
        /// Whole-number steps, capped at the base class's MaxOrderQuantity.
        /// </summary>
        private EditorProperties GetQuantityEditorProperties()
        {
            return new SpinEditorProperties
            {
                Increment = 1,
                Maximum = MaxOrderQuantity
            };
        }
        
        /// <summary>
        /// Strike range lookup. A row with a tenor uses the tenor name of the simulated tenor that
        /// has its expiry, or the expiry date itself when none matches; a row without a tenor uses
        /// the fixed tenor name "1MF". The range's default, step, bounds and precision become the
        /// spin editor settings.
        /// </summary>
        private EditorProperties GetStrikeEditorProperties(PositionsTableRow row)
        {
            var symbol = GetSymbolByIndex((Int32)row.Symbol).Symbol;
            var quantity = row.Quantity ?? 0;
            var rowStrike = row.Strike ?? 0;
            var optionType = (Types)row.Type;
            StrikeRangeProperties properties = null;
            if (row.Tenor != null)
            {
                var tenorData = GetTenorDataByValue(row.Expiry);
                if (tenorData != null)
                {
                    properties = GetStrikeProperties(symbol, tenorData.TenorName, optionType,
                                                     quantity, rowStrike);
                }
                else
                {
                    properties = GetStrikeProperties(symbol, row.Expiry, optionType,
                                                     quantity, rowStrike);
                }
            }
            else
            {
                properties = GetStrikeProperties(symbol, "1MF", optionType,
                    quantity, rowStrike);
            }

            return new SpinEditorProperties
                       {
                           DefaultValue = properties.DefaultValue,
                           Increment = Convert.ToDecimal(properties.StrikeIncrement),
                           Minimum = properties.MinStrike,
                           Maximum = properties.MaxStrike,
                           Format = FormatHelper.GetDoubleFormatForPrecision(properties.Precision)
                       };
        }

        /// <summary>
        /// With All selected, the editor offers every real symbol plus Null; with a specific
        /// symbol, it offers only Null and that symbol, so a row cannot switch to another symbol.
        /// </summary>
        private EditorProperties GetSymbolEditorProperties()
        {
            var spinEditor = new LookUpEditorProperties();
            spinEditor.DataSource = IsAllSymbolSelected
                                         ? GridSymbols
                                         : new[] { m_SymbolRepository.Null, SelectedSymbol };
            spinEditor.ValueMember = "Value";
            spinEditor.DisplayMember = "DisplayText";
            return spinEditor;
        }

        /// <summary>
        /// Joins the localized error text and the exception message with one space between them.
        /// </summary>
        private string GetErrorReadingPositionsMessage(Exception ex)
        {
            return string.Format("{0} {1}",
                                 LanguageService.GetString("error.error.reading.positions.sentencecase"),
                                 ex.Message);
        }

        private void SubscribeToFacadeEvents()
        {
            m_Facade.PositionsFiltered += m_Facade_PositionsFiltered;
            m_Facade.PositionCalculated += m_Facade_PositionCalculated;
            m_Facade.TotalCalculated += m_Facade_TotalCalculated;
            m_Facade.SummaryCalculated += m_Facade_SummaryCalculated;
        }

        /// <summary>
        /// Looks the expiry up among the simulated tenors; the date overload of OnTenorChanged and
        /// the strike updates treat a null result as "build an ad-hoc tenor".
        /// </summary>
        private TenorData GetTenorDataByValue(DateTime expiry)
        {
            return m_SimulatedTenors.GetTenorDataByValue(expiry);
        }

        /// <summary>
        /// Finds the row's tenor by expiry, or builds one from its tenor caption and expiry, then
        /// snaps the strike. A null position changes nothing.
        /// </summary>
        private void UpdatePositionStrike(Position position)
        {
            TenorData tenor = null;
            if (position != null)
            {
                tenor = GetTenorDataByValue(position.Expiry);
                if (tenor == null)
                {
                    tenor = new TenorData(position.Tenor, position.Expiry);
                }
            }

            if (tenor != null)
            {
                UpdatePositionStrike(tenor, position);
            }
        }

        /// <summary>
        /// Only options with a real tenor are changed. The strike range is looked up by tenor name
        /// when there is one, otherwise by date, and a strike that differs from the range default
        /// is replaced by it and recalculated; for example, 1.2 with a default of 1.25 becomes
        /// 1.25.
        /// </summary>
        private void UpdatePositionStrike(TenorData Tenor, Position position)
        {
            if (position != null && position.IsOption() && Tenor.IsRealTenor)
            {
                var symbol = position.Symbol;
                var strike = position.Strike;
                var quantity = position.Qty;
                var optionType = position.GetPosTypeConverted();
              
                StrikeRangeProperties properties = null;
                if (!string.IsNullOrEmpty(Tenor.TenorName))
                {
                    properties = GetStrikeProperties(symbol, Tenor.TenorName, optionType, quantity, strike);
                }
                else
                {
                    properties = GetStrikeProperties(symbol, Tenor.Value, optionType, quantity, strike);
                }
                if (strike != properties.DefaultValue)
                {
                    position.Strike = properties.DefaultValue;
                    m_Facade.CalculatePosition(position);
                }
            }
        }

        /// <summary>
        /// Lets the simulated tenor list choose an expiry for the row's quantity-based edit mode.
        /// Only when that expiry differs are the expiry, the caption in the option-sheet pattern
        /// and the tenor name updated.
        /// </summary>
        private void UpdatePositionToNearestExpiry(Position position)
        {
            var mode = GetTenorEditMode(position.Qty);
            var expiry = m_SimulatedTenors.GetTenorData(mode, position.Expiry);
            if (expiry != position.Expiry)
            {
                position.Expiry = expiry;
                position.Tenor = LanguageService.FormatDate(position.Expiry,
                    LanguageService.GetString("other.format.option.sheet.date.pattern"));

                var tenorData = GetTenorDataByValue(expiry);
                position.SetTenorName(tenorData);
            }
        }

        private void UpdatePositionOnConfigChange(Int32 rowIndex, Position position)
        {
            UpdatePositionOnConfigChange(rowIndex, position, position.Qty);
        }

        /// <summary>
        /// Snaps expiry then strike, then recalculates as little as possible while still ending
        /// with FilledPrice equal to the latest Offset. A quantity change alone gives one
        /// calculation. Quantity plus a strike change gives calculate, copy, calculate. An expiry
        /// change alone also gives calculate, copy, calculate.
        /// </summary>
        private void UpdatePositionOnConfigChange(Int32 rowIndex, Position position, Int64 oldQuantity)
        {
            var oldExpiry = position.Expiry;
            var oldStrike = position.Strike;

            UpdatePositionToNearestExpiry(position);
            UpdatePositionStrike(position);

            if (oldQuantity != position.Qty)
            {
                m_Facade.CalculateSimulatedPosition(rowIndex, position);
            }

            if (position.Expiry != oldExpiry || position.Strike != oldStrike)
            {
                if (oldQuantity == position.Qty)
                {
                    m_Facade.CalculateSimulatedPosition(rowIndex, position);
                }
                position.FilledPrice = position.Offset;
                m_Facade.CalculateSimulatedPosition(rowIndex, position);
            }
        }

        /// <summary>
        /// Filtering done for a summary calculation is ignored; other filtering resizes the tables
        /// to the filtered arrays and recomputes the current tab.
        /// </summary>
        private void m_Facade_PositionsFiltered(Object sender, PositionsFilteredEventArgs e)
        {
            if (e.IsFilteredBySummaryCalculation)
            {
                return;
            }

            ResizeTables();
            OnTabSelected(SelectedTab);
        }

        /// <summary>
        /// Writes one calculated position into row e.RowIndex of the actual or simulated table, as
        /// a summary row or a full row, then notifies that table. Any other position type throws.
        /// </summary>
        private void m_Facade_PositionCalculated(Object sender, PositionCalculatedEventArgs e)
        {
            PositionsTableRow row;
            String propertyName;
            switch (e.PositionType)
            {
                case PositionType.Actual:
                    row = ActualPositionsTableView.TableData.Rows[e.RowIndex];
                    propertyName = ActualPositionsTableViewProperty;
                    break;
                case PositionType.Simulated:
                    row = SimulatedPositionsTableView.TableData.Rows[e.RowIndex];
                    propertyName = SimulatedPositionsTableViewProperty;
                    break;
                default:
                    throw new NotSupportedException("PositionType not supported: " + e.PositionType);
            }

            if (e.IsSummaryPosition)
            {
                m_PositionRowUpdater.UpdatePositionsTableRowSummary(row, e.Position);
            }
            else
            {
                m_PositionRowUpdater.UpdatePositionsTableRow(row, e.Position, LanguageService);
            }

            OnPropertyChanged(propertyName);
        }

        /// <summary>
        /// Pricing totals update both the current and the modified pricing tables; the true and
        /// false flags select which of the two a row is for. Other totals update the actual table's
        /// total row, or the simulated table's simulated and combined total rows, which are
        /// recomputed without using e.Position.
        /// </summary>
        private void m_Facade_TotalCalculated(Object sender, TotalCalculatedEventArgs e)
        {
            if (e.IsForPricing)
            {
                switch (e.PositionType)
                {
                    case PositionType.Actual:
                        var currentActualTotal = CurrentPositionsTableView.ActualTotal.RowData;
                        var modifiedActualTotal = ModifiedPositionsTableView.ActualTotal.RowData;
                        m_PositionRowUpdater.UpdateActualTotalsRow(currentActualTotal, e.Position, true);

                        OnPropertyChanged(CurrentPositionsTableViewProperty);

                        m_PositionRowUpdater.UpdateActualTotalsRow(modifiedActualTotal, e.Position, false);
                        OnPropertyChanged(ModifiedPositionsTableViewProperty);
                        break;
                    case PositionType.Simulated:
                        var currentSimulatedTotal = CurrentPositionsTableView.SimulatedTotal.RowData;
                        var currentCombinedTotal = CurrentPositionsTableView.CombinedTotal.RowData;
                        m_PositionRowUpdater.UpdateSimulatedAndCombinedTotalRows(currentSimulatedTotal,
                            currentCombinedTotal, true);

                        OnPropertyChanged(CurrentPositionsTableViewProperty);

                        var modifiedSimulatedTotal = ModifiedPositionsTableView.SimulatedTotal.RowData;
                        var modifiedCombinedTotal = ModifiedPositionsTableView.CombinedTotal.RowData;
                        m_PositionRowUpdater.UpdateSimulatedAndCombinedTotalRows(modifiedSimulatedTotal,
                            modifiedCombinedTotal, false);

                        OnPropertyChanged(ModifiedPositionsTableViewProperty);
                        break;
                }

                return;
            }

            switch (e.PositionType)
            {
                case PositionType.Actual:
                    var actualTotal = ActualPositionsTableView.ActualTotal.RowData;

                    m_PositionRowUpdater.UpdateActualTotalsRow(actualTotal, e.Position, false);

                    OnPropertyChanged(ActualPositionsTableViewProperty);
                    break;
                case PositionType.Simulated:
                    var simulatedTotal = SimulatedPositionsTableView.SimulatedTotal.RowData;
                    var combinedTotal = SimulatedPositionsTableView.CombinedTotal.RowData;
                    m_PositionRowUpdater.UpdateSimulatedAndCombinedTotalRows(simulatedTotal, combinedTotal, false);

                    OnPropertyChanged(SimulatedPositionsTableViewProperty);
                    break;
            }
        }

        /// <summary>
        /// Resizes the table to the number of summary rows reported for that position type; any
        /// other type throws.
        /// </summary>
        private void m_Facade_SummaryCalculated(Object sender, SummaryCalculatedEventArgs e)
        {
            switch (e.PositionType)
            {
                case PositionType.Actual:
                    m_ActualPositionsTable.Resize(e.NumberOfSummaryRows);

                    OnPropertyChanged(ActualPositionsTableViewProperty);
                    break;
                case PositionType.Simulated:
                    m_SimulatedPositionsTable.Resize(e.NumberOfSummaryRows);

                    OnPropertyChanged(SimulatedPositionsTableViewProperty);
                    break;
                default:
                    throw new NotSupportedException("PositionType not supported: " + e.PositionType);
            }
        }

        /// <summary>
        /// Raised by the positions container when actual positions are cleared, so the table never
        /// shows rows from a previous account.
        /// </summary>
        private void m_Positions_ActualCleared(Object sender, EventArgs e)
        {
            ActualPositionsTableView.ClearRows();

            OnPropertyChanged(ActualPositionsTableViewProperty);
        }

        private void m_Positions_SimulatedCleared(Object sender, EventArgs e)
        {
            SimulatedPositionsTableView.ClearRows();

            OnPropertyChanged(SimulatedPositionsTableViewProperty);
        }

        /// <summary>
        /// Settings edits count only while the pricing content is shown; they invalidate all
        /// results and refilter positions.
        /// </summary>
        private void m_ModifiedSettingsViewModel_SettingsInputChanged(Object sender, SettingsInputChangedEventArgs e)
        {
            if (ShouldProcessSettingsUpdates)
            {
                m_Status.Invalidate();
                FilterPositions();
            }
        }

        /// <summary>
        /// After orders are placed, each placed row is cleared through OnSymbolChanged with a null
        /// symbol. Any other row that has a filled order number has its order reference removed. A
        /// null PlacedOrderRows clears no rows.
        /// </summary>
        private void m_OrderPlacer_OrdersPlaced(Object sender, OrdersPlacedEventArgs e)
        {
            for (int i = 0; i < m_Positions.Simulated.Length; i++)
            {
                if(e.PlacedOrderRows!=null &&e.PlacedOrderRows.Contains(i))
                {
                    OnSymbolChanged(i, null);
                }
                else if (m_Positions.Simulated[i].FilledOrderNumber != null)
                {
                    m_Positions.Simulated[i].BTOrder = null;
                }
            }
        }

        #endregion
    }
}
