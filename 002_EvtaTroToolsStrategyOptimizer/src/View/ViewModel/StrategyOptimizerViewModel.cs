/*
 * Backs a strategy optimizer screen. It gathers the user's symbol, underlying price, risk amount,
 * date and chosen strategies, runs the calculator, and publishes the optimize table, the analysis
 * table and the chart for binding. Setup logs in, creates the order placer and selects a symbol.
 * OnSymbolSelectedCore then reads the last price, strike increment, interest rates, display
 * formats and contract size from the trader service, and builds the risk ladder; SetupPrices then
 * builds a 41-step price ladder. Any input change goes through OnCancelClick, which discards
 * results and returns to the Optimize tab. Entering the Analysis tab or pressing OK runs
 * OnOkayClickCore. That method stores the output and the factories that later rebuild the chart
 * and table when the row or analysis type changes.
 */
namespace EvtaTro.Tools.StrategyOptimizer.View.ViewModel
{
    using System.Collections.Generic;
    using System;
    using System.Drawing;
    using System.Linq;
    using Common.Calculations;
    using Common.Services.Style;
    using Common.UI.Data;
    using Common.UI.Helpers;
    using Common.Services.EvtaTroTrader;
    using Common.Services.FxPrices;
    using Common.Services.FxPricesSettings;
    using Common.Services.Language;
    using Common.Services.Logging;
    using Common.ViewModel;
    using Model.Calculations;
    using Model.Calculations.Strategies;
    using Model.Data;
    using View.Data;
    using Helpers;
    using Common.Interfaces;
    using ViewModel;

    /// <summary>
    /// Passes itself to StrategyOptimizerCalc as an IStrategyOptimizerInfoProvider, so the
    /// calculator can ask for the selected symbol and for NearByCalculator instances through the
    /// explicit interface members near the end of the class.
    /// </summary>
    public class StrategyOptimizerViewModel : ViewModelBase, IStrategyOptimizerInfoProvider
    {
        /// <summary>
        /// The style is loaded first and the calculator is created before anything reads it. The
        /// available list gets one entry per StrategyType. The date starts at the current server
        /// time; Setup later moves it to server time plus 31 days.
        /// </summary>
        public StrategyOptimizerViewModel(IEvtaTroTraderService evtaTroTraderService, ILanguageService languageService, IStyleService styleService)
            : base(evtaTroTraderService, languageService)
        {
            this.ResetStyle(styleService);
            this.m_Calculator = new StrategyOptimizerCalc(this, evtaTroTraderService);
            this.SetupWindowTitle();
            this.SetupStrategies();
            this.m_SelectedDate = evtaTroTraderService.GetServerTime();
        }

        /// <summary>
        /// Each string equals the name of the property it announces through OnPropertyChanged, so
        /// bindings refresh the right member.
        /// </summary>
        public const string SelectedAnalysisRowIndexProperty = "SelectedAnalysisRowIndex";
        public const string LastProperty = "Last";
        public const string PricesProperty = "Prices";
        public const string SelectedAvailableStrategyProperty = "SelectedAvailableStrategy";
        public const string TableOptomizeProperty = "TableOptimize";
        public const string TableAnalysisProperty = "TableAnalysis";
        public const string AnalysisGraphProperty = "AnalysisGraph";
        public const string GuideCheckedProperty = "GuideChecked";
        public const string CurrentTabProperty = "CurrentTab";
        public const string DoubleFormatProperty = "DoubleFormat";
        public const string StrikeFormatProperty = "StrikeFormat";
        public const string SelectedAnalysisTypeProperty = "SelectedAnalysisType";
        public const string ResultsFormatProperty = "ResultsFormat";
        public const string SelectedStrategiesProperty = "SelectedStrategies";
        public const string AvailableStrategiesProperty = "AvailableStrategies";
        public const string ClickedAvailableStrategyProperty = "ClickedAvailableStrategy";
        public const string ClickedSelectedStrategyProperty = "ClickedSelectedStrategy";
        public const string SelectedDateProperty = "SelectedDate";
        public const string RisksProperty = "Risks";

        /// <summary>
        /// Date passed to the calculator input and to GetNearByCalculator. OnOkayClickCore keeps
        /// its calendar day but replaces its time of day with the server's current time.
        /// </summary>
        private DateTime m_SelectedDate;

        /// <summary>
        /// Raw contract size from the trader service; written only through the ContractSize setter,
        /// which also derives m_ContractType.
        /// </summary>
        private double m_ContractSize;

        /// <summary>
        /// Size category that SetupRisks uses to choose the start and step of the risk ladder.
        /// </summary>
        private ContractSizeType m_ContractType;

        /// <summary>
        /// Risk ladder: twenty preset levels from SetupRisks, plus any custom entries that
        /// OnRiskSelected appended.
        /// </summary>
        private List<RiskData> m_Risks;

        private RiskData m_SelectedRisk;

        private IStrategyOptimizerCalc m_Calculator;

        /// <summary>
        /// Price ladder built by BuildNewPrices; m_SelectedPrice is one of its entries and is
        /// matched across rebuilds by Index, not by value.
        /// </summary>
        private PriceData[] m_Prices;

        private PriceData m_SelectedPrice;

        /// <summary>
        /// A strategy sits in exactly one of the two lists; AddSelectedStrategy and
        /// RemoveSelectedStrategy move items between them and re-sort both.
        /// </summary>
        private List<StrategyData> m_AvailStrats = new List<StrategyData>();

        private List<StrategyData> m_SelectedStrats = new List<StrategyData>();

        /// <summary>
        /// Current multi-selection inside the selected-strategies list, consumed by
        /// RemoveSelectedStrategy.
        /// </summary>
        private StrategyData[] m_SelectedSelectStrat;

        private StrategyOptimizerTable m_TableOptimize;

        private AnalysisTable m_TableAnalysis;

        private StrategyOptimizerGraph m_analysisGraph;

        private bool m_GuideCheck;

        private string m_RiskLabelCaption;

        private StrategyOptimizerTab m_CurrentTab;

        private IPricesSettingsService m_PricesSettingsService;

        private IPricesService m_PricesService;

        private DoubleFormat m_Format;

        private DoubleFormat m_StrikeFormat;

        private DoubleFormat m_ResultsFormat;

        private int m_SelectedAnalysisRowIndex;

        /// <summary>
        /// Holds last price, strike increment, at-the-money strike, both interest rates and factor.
        /// OnSymbolSelectedCore fills them and OnOkayClickCore copies them into the calculator
        /// input.
        /// </summary>
        private readonly StrategyOptimizerViewModelState m_State = new StrategyOptimizerViewModelState();

        private readonly StrategyOptimizerSharedState m_SharedState = new StrategyOptimizerSharedState();

        /// <summary>
        /// Defaults to RoR, the same type OnOkayClick requests for every fresh run.
        /// </summary>
        private AnalysisType m_SelectedAnalysisType = AnalysisType.RoR;

        /// <summary>
        /// Analysis output of the last successful run, or null after OnCancelClickCore.
        /// </summary>
        private IList<IStrategyOptimizerAnalysisData> m_AnalysisData;

        /// <summary>
        /// OnCancelClickCore replaces both factories with instances that hold no analysis data;
        /// OnOkayClickCore replaces them with ones built over the calculator output.
        /// </summary>
        private StrategyOptimizerChartFactory m_ChartFactory;

        private AnalysisTableFactory m_AnalysisTableFactory;

        /// <summary>
        /// Dates from the calculator output. Table captions read entries 0 to 8 and chart names
        /// read entries 0, 2, 4, 6 and 8, so nine entries are needed.
        /// </summary>
        private DateTime[] m_Dates;

        /// <summary>
        /// Day, abbreviated month and two-digit year, used for chart series names and table column
        /// captions.
        /// </summary>
        private const string DATE_FORMAT = "dd-MMM-yy";

        /// <summary>
        /// True only after OnOkayClickCore completes and false again after any OnCancelClickCore.
        /// It decides whether entering the Analysis tab triggers a run and whether a live price
        /// refresh reruns the optimization.
        /// </summary>
        private bool m_OptimizationResultsReady;

        private StrategyOptimizerStyle m_Style;

        /// <summary>
        /// Created in Setup; null until then, which the CurrentTab setter allows for.
        /// </summary>
        private StrategyOptimizerOrderPlacer m_OrderPlacer;

        /// <summary>
        /// At most one of the two clicked fields is non-null at a time, because each setter clears
        /// the other field.
        /// </summary>
        private StrategyData m_ClickedAvailableStrategy;

        private StrategyData m_ClickedSelectedStrategy;

        /// <summary>
        /// Row of TableOptimize whose analysis is on show. GetOrderPlacer uses the same value as an
        /// index into TableOptimize.Rows and skips it when it is -1.
        /// </summary>
        public int SelectedAnalysisRowIndex
        {
            get
            {
                return this.m_SelectedAnalysisRowIndex;
            }

            set
            {
                this.m_SelectedAnalysisRowIndex = value;
                this.OnPropertyChanged(SelectedAnalysisRowIndexProperty);
            }
        }

        /// <summary>
        /// Set in Setup to the base currency followed by a colon, for example "USD:". No change
        /// notification is raised.
        /// </summary>
        public string RiskLabelCaption
        {
            get
            {
                return this.m_RiskLabelCaption;
            }
        }

        public double Last
        {
            get
            {
                return this.m_State.Last;
            }

            set
            {
                this.m_State.Last = value;
                this.OnPropertyChanged(LastProperty);
            }
        }

        public PriceData[] Prices
        {
            get
            {
                return this.m_Prices;
            }

            set
            {
                this.m_Prices = value;
                this.OnPropertyChanged(PricesProperty);
            }
        }

        public PriceData SelectedPrice
        {
            get
            {
                return this.m_SelectedPrice;
            }

            set
            {
                this.m_SelectedPrice = value;
            }
        }

        public DateTime SelectedDate
        {
            get
            {
                return this.m_SelectedDate;
            }

            set
            {
                this.m_SelectedDate = value;
            }
        }

        public List<RiskData> Risks
        {
            get
            {
                return this.m_Risks;
            }

            set
            {
                this.m_Risks = value;
                this.OnPropertyChanged(RisksProperty);
            }
        }

        public RiskData SelectedRisk
        {
            get
            {
                return this.m_SelectedRisk;
            }

            set
            {
                this.m_SelectedRisk = value;
            }
        }

        /// <summary>
        /// Storing a size also recategorizes it, with strict comparisons. For example, 100000 gives
        /// Standard, 10000 gives Mini (not above 10000), 1000 gives Micro, and 1 or less gives
        /// Default.
        /// </summary>
        public double ContractSize
        {
            get
            {
                return this.m_ContractSize;
            }
            private set
            {
                this.m_ContractSize = value;

                if (value > 10000)
                {
                    m_ContractType = ContractSizeType.Standard;
                    return;
                }

                if (value > 1000)
                {
                    m_ContractType = ContractSizeType.Mini;
                    return;
                }

                if (value > 1)
                {
                    m_ContractType = ContractSizeType.Micro;
                    return;
                }

                m_ContractType = ContractSizeType.Default;
            }
        }

        /// <summary>
        /// Returns the live list, not a copy; changes made through it reach this view model but
        /// raise no notification.
        /// </summary>
        public IList<StrategyData> AvailableStrategies
        {
            get
            {
                return this.m_AvailStrats;
            }
        }

        public IList<StrategyData> SelectedStrategies
        {
            get
            {
                return this.m_SelectedStrats;
            }
        }

        public StrategyData ClickedAvailableStrategy
        {
            get
            {
                return this.m_ClickedAvailableStrategy;
            }

            set
            {
                this.m_ClickedAvailableStrategy = value;
                this.m_ClickedSelectedStrategy = null;
                this.OnPropertyChanged(ClickedAvailableStrategyProperty);
            }
        }

        public StrategyData ClickedSelectedStrategy
        {
            get
            {
                return this.m_ClickedSelectedStrategy;
            }

            set
            {
                this.m_ClickedSelectedStrategy = value;
                this.m_ClickedAvailableStrategy = null;
                this.OnPropertyChanged(ClickedSelectedStrategyProperty);
            }
        }

        /// <summary>
        /// Multi-selection in the available list; AddSelectedStrategy moves these items, and a null
        /// or empty array means nothing to move.
        /// </summary>
        public StrategyData[] SelectedAvailableStrategy { get; set; }

        public StrategyData[] SelectedStrategy
        {
            get
            {
                return this.m_SelectedSelectStrat;
            }

            set
            {
                this.m_SelectedSelectStrat = value;
            }
        }

        /// <summary>
        /// Queried from the trader service on every read for the current SelectedSymbol.
        /// </summary>
        public int SelectedSymbolDecimalPlaces
        {
            get
            {
                return this.m_EvtaTroTraderService.GetDecimalPlaces(this.SelectedSymbol.Symbol);
            }
        }

        public StrategyOptimizerTable TableOptimize
        {
            get
            {
                return this.m_TableOptimize;
            }
            set
            {
                this.m_TableOptimize = value;
                this.OnPropertyChanged(TableOptomizeProperty);
            }
        }

        public AnalysisTable TableAnalysis
        {
            get
            {
                return this.m_TableAnalysis;
            }
            set
            {
                this.m_TableAnalysis = value;
                this.OnPropertyChanged(TableAnalysisProperty);
            }
        }

        public StrategyOptimizerGraph AnalysisGraph
        {
            get
            {
                return this.m_analysisGraph;
            }
            set
            {
                this.m_analysisGraph = value;
                this.OnPropertyChanged(AnalysisGraphProperty);
            }
        }

        public bool GuideChecked
        {
            get
            {
                return this.m_GuideCheck;
            }
            set
            {
                this.m_GuideCheck = value;
                this.OnPropertyChanged(GuideCheckedProperty);
            }
        }

        /// <summary>
        /// Each colour property reads from m_Style when it is read, so after ResetStyle the new
        /// style is returned on the next read.
        /// </summary>
        public Color Date1Color
        {
            get
            {
                return this.m_Style.date1Color.ToCLRColor();
            }
        }

        public Color Date3Color
        {
            get
            {
                return this.m_Style.date3Color.ToCLRColor();
            }
        }

        public Color Date5Color
        {
            get
            {
                return this.m_Style.date5Color.ToCLRColor();
            }
        }

        public Color Date7Color
        {
            get
            {
                return this.m_Style.date7Color.ToCLRColor();
            }
        }

        public Color Date9Color
        {
            get
            {
                return this.m_Style.date9Color.ToCLRColor();
            }
        }

        public Color ZeroLineColor
        {
            get
            {
                return this.m_Style.zeroLineColor.ToCLRColor();
            }
        }

        public Color ConstantLineColor
        {
            get
            {
                return this.m_Style.constantLineColor.ToCLRColor();
            }
        }

        public Color OneSigmaStripColor
        {
            get
            {
                return this.m_Style.oneSigmaStripColor.ToCLRColor();
            }
        }

        public Color TwoSigmaStripColor
        {
            get
            {
                return this.m_Style.twoSigmaStripColor.ToCLRColor();
            }
        }

        public Color ThreeSigmaStripColor
        {
            get
            {
                return this.m_Style.threeSigmaStripColor.ToCLRColor();
            }
        }

        /// <summary>
        /// The setter is private; the view reports tab switches through OnCurrentTabChanged, and
        /// internal code sets this property to force the Optimize tab.
        /// </summary>
        public StrategyOptimizerTab CurrentTab
        {
            get
            {
                return this.m_CurrentTab;
            }
            private set
            {
                this.m_CurrentTab = value;
                this.OnPropertyChanged(CurrentTabProperty);

                // The order placer is told whether the Analysis tab is now showing. This runs on
                // every assignment; before Setup has created m_OrderPlacer there is none to tell.
                if (this.m_OrderPlacer != null)
                {
                    this.m_OrderPlacer.OnSelectedTabChanged(this.m_CurrentTab == StrategyOptimizerTab.Analysis);
                }
            }
        }

        /// <summary>
        /// Fixed currency format applied to every RiskData built by GetDefaultRisks.
        /// </summary>
        public DoubleFormat RiskFormat
        {
            get
            {
                return DoubleFormat.Currency;
            }
        }

        public DoubleFormat DoubleFormat
        {
            get
            {
                return this.m_Format;
            }
            private set
            {
                this.m_Format = value;
                this.OnPropertyChanged(DoubleFormatProperty);
            }
        }

        public DoubleFormat StrikeFormat
        {
            get
            {
                return this.m_StrikeFormat;
            }
            private set
            {
                this.m_StrikeFormat = value;
                this.OnPropertyChanged(StrikeFormatProperty);
            }
        }

        /// <summary>
        /// OnAnalysisTypeChanged writes the field directly without notification; OnOkayClickCore
        /// sets this property and so does notify.
        /// </summary>
        public AnalysisType SelectedAnalysisType
        {
            get
            {
                return this.m_SelectedAnalysisType;
            }
            set
            {
                this.m_SelectedAnalysisType = value;
                this.OnPropertyChanged(SelectedAnalysisTypeProperty);
            }
        }

        public DoubleFormat ResultsFormat
        {
            get
            {
                return this.m_ResultsFormat;
            }
            set
            {
                this.m_ResultsFormat = value;
                this.OnPropertyChanged(ResultsFormatProperty);
            }
        }

        /// <summary>
        /// Swaps the style object only and raises no notification, so bound colours refresh only
        /// when next read.
        /// </summary>
        public void ResetStyle(IStyleService styleService)
        {
            this.m_Style = styleService.CreateStyle<StrategyOptimizerStyle>();
        }

        /// <summary>
        /// Order matters. Login comes before any service call; the order placer must exist before
        /// SetupExecuteEnabled reads it; symbols must be loaded before the first symbol is
        /// selected. Any exception is logged and swallowed, and the view model keeps whatever state
        /// it reached.
        /// </summary>
        public void Setup()
        {
            try
            {
                this.m_EvtaTroTraderService.Login();

                this.SetupOrderPlacer();
                this.SetupExecuteEnabled();

                this.SetupWindowTitle();

                this.m_RiskLabelCaption = string.Format("{0}:", this.m_EvtaTroTraderService.BaseCurrency);

                this.SetupSymbols();

                // Builds prices and risks for the first symbol and ends in OnCancelClick, which
                // resets results and sets the Optimize tab through the notifying property.
                this.OnSymbolSelected(this.SelectedSymbol);

                // Runs after the symbol setup, which replaces the date chosen in the constructor.
                // The tab field is then written directly, without notifying or informing the order
                // placer.
                this.m_SelectedDate = this.m_EvtaTroTraderService.GetServerTime().AddDays(31);
                this.m_CurrentTab = StrategyOptimizerTab.Optimize;
            }
            catch (Exception e)
            {
                LoggingService.Instance.Log(e);
            }
        }

        /// <summary>
        /// The chosen items are appended to the selected list and removed from the available list,
        /// and both lists are sorted. The selections are then cleared because the arrays and
        /// clicked items described the lists before the move. Both list notifications are raised so
        /// the two views refresh.
        /// </summary>
        public void AddSelectedStrategy()
        {
            if (this.SelectedAvailableStrategy == null || this.SelectedAvailableStrategy.Length == 0)
            {
                return;
            }

            this.m_SelectedStrats.AddRange(this.SelectedAvailableStrategy);
            foreach (var strategy in this.SelectedAvailableStrategy)
            {
                this.m_AvailStrats.Remove(strategy);
            }

            this.m_AvailStrats.Sort();
            this.m_SelectedStrats.Sort();
            
            this.ClearSelectedStrategies();
            this.OnPropertyChanged(AvailableStrategiesProperty);
            this.OnPropertyChanged(SelectedStrategiesProperty);
        }

        /// <summary>
        /// Mirror of AddSelectedStrategy, moving the selected-list multi-selection back to the
        /// available list.
        /// </summary>
        public void RemoveSelectedStrategy()
        {
            if (this.SelectedStrategy == null || this.SelectedStrategy.Length == 0)
            {
                return;
            }

            this.m_AvailStrats.AddRange(this.SelectedStrategy);
            foreach (var strategy in this.SelectedStrategy)
            {
                this.m_SelectedStrats.Remove(strategy);
            }

            this.m_AvailStrats.Sort();
            this.m_SelectedStrats.Sort();

            this.ClearSelectedStrategies();
            this.OnPropertyChanged(AvailableStrategiesProperty);
            this.OnPropertyChanged(SelectedStrategiesProperty);
        }

        /// <summary>
        /// The base class records the symbol first; the core step then reloads market data and
        /// risks, the price ladder is rebuilt with the middle price selected, and selecting that
        /// price resets results.
        /// </summary>
        public override void OnSymbolSelected(SymbolData symbol)
        {
            base.OnSymbolSelected(symbol);

            this.OnSymbolSelectedCore();

            this.SetupPrices();

            this.OnPriceSelected(this.m_SelectedPrice);
        }

        /// <summary>
        /// Any price change discards current results and returns to the Optimize tab through
        /// OnCancelClick.
        /// </summary>
        public void OnPriceSelected(PriceData price)
        {
            this.m_SelectedPrice = price;
            this.OnCancelClick();
        }

        /// <summary>
        /// Acts only when the new risk is non-null and differs by Equals from the current one; a
        /// null argument is ignored. A custom amount is added to the ladder once and raises no
        /// Risks notification. Results are then reset.
        /// </summary>
        public void OnRiskSelected(RiskData usd)
        {
            if ((this.m_SelectedRisk == null && usd != null) || (usd != null && !usd.Equals(this.m_SelectedRisk)))
            {
                this.m_SelectedRisk = usd;

                if (usd.IsCustomInput && !this.m_Risks.Contains(usd))
                {
                    this.m_Risks.Add(usd);
                }

                this.OnCancelClick();
            }
        }

        /// <summary>
        /// A new date invalidates results in the same way as a price change.
        /// </summary>
        public void OnDateSelected(DateTime date)
        {
            this.m_SelectedDate = date;
            this.OnCancelClick();
        }

        /// <summary>
        /// lastSelectedIndex is a position in AvailableStrategies, and -1 means nothing was
        /// clicked. Setting ClickedAvailableStrategy also clears the clicked selected strategy.
        /// </summary>
        public void OnAvailStratSelected(StrategyData[] availStrat, int lastSelectedIndex)
        {
            this.SelectedAvailableStrategy = availStrat;
            if (lastSelectedIndex > -1)
            {
                this.ClickedAvailableStrategy = this.AvailableStrategies[lastSelectedIndex];
            }
            else
            {
                this.ClickedAvailableStrategy = null;
            }
        }

        /// <summary>
        /// Same as OnAvailStratSelected for the selected list; an index other than -1 must be a
        /// valid position in SelectedStrategies.
        /// </summary>
        public void OnSelectedStratSelected(StrategyData[] selectStrat, int lastSelectedIndex)
        {
            this.m_SelectedSelectStrat = selectStrat;
            if (lastSelectedIndex > -1)
            {
                this.ClickedSelectedStrategy = this.SelectedStrategies[lastSelectedIndex];
            }
            else
            {
                this.ClickedSelectedStrategy = null;
            }
        }

        /// <summary>
        /// Both calls pass null and -1, so both multi-selections and both clicked strategies end up
        /// null whatever the order.
        /// </summary>
        public void ClearSelectedStrategies()
        {
            this.OnSelectedStratSelected(null, -1);
            this.OnAvailStratSelected(null, -1);
        }

        /// <summary>
        /// Vetoes a switch to the Analysis tab while no strategy is selected, showing a message and
        /// returning false; every other switch is allowed.
        /// </summary>
        public bool OnBeforeChangeCurrentTab(StrategyOptimizerTab tab)
        {
            if (tab == StrategyOptimizerTab.Analysis && !this.CanOptimize())
            {
                this.InvokeShowMessage(this.LanguageService.GetString("message.select.at.least.one.strategy.sentencecase"), this.WindowTitle);

                return false;
            }

            return true;
        }

        /// <summary>
        /// Entering Analysis runs the optimization only when no results exist; returning to
        /// Analysis later keeps the earlier results.
        /// </summary>
        public void OnCurrentTabChanged(StrategyOptimizerTab tab)
        {
            this.CurrentTab = tab;

            if (this.ShouldRunOptimizationAfterTabChanged())
            {
                this.OnOkayClick();
            }
        }

        public void OnCancelClick()
        {
            this.OnCancelClickCore(true);
        }

        /// <summary>
        /// A fresh run always starts on row 0 with the RoR analysis type, discarding the user's
        /// previous row and type choice.
        /// </summary>
        public void OnOkayClick()
        {
            if (this.LanguageService != null)
            {
                this.LanguageService.ApplyCulture();
            }

            this.OnOkayClick(0, AnalysisType.RoR);
        }

        public void OnAnalysisGridSelectedRowChanged(int rowIndex)
        {
            this.SelectedAnalysisRowIndex = rowIndex;

            this.UpdateAnalysisData();
        }

        /// <summary>
        /// Rebuilds the chart and table for the new type, then picks the matching number format.
        /// </summary>
        public void OnAnalysisTypeChanged(AnalysisType analysisType)
        {
            this.m_SelectedAnalysisType = analysisType;

            this.UpdateAnalysisData();

            this.SetResultsFormat();
        }

        /// <summary>
        /// Rereads market data for the current symbol and rebuilds the price ladder, keeping the
        /// selected ladder position. If results were on show, it reruns with the same row and type.
        /// The core step also rebuilds the risks, so the selected risk returns to the first preset
        /// and custom amounts are dropped. The working indicator is hidden even on failure.
        /// </summary>
        public void OnGetLivePricesClick()
        {
            if (this.LanguageService != null)
            {
                this.LanguageService.ApplyCulture();
            }

            try
            {
                this.ShowWorking();

                this.OnSymbolSelectedCore();

                this.SetupPrices(false);

                if (this.m_OptimizationResultsReady)
                {
                    this.OnOkayClick(this.m_SelectedAnalysisRowIndex, this.m_SelectedAnalysisType);
                }
            }
            finally
            {
                this.HideWorking();
            }
        }

        /// <summary>
        /// A clicked selected strategy wins over a clicked available one. When neither is set, a
        /// new LongCall StrategyData is returned on each call.
        /// </summary>
        public StrategyData GetStrategyToShow()
        {
            return this.ClickedAvailableStrategy == null && this.ClickedSelectedStrategy == null
                       ? new StrategyData(StrategyType.LongCall, this.LanguageService)
                       : this.ClickedSelectedStrategy ?? this.ClickedAvailableStrategy;
        }

        /// <summary>
        /// Renames the five chart series after dates 0, 2, 4, 6 and 8 in the language service's
        /// date formatting, for use after a culture change.
        /// </summary>
        public void UpdateChartLabelsText()
        {
            if (this.AnalysisGraph != null && this.LanguageService != null && this.m_Dates != null)
            {
                for (int i = 0; i < 5; i++)
                {
                    this.AnalysisGraph[i].Name = this.LanguageService.FormatDate(this.m_Dates[i * 2], DATE_FORMAT);
                }
            }
        }

        /// <summary>
        /// Each StrategyData refreshes its own culture-dependent data; both lists are covered.
        /// </summary>
        public void UpdateStrategiesListData()
        {
            if (this.AvailableStrategies != null)
            {
                foreach (var availableStrategy in this.AvailableStrategies)
                {
                    availableStrategy.UpdateOnCultureChanged();
                }
            }

            if (this.SelectedStrategies != null)
            {
                foreach (var selectedStrategy in this.SelectedStrategies)
                {
                    selectedStrategy.UpdateOnCultureChanged();
                }
            }
        }

        /// <summary>
        /// Re-captions the nine value columns with DateTime.ToString, which follows the current
        /// thread culture rather than LanguageService.FormatDate as the chart does.
        /// </summary>
        public void UpdateTableTenors()
        {
            if (this.TableAnalysis != null && this.m_Dates != null)
            {
                for (int i = 0; i < 9; i++)
                {
                    this.TableAnalysis.SetValueColumnCaption(i, this.m_Dates[i].ToString(DATE_FORMAT));
                }
            }
        }

        /// <summary>
        /// Loads the order placer with the row of TableOptimize that the analysis view shows, so
        /// orders follow the displayed result; with an index of -1 the placer keeps its earlier
        /// parameters.
        /// </summary>
        protected override IOrderPlacer GetOrderPlacer()
        {
            if (this.m_SelectedAnalysisRowIndex != -1)
            {
                var row = this.TableOptimize.Rows[this.m_SelectedAnalysisRowIndex];

                this.m_OrderPlacer.SetParameters(row, this.SelectedSymbol.Symbol, this.DoubleFormat);
            }

            return this.m_OrderPlacer;
        }

        protected override void UpdateOnCultureChange()
        {
            base.UpdateOnCultureChange();
        }

        /// <summary>
        /// A changed contract size rebuilds the risks only when its category changes; for example,
        /// 100000 to 50000 stays Standard and only the stored size changes. Custom risks and the
        /// selected position are kept. Results are reset only if the newly selected risk is a
        /// preset, whose amount comes from the new ladder.
        /// </summary>
        protected override void OnConfigurationEvent()
        {
            var contractSize = this.m_EvtaTroTraderService.GetSAMDataContractSize(this.SelectedSymbol.Symbol);
            if (contractSize != this.m_ContractSize)
            {
                var previousContractType = this.m_ContractType;

                this.ContractSize = contractSize;
                if (this.m_ContractType != previousContractType)
                {
                    this.SetupRisks(true);

                    if (this.m_SelectedRisk != null && !this.m_SelectedRisk.IsCustomInput)
                    {
                        this.OnCancelClick();
                    }
                }
            }
        }

        /// <summary>
        /// Requires m_OrderPlacer, so it must follow SetupOrderPlacer.
        /// </summary>
        private void SetupExecuteEnabled()
        {
            this.ExecuteEnabled = this.m_OrderPlacer.CanCreateOrders;
        }

        /// <summary>
        /// The subscription keeps ExecuteEnabled in step with CanCreateOrders after startup; each
        /// call creates a new placer and subscribes again.
        /// </summary>
        private void SetupOrderPlacer()
        {
            this.m_OrderPlacer = new StrategyOptimizerOrderPlacer(this.m_EvtaTroTraderService.GetOrderService());
            this.m_OrderPlacer.PropertyChanged += this.m_OrderPlacer_PropertyChanged;
        }

        private void m_OrderPlacer_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "CanCreateOrders")
            {
                this.ExecuteEnabled = this.m_OrderPlacer.CanCreateOrders;
            }
        }

        /// <summary>
        /// Both rebuilds use the current m_SelectedAnalysisRowIndex and m_SelectedAnalysisType.
        /// </summary>
        private void UpdateAnalysisData()
        {
            this.UpdateAnalysisChart();
            this.UpdateAnalysisTable();
        }

        /// <summary>
        /// For example, Delta shows as 0.25, RoR as a percentage, and a currency-valued type as a
        /// whole number.
        /// </summary>
        private void SetResultsFormat()
        {
            // Gamma and Delta are shown as plain two-decimal numbers, RoR (a ratio) as a
            // percentage, and every other type (in currency) as a whole number.
            switch (this.SelectedAnalysisType)
            {
                case AnalysisType.Gamma:
                    this.ResultsFormat = DoubleFormat.Decimal2;
                    return;
                case AnalysisType.Delta:
                    this.ResultsFormat = DoubleFormat.Decimal2;
                    return;
                case AnalysisType.RoR:
                    this.ResultsFormat = DoubleFormat.Percent;
                    return;
                default:
                    this.ResultsFormat = DoubleFormat.ZeroDecimalDigits;
                    return;
            }
        }

        /// <summary>
        /// There is no factory before the first OnCancelClickCore. An empty graph leaves
        /// AnalysisGraph unchanged, so the bound view keeps its previous graph. Otherwise the five
        /// series are named after dates 0, 2, 4, 6 and 8.
        /// </summary>
        private void UpdateAnalysisChart()
        {
            if (this.m_ChartFactory == null)
            {
                return;
            }

            var graph = this.m_ChartFactory.CreateGraph(this.m_SelectedAnalysisRowIndex, this.m_SelectedAnalysisType);

            if (graph.IsEmpty)
            {
                return;
            }

            for (int i = 0; i < 5; i++)
            {
                graph[i].Name = this.LanguageService.FormatDate(this.m_Dates[i * 2], DATE_FORMAT);
            }

            this.AnalysisGraph = graph;
        }

        /// <summary>
        /// The selected price is passed as text formatted with the symbol's DoubleFormat, so
        /// m_SelectedPrice must be set. An empty table is ignored, as in UpdateAnalysisChart.
        /// </summary>
        private void UpdateAnalysisTable()
        {
            if (this.m_AnalysisTableFactory == null)
            {
                return;
            }

            var table = this.m_AnalysisTableFactory.CreateTable(
                this.m_SelectedAnalysisRowIndex,
                this.m_SelectedAnalysisType,
                FormatHelper.FormatDoubleToNumber(this.m_SelectedPrice.Value, this.m_Format));

            if (table.IsEmpty)
            {
                return;
            }

            for (int i = 0; i < 9; i++)
            {
                table.SetValueColumnCaption(i, this.m_Dates[i].ToString(DATE_FORMAT));
            }

            this.TableAnalysis = table;
        }

        /// <summary>
        /// Adds one entry per StrategyType value in enum order; the list is first sorted when a
        /// strategy moves.
        /// </summary>
        private void SetupStrategies()
        {
            var types = Enum.GetValues(typeof(StrategyType));
            foreach (StrategyType type in types)
            {
                this.AvailableStrategies.Add(new StrategyData(type, this.LanguageService));
            }
        }

        private void SetupRisks()
        {
            this.SetupRisks(false);
        }

        /// <summary>
        /// Twenty levels, each starting at and stepping by the same amount: Standard gives 10000 to
        /// 200000, Mini 5000 to 100000, Micro 10 to 200, and Default 100000 to 2000000. When
        /// preserving, old custom entries are appended by Index. The old selected Index is then
        /// reused as a list position; otherwise the first level is selected.
        /// </summary>
        private void SetupRisks(bool preserveSelectedRiskIndex)
        {
            double min = 100000.0;
            double value = 100000.0;
            int levels = 20;

            switch (this.m_ContractType)
            {
                case ContractSizeType.Standard:
                    min = 10000;
                    value = 10000;
                    break;
                case ContractSizeType.Mini:
                    min = 5000;
                    value = 5000;
                    break;
                case ContractSizeType.Micro:
                    min = 10;
                    value = 10;
                    break;
            }

            var selectedIndex = 0;

            var newRisks = this.GetDefaultRisks(min, value, levels);

            if (preserveSelectedRiskIndex)
            {
                var oldCustomRisks = this.m_Risks.Where(r => r.IsCustomInput);
                if (oldCustomRisks != null)
                {
                    newRisks.AddRange(oldCustomRisks.OrderBy(r => r.Index));
                }

                if (this.m_SelectedRisk != null && this.m_SelectedRisk.Index > -1)
                {
                    selectedIndex = this.m_SelectedRisk.Index;
                }
            }

            this.m_SelectedRisk = newRisks[selectedIndex];

            // The selection is set before the list is published, so the Risks notification sees a
            // consistent pair.
            this.Risks = newRisks;
        }

        /// <summary>
        /// Entry n has Index n and value minValue + n * increment; a levelCount of zero gives an
        /// empty list.
        /// </summary>
        private List<RiskData> GetDefaultRisks(double minValue, double increment, int levelCount)
        {
            List<RiskData> risks = new List<RiskData>();
            double risk = minValue;
            for (int index = 0; index < levelCount; index++)
            {
                risks.Add(new RiskData(index, risk, RiskFormat));
                risk = risk + increment;
            }

            return risks;
        }

        private void SetupPrices()
        {
            this.SetupPrices(true);
        }

        /// <summary>
        /// The selection is fixed before Prices is published, so the notification already sees the
        /// chosen entry.
        /// </summary>
        private void SetupPrices(bool resetSelectedPrice)
        {
            var prices = this.BuildNewPrices();

            this.UpdateSelectedPrice(prices, resetSelectedPrice);

            this.Prices = prices.ToArray();
        }

        /// <summary>
        /// Builds 41 prices with Index 0 to 40, where Index 20 is Last rounded to the strike
        /// precision. For example, Last 1.23456 rounded to 4 places gives 1.2346; with an increment
        /// of 0.005, Index 0 is 1.1346 and Index 40 is 1.3346.
        /// </summary>
        private List<PriceData> BuildNewPrices()
        {
            var adjusted = Math.Round(this.Last, FormatHelper.GetPrecisionsForNumericFormat(this.m_StrikeFormat));

            var prices = new List<PriceData>();

            for (int counter = 0; counter <= 40; counter++)
            {
                prices.Add(new PriceData(counter, adjusted - ((20 - counter) * this.m_State.StrikeIncrement)));
            }

            return prices;
        }

        /// <summary>
        /// A reset, or no earlier selection, picks Index 20, the rounded last price. Otherwise the
        /// same ladder position is kept, not the same price, so after a price move that Index holds
        /// a new value.
        /// </summary>
        private void UpdateSelectedPrice(List<PriceData> prices, bool reset)
        {
            if (reset || this.m_SelectedPrice == null)
            {
                this.m_SelectedPrice = prices[20];
                return;
            }

            var oldIndex = this.m_SelectedPrice.Index;
            this.m_SelectedPrice = prices.Where(p => p.Index == oldIndex).Single();
        }

        private void SetupWindowTitle()
        {
            this.WindowTitle = this.LanguageService.GetString("label.strategy.optimizer.titlecase");
        }

        private bool CanOptimize()
        {
            return this.SelectedStrategies.Count > 0;
        }

        private bool ShouldRunOptimizationAfterTabChanged()
        {
            return this.m_CurrentTab == StrategyOptimizerTab.Analysis && !this.m_OptimizationResultsReady;
        }

        /// <summary>
        /// Clears analysis data, installs empty factories, tables and graph, and marks results as
        /// not ready. OnOkayClickCore passes false because it is about to fill results and must not
        /// leave the Analysis tab.
        /// </summary>
        private void OnCancelClickCore(bool changeTab)
        {
            if (changeTab)
            {
                this.CurrentTab = StrategyOptimizerTab.Optimize;
            }

            this.m_AnalysisData = null;

            this.m_ChartFactory = new StrategyOptimizerChartFactory(this.NearByCalculator);
            this.m_AnalysisTableFactory = new AnalysisTableFactory();

            this.TableOptimize = new StrategyOptimizerTable();
            this.TableAnalysis = new AnalysisTable();
            this.AnalysisGraph = new StrategyOptimizerGraph();

            this.m_OptimizationResultsReady = false;
        }

        /// <summary>
        /// Reloads everything that depends on the symbol, and the order matters. The prices and
        /// settings services are fetched before they are read, and the contract size, with its
        /// category, is set before SetupRisks reads it.
        /// </summary>
        private void OnSymbolSelectedCore()
        {
            this.m_PricesService = this.m_EvtaTroTraderService.GetPricesService(this.SelectedSymbol.Symbol);

            string tenor;
            try
            {
                tenor = "1MF";
            }
            catch
            {
                tenor = "1M";
            }

            this.m_PricesSettingsService = this.m_EvtaTroTraderService.GetPricesSettingsService(this.SelectedSymbol.Symbol, tenor);

            // A zero last price becomes 1, and below a zero strike increment becomes 1, so the
            // at-the-money division and the price ladder never work with zero.
            var last = this.m_PricesService.GetLast();
            if (last == 0)
            {
                last = 1;
            }

            this.Last = last;

            this.m_State.StrikeIncrement = this.m_PricesSettingsService.GetStrikeIncrement();
            if (this.m_State.StrikeIncrement == 0)
            {
                this.m_State.StrikeIncrement = 1;
            }

            // Rounds last to the nearest multiple of the increment; Convert.ToInt32 rounds halves
            // to even. For example, 1.2346 / 0.005 = 246.92 becomes 247, giving 1.235.
            this.m_State.AtTheMoneyStrike = Convert.ToInt32((last / this.m_State.StrikeIncrement)) * this.m_State.StrikeIncrement;

            this.m_State.Domestic = this.m_PricesSettingsService.GetDomesticInterest();
            this.m_State.Foreign = this.m_PricesSettingsService.GetForeignInterest();

            // Prices above 10 use four decimals and factor 100; smaller prices use the pip format
            // and factor 10000.
            if (last > 10)
            {
                this.DoubleFormat = DoubleFormat.Decimal4;
                this.m_State.Factor = 100;
            }
            else
            {
                this.DoubleFormat = DoubleFormat.Pip;
                this.m_State.Factor = 10000;
            }

            var strikeDecimalPlaces = this.m_EvtaTroTraderService.FinancialDataFormats.GetStrikeDecimalPlaces(this.SelectedSymbol.Symbol, tenor);
            this.StrikeFormat = FormatHelper.GetDoubleFormatForPrecision(strikeDecimalPlaces);

            this.ContractSize = this.m_EvtaTroTraderService.GetSAMDataContractSize(this.SelectedSymbol.Symbol);

            this.SetupRisks();
        }

        /// <summary>
        /// Same no-strategy guard as OnBeforeChangeCurrentTab; OnCurrentTabChanged and
        /// OnGetLivePricesClick reach the run through here.
        /// </summary>
        private void OnOkayClick(int rowToSelect, AnalysisType analysisTypeToSelect)
        {
            if (!this.CanOptimize())
            {
                this.InvokeShowMessage(this.LanguageService.GetString("message.select.at.least.one.strategy.sentencecase"), this.WindowTitle);
                return;
            }

            this.OnOkayClickCore(rowToSelect, analysisTypeToSelect);
        }

        /// <summary>
        /// Uses the calculator's own instance when it has one, otherwise a new one with 15 data
        /// points.
        /// </summary>
        private NearByCalculator NearByCalculator
        {
            get
            {
                return this.m_Calculator.NearByCalculator ?? this.GetNearByCalculator(15);
            }
        }

        /// <summary>
        /// Builds a new instance on each call from the current symbol, SelectedDate and
        /// DoubleFormat, so later changes to these inputs affect only later calls.
        /// </summary>
        private NearByCalculator GetNearByCalculator(int numberOfDataPoints)
        {
            return new NearByCalculator(
                this.m_EvtaTroTraderService,
                this.SelectedSymbol.Symbol,
                this.SelectedDate,
                0,
                this.DoubleFormat,
                numberOfDataPoints,
                3.25);
        }

        NearByCalculator IStrategyOptimizerInfoProvider.GetNearByCalculator(int numberOfDataPoints)
        {
            return this.GetNearByCalculator(numberOfDataPoints);
        }

        /// <summary>
        /// Results are cleared before calculating, so if Calculate throws, the working indicator is
        /// still hidden and the view is left empty with results not ready. The NoStrategies output
        /// shows a message and returns to the Optimize tab. Otherwise the output is stored, the
        /// type and format are set, the table is published, and the row is selected, which builds
        /// the chart and table. Only then is the ready flag set.
        /// </summary>
        private void OnOkayClickCore(int rowToSelect, AnalysisType analysisTypeToSelect)
        {
            StrategyOptimizerCalculatorOutput output;

            try
            {
                this.ShowWorking();
                this.OnCancelClickCore(false);

                var now = this.m_EvtaTroTraderService.GetServerTime();
                // Keeps the user's chosen day but takes the server's current time of day; a day
                // chosen at midnight with the server at 14:30 becomes that day at 14:30.
                this.m_SelectedDate = this.m_SelectedDate.Date + now.TimeOfDay;

                var input =
                    new StrategyOptimizerCalculatorInput(
                        this.SelectedSymbol.Symbol,
                        this.SelectedPrice.Value,
                        this.m_SelectedDate,
                        this.m_State.Last,
                        this.m_State.Factor,
                        this.m_State.Domestic,
                        this.m_State.Foreign,
                        this.SelectedRisk.Value,
                        this.m_State.AtTheMoneyStrike,
                        this.m_State.StrikeIncrement,
                        this.SelectedStrategies.Select(s => s.StrategyType).ToList());

                output = this.m_Calculator.Calculate(input, this.LanguageService, now);
            }
            finally
            {
                this.HideWorking();
            }
            
            if (output == StrategyOptimizerCalculatorOutput.NoStrategies)
            {
                this.InvokeShowMessage(this.LanguageService.GetString("message.no.strategies.available.sentencecase"), this.WindowTitle);
                this.CurrentTab = StrategyOptimizerTab.Optimize;
                return;
            }

            this.m_AnalysisData = output.AnalysisData;
            this.m_ChartFactory = new StrategyOptimizerChartFactory(this.NearByCalculator, this.m_AnalysisData);
            this.m_AnalysisTableFactory = new AnalysisTableFactory(this.m_AnalysisData);
            this.m_Dates = output.Dates;

            this.SelectedAnalysisType = analysisTypeToSelect;
            this.SetResultsFormat();

            this.TableOptimize = output.TableOptimize;
            this.OnAnalysisGridSelectedRowChanged(rowToSelect);

            this.m_OptimizationResultsReady = true;
        }

        SymbolData IStrategyOptimizerInfoProvider.SelectedSymbol
        {
            get
            {
                return this.SelectedSymbol;
            }
        }

        /// <summary>
        /// Category derived by the ContractSize setter. Default covers sizes of 1 or less and gives
        /// the largest risk ladder.
        /// </summary>
        private enum ContractSizeType
        {
            Default,
            Micro,
            Mini,
            Standard
        }
    }
}
