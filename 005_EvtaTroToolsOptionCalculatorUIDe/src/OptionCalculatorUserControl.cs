/*
 * Hosts an option calculator screen: a left panel of inputs and read-only results, and a tabbed
 * chart and table on the right, all driven by an OptionCalculatorViewModel. On Load, Setup runs
 * through AsyncHelper in a fixed order: localized labels, then the view model, then the format
 * helper, then the grid and chart are bound, and only then does the control subscribe to the view
 * model's PropertyChanged. After that, view model changes reach the UI through
 * OnViewModel_PropertyChanged, marshalled onto the UI thread. User edits go back through the
 * On...Selected calls, with handlers detached while code sets values. Chart series, grid columns 2
 * to 6 and the five legend labels share one index order.
 */
#region Using Directives


using System;
using System.Windows.Forms;
using DevExpress.XtraCharts;

using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.Common.ViewModel;
using EvtaTro.Tools.OptionCalculator.Model.Calculations;
using EvtaTro.Tools.OptionCalculator.View;
using EvtaTro.Tools.OptionCalculator.View.ViewModel;
using DevExpress.XtraEditors.Controls;
using EvtaTro.Tools.Common.UI.Data;
using EditorButton = DevExpress.XtraEditors.Controls.EditorButton;
using FormatHelper = EvtaTro.Tools.Common.UI.Helpers.FormatHelper;

#endregion

namespace EvtaTro.Tools.OptionCalculator.UI.DevEx
{
    public class OptionCalculatorUserControl : Common.UI.DevEx.Controls.EvtaTroToolsUserControl
    {
        #region Nested Types

        /// <summary>
        /// Carries only the property name across Invoke, so the switch in
        /// OnViewModel_PropertyChanged runs on the UI thread.
        /// </summary>
        private delegate void OnPropertyChangedDelegate(string propertyName);

        #endregion

        #region Fields

        /// <summary>
        /// Stays false until SetupChart has created the series, so that ResetChartStyle does not
        /// index chtResults.Series before it holds NUM_SERIES entries.
        /// </summary>
        private bool m_IsSeriesSetup = false;
        /// <summary>
        /// Number of chart series. SetupLegend maps series i to grid column i + 2, so with 5 series
        /// the legend covers columns 2 through 6, the four DaysToExpire columns and Expiration.
        /// </summary>
        private const int NUM_SERIES = 5;
        /// <summary>
        /// Passed to ChartHelper.SetupAxisSpacing for the Y axis on every ChartData change.
        /// </summary>
        private const double CHART_SPACING = 0.01;
        /// <summary>
        /// Passed with the view model's DoubleFormat to ChartHelper.SetupUnderlyingAxisSpacing for
        /// the X axis.
        /// </summary>
        private const int XAXIS_RANGE_THRESHOLD = 15;
        private OptionCalculatorViewModel m_ViewModel = null;
        private DoubleFormatHelper m_DoubleFormatHelper = null;
        /// <summary>
        /// Legend labels indexed like the chart series. They sit in the left parameter group rather
        /// than on the chart, whose built-in legend InitializeComponent hides.
        /// </summary>
        private readonly DevExpress.XtraEditors.LabelControl[] legendLabels = new DevExpress.XtraEditors.LabelControl[NUM_SERIES];

        private System.ComponentModel.IContainer components;
        private DevExpress.XtraEditors.LabelControl lblSymbol;
        private DevExpress.XtraEditors.LookUpEdit cboLongSymbols;
        private EvtaTro.Tools.Common.UI.DevEx.Controls.LookUpDateEditControl cboTenor;
        private DevExpress.XtraEditors.LabelControl lblTenor;
        private DevExpress.XtraEditors.LookUpEdit cboType;
        private DevExpress.XtraEditors.LabelControl lblType;
        private DevExpress.XtraEditors.SpinEdit spnStrike;
        private DevExpress.XtraEditors.LabelControl lblStrike;
        private DevExpress.XtraEditors.LabelControl lblUnderlying;
        private DevExpress.XtraEditors.TextEdit txtCash;
        private DevExpress.XtraEditors.TextEdit txtVolatility;
        private DevExpress.XtraEditors.LabelControl lblVol;
        private DevExpress.XtraEditors.TextEdit txtDays;
        private DevExpress.XtraEditors.LabelControl lblDtE;
        private DevExpress.XtraEditors.TextEdit txtDeviation;
        private DevExpress.XtraEditors.LabelControl lblStdDev;
        private DevExpress.XtraEditors.TextEdit txtOption;
        private DevExpress.XtraEditors.LabelControl lblOpt;
        private DevExpress.XtraEditors.TextEdit txtDelta;
        private DevExpress.XtraEditors.LabelControl lblDel;
        private DevExpress.XtraEditors.TextEdit txtGamma;
        private DevExpress.XtraEditors.LabelControl lblGam;
        private DevExpress.XtraEditors.TextEdit txtTheta;
        private DevExpress.XtraEditors.LabelControl lblThe;
        private DevExpress.XtraEditors.TextEdit txtVega;
        private DevExpress.XtraEditors.LabelControl lblVeg;
        private DevExpress.XtraEditors.PanelControl pnlParameters;
        private DevExpress.XtraEditors.GroupControl frmPosition;
        private DevExpress.XtraEditors.PanelControl pnlRight;
        private DevExpress.XtraEditors.PanelControl pnlTableAndGraph;
        private DevExpress.XtraTab.XtraTabControl tabControl;
        private DevExpress.XtraTab.XtraTabPage tabPageGraph;
        private DevExpress.XtraCharts.ChartControl chtResults;
        private DevExpress.XtraTab.XtraTabPage tabPageTable;
        private DevExpress.XtraGrid.GridControl flexResults;
        private DevExpress.XtraGrid.Views.Grid.GridView flexResultsView;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnUnderlying;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnVolatility;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnDaysToExpire0;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnDaysToExpire1;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnDaysToExpire2;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnDaysToExpire3;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnExpiration;
        private DevExpress.XtraGrid.Views.Grid.GridView gridView1;
        private DevExpress.XtraEditors.PanelControl pnlButtons;
        private DevExpress.XtraEditors.SimpleButton btnGetLivePrices;
        private DevExpress.XtraEditors.SimpleButton btnExecute;
        private DevExpress.XtraEditors.TextEdit txtAsk;
        private DevExpress.XtraEditors.LabelControl lblAsk;
        private DevExpress.XtraEditors.TextEdit txtBid;
        private DevExpress.XtraEditors.LabelControl lblBid;
        private DevExpress.XtraEditors.LabelControl lblExpirationLegend;
        private DevExpress.XtraEditors.LabelControl lblDtE0Legend;
        private DevExpress.XtraEditors.LabelControl lblDtE1Legend;
        private DevExpress.XtraEditors.LabelControl lblDtE2Legend;
        private DevExpress.XtraEditors.LabelControl lblDtE3Legend;
        private EvtaTro.Tools.Common.UI.DevEx.Controls.WaitingControl waitingControl1;

        #endregion

        #region Constructors

        /// <summary>
        /// The designer controls must exist before the legend array is filled. The fill order (DtE0
        /// to DtE3, then Expiration) must match the series order and the grid column order, because
        /// SetupLegend pairs them by index.
        /// </summary>
        public OptionCalculatorUserControl(Common.Services.Language.ILanguageService languageService)
            : base(languageService)
        {
            InitializeComponent();
            legendLabels[0] = lblDtE0Legend;
            legendLabels[1] = lblDtE1Legend;
            legendLabels[2] = lblDtE2Legend;
            legendLabels[3] = lblDtE3Legend;
            legendLabels[4] = lblExpirationLegend;
        }

        #endregion

        #region Properties

        public override string MenuCommandText
        {
            get
            {
                return LanguageService.GetString("label.option.calculator.titlecase");
            }
        }

        /// <summary>
        /// Name under which this control's settings are stored in configuration.
        /// </summary>
        public override string ConfigurationSectionName
        {
            get
            {
                return "optionCalculator";
            }
        }

        /// <summary>
        /// Style class that GetStyle&lt;OptionCalculatorStyle&gt;() resolves. ResetSeriesColors
        /// reads the series colors from it.
        /// </summary>
        public override System.Type StyleType
        {
            get
            {
                return typeof(OptionCalculatorStyle);
            }
        }

        /// <summary>
        /// Hands the base class the small spinner in the button panel, which ShowWorking and
        /// HideWorking toggle.
        /// </summary>
        protected override WaitingControl WaitControl
        {
            get
            {
                return waitingControl1;
            }
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Replays the current symbol selection so the view model recomputes, then rebinds the
        /// tenor editor, because the symbol change may replace the tenor list.
        /// </summary>
        override public void Reload()
        {
            m_ViewModel.OnSymbolSelected(m_ViewModel.SelectedSymbol);
            SetupTenors();
        }

        /// <summary>
        /// Forces the working indicator off after base close handling, so it cannot stay visible if
        /// a background operation is still running.
        /// </summary>
        public override void OnBeforeClose()
        {
            base.OnBeforeClose();
            ForceHideWorking();
        }

        /// <summary>
        /// Both helpers return early if their part is not built yet (no grid helper, or series not
        /// set up), so a style change that arrives before Setup completes is ignored instead of
        /// throwing.
        /// </summary>
        protected override void ResetStyle()
        {
            base.ResetStyle();
            ResetGridStyle();
            ResetChartStyle();
        }

        /// <summary>
        /// Runs the whole Setup sequence through AsyncHelper, with OnUnhandledException as its
        /// error callback.
        /// </summary>
        private void OptionCalculatorUserControl_Load(object sender, EventArgs e)
        {
            new AsyncHelper(Setup, OnUnhandledException).Execute();
        }

        private void m_ViewModel_HideWorkingScreen(object sender, EventArgs e)
        {
            HideWorking();
        }

        private void m_ViewModel_ShowWorkingScreen(object sender, EventArgs e)
        {
            ShowWorking();
        }

        /// <summary>
        /// Forwards view model messages to the shared static ShowMessage of the base control type.
        /// </summary>
        private void m_ViewModel_ShowMessage(object sender, ShowMessageEventArgs e)
        {
            EvtaTroToolsUserControl.ShowMessage(e.Message, e.Caption);
        }

        /// <summary>
        /// View model notifications may arrive off the UI thread. Invoke blocks until the UI thread
        /// has handled the property, so updates stay in order.
        /// </summary>
        private void m_ViewModel_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (InvokeRequired)
            {
                Invoke(new OnPropertyChangedDelegate(OnViewModel_PropertyChanged), new object[] { e.PropertyName });
                return;
            }

            OnViewModel_PropertyChanged(e.PropertyName);
        }

        /// <summary>
        /// Maps each view model property name to the controls it feeds; unknown names are ignored.
        /// txtDeviation is rewritten on both DaysToExpire and Volatility changes, since there is no
        /// case for StandardDeviation itself. Theta and Vega always use Precision3, and
        /// DaysToExpire uses the default format, whatever the format helper holds.
        /// </summary>
        private void OnViewModel_PropertyChanged(string propertyName)
        {
            switch (propertyName)
            {
                case "Strikes":
                    SetupStrikes();
                    break;
                case "Types":
                    SetupTypes();
                    break;
                case "TableData":
                    OnTableDataChanged();
                    break;
                // New chart data can change the X range, so axis spacing is recomputed after the
                // points are replaced.
                case "ChartData":
                    OnChartDataChanged();
                    SetAxisSpacing();
                    break;
                case "DaysToExpire":
                    txtDays.Text = FormatHelper.FormatDouble(m_ViewModel.DaysToExpire, DoubleFormat.Default);
                    txtDeviation.Text = FormatHelper.FormatDouble(m_ViewModel.StandardDeviation, m_DoubleFormatHelper.Format);
                    break;
                case "Underlying":
                    txtCash.Text = FormatHelper.FormatDouble(m_ViewModel.Underlying, m_DoubleFormatHelper.Format);
                    break;
                case "Premium":
                    txtOption.Text = FormatHelper.FormatDouble(m_ViewModel.Premium, m_DoubleFormatHelper.Format);
                    break;
                case "Volatility":
                    txtVolatility.Text = Common.UI.DevEx.Helpers.FormatHelper.FormatStringDouble(m_ViewModel.Volatility, m_DoubleFormatHelper.VolatilityFormatString);
                    txtDeviation.Text = FormatHelper.FormatDouble(m_ViewModel.StandardDeviation, m_DoubleFormatHelper.Format);
                    break;
                case "Gamma":
                    txtGamma.Text = Common.UI.DevEx.Helpers.FormatHelper.FormatStringDouble(m_ViewModel.Gamma, m_DoubleFormatHelper.GammaFormatString);
                    break;
                case "Delta":
                    txtDelta.Text = Common.UI.DevEx.Helpers.FormatHelper.FormatStringDouble(m_ViewModel.Delta, m_DoubleFormatHelper.DeltaFormatString);
                    break;
                case "Theta":
                    txtTheta.Text = FormatHelper.FormatDouble(m_ViewModel.Theta, DoubleFormat.Precision3);
                    break;
                case "Vega":
                    txtVega.Text = FormatHelper.FormatDouble(m_ViewModel.Vega, DoubleFormat.Precision3);
                    break;
                case "Bid":
                    txtBid.Text = FormatHelper.FormatDouble(m_ViewModel.Bid, m_DoubleFormatHelper.Format);
                    break;
                case "Ask":
                    txtAsk.Text = FormatHelper.FormatDouble(m_ViewModel.Ask, m_DoubleFormatHelper.Format);
                    break;
                case "TenorEditMode":
                    UpdateTenorEditMode();
                    break;
            }
        }

        /// <summary>
        /// The try/finally hides the working indicator even if OnSymbolSelected throws. The tenors
        /// are rebound afterwards because they depend on the newly selected symbol.
        /// </summary>
        private void cboLongSymbols_EditValueChanged(object sender, EventArgs e)
        {
            try
            {
                ShowWorking();
                m_ViewModel.OnSymbolSelected(LookUpEditBindingHelper.GetEditValue<SymbolData>(cboLongSymbols));
                SetupTenors();
            }
            finally
            {
                HideWorking();
            }
        }

        /// <summary>
        /// Spin values arrive as decimals and are converted to double for the view model.
        /// </summary>
        private void spnStrike_EditValueChanged(object sender, EventArgs e)
        {
            m_ViewModel.OnStrikeSelected(Convert.ToDouble(spnStrike.EditValue));
        }

        private void cboType_EditValueChanged(object sender, EventArgs e)
        {
            m_ViewModel.OnTypeSelected(LookUpEditBindingHelper.GetEditValue<TypeData>(cboType));
        }

        /// <summary>
        /// The tenor editor reports which of its two editors changed. Index mode passes the chosen
        /// TenorData from the lookup, Date mode passes the raw date from the date editor, and any
        /// other mode is ignored.
        /// </summary>
        private void cboTenor_EditValueChanged(object sender, LookUpDateEventArgs e)
        {
            switch (e.EditMode)
            {
                case LookUpDateEditMode.Index:
                    m_ViewModel.OnTenorSelected(LookUpEditBindingHelper.GetEditValue<TenorData>(cboTenor.LookUpEdit));
                    break;
                case LookUpDateEditMode.Date:
                    m_ViewModel.OnTenorSelected(Convert.ToDateTime(cboTenor.DateEdit.EditValue));
                    break;
            }
        }

        private void btnExecute_Click(object sender, EventArgs e)
        {
            new AsyncHelper(OnExecuteClick, OnUnhandledException).Execute();
        }

        private void btnGetLivePrices_Click(object sender, EventArgs e)
        {
            new AsyncHelper(m_ViewModel.OnGetLivePricesClick, OnUnhandledException).Execute();
        }

        /// <summary>
        /// Legend labels make sense only next to the chart, so they appear and disappear with the
        /// graph tab.
        /// </summary>
        private void tabPageGraph_VisibleChanged(object sender, EventArgs e)
        {
            ShowLegendLabels(tabPageGraph.Visible);
        }

        /// <summary>
        /// Same UI-thread marshalling as for the view model, here for format changes.
        /// </summary>
        private void m_DoubleFormatHelper_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (InvokeRequired)
            {
                Invoke(new Action<string>(OnDoubleFormatHelper_PropertyChanged), new object[] { e.PropertyName });
                return;
            }

            OnDoubleFormatHelper_PropertyChanged(e.PropertyName);
        }

        /// <summary>
        /// A FormatString change reformats every text box and grid column. The other three names
        /// each refresh only their own text box.
        /// </summary>
        private void OnDoubleFormatHelper_PropertyChanged(string propertyName)
        {
            switch (propertyName)
            {
                case "FormatString":
                    SetupFormatting();
                    break;
                case "VolatilityFormatString":
                    SetupVolatilityFormatting();
                    break;
                case "DeltaFormatString":
                    SetupDeltaFormatting();
                    break;
                case "GammaFormatString":
                    SetupGammaFormatting();
                    break;
            }
        }

        /// <summary>
        /// Errors raised while the control is closing are dropped. Otherwise they are passed to the
        /// shared exception processing and shown in a message box.
        /// </summary>
        private void OnUnhandledException(Exception ex)
        {
            if (!isControlClosing)
            {
                Common.UI.Helpers.ExceptionHelper.ProcessUnhandledException(ex);
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Order matters: UpdateGrid relocalizes the column captions before UpdateChart, because
        /// UpdateChart calls OnChartDataChanged, which copies those captions into the legend
        /// labels.
        /// </summary>
        protected override void UpdateOnCultureChange()
        {
            base.UpdateOnCultureChange();
            SetupLabels();
            SetupTabs();
            SetupButtons();
            SetupTypes();
            SetupStrikes();
            UpdateGrid();
            UpdateTenors();
            SetupControlsFormatting();
            UpdateChart();
        }

        #endregion

        #region Setup

        /// <summary>
        /// Skipped in the designer. Labels and placeholder combobox data are set before the view
        /// model exists. The format helper needs the view model, so it is built after it.
        /// PropertyChanged is subscribed last, so changes raised during m_ViewModel.Setup or
        /// initial binding are not handled here; OnAfterCreateViewModelCore pushes the initial
        /// state directly instead. Any failure is logged, reported, and the working indicator is
        /// still hidden.
        /// </summary>
        private void Setup()
        {
            if (DesignMode)
            {
                return;
            }

            try
            {
                ShowWorking();
                LanguageService.ApplyCulture();
                OnBeforeCreateViewModel();
                CreateViewModel();
                m_DoubleFormatHelper = new DoubleFormatHelper(m_ViewModel);
                m_DoubleFormatHelper.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(m_DoubleFormatHelper_PropertyChanged);
                OnAfterCreateViewModel();
                SubscribeToModelEvents();
                OnLoaded();
            }
            catch (Exception ex)
            {
                Common.Services.Logging.LoggingService.Instance.Log(ex);
                OnUnhandledException(ex);
            }
            finally
            {
                HideWorking();
            }
        }

        /// <summary>
        /// Working-screen and message events are wired before m_ViewModel.Setup, so that anything
        /// Setup raises on them reaches this control.
        /// </summary>
        private void CreateViewModel()
        {
            m_ViewModel = new OptionCalculatorViewModel(EvtaTroTraderService, LanguageService, new Model.Calculations.OptionCalculator(EvtaTroTraderService));
            ShowContents();
            m_ViewModel.ShowWorkingScreen += new EventHandler(m_ViewModel_ShowWorkingScreen);
            m_ViewModel.HideWorkingScreen += new EventHandler(m_ViewModel_HideWorkingScreen);
            m_ViewModel.ShowMessage += new EventHandler<ShowMessageEventArgs>(m_ViewModel_ShowMessage);
            m_ViewModel.Setup();
            OnViewModelCreated(m_ViewModel);
        }

        private void SubscribeToModelEvents()
        {
            m_ViewModel.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(m_ViewModel_PropertyChanged);
        }

        /// <summary>
        /// Setup may run off the UI thread, so the control-touching work is marshalled with Invoke.
        /// </summary>
        private void OnBeforeCreateViewModel()
        {
            if (InvokeRequired)
            {
                Invoke(new MethodInvoker(OnBeforeCreateViewModelCore));
                return;
            }

            OnBeforeCreateViewModelCore();
        }

        /// <summary>
        /// Runs before any view model exists, so the comboboxes get the placeholder lists rather
        /// than real data.
        /// </summary>
        private void OnBeforeCreateViewModelCore()
        {
            SetupLabels();
            SetTextBoxesReadonly();
            SetupTabs();
            SetupButtons();
            SetupComboboxes();
        }

        /// <summary>
        /// Same marshalling as OnBeforeCreateViewModel, for the binding work that needs the view
        /// model.
        /// </summary>
        private void OnAfterCreateViewModel()
        {
            if (InvokeRequired)
            {
                Invoke(new MethodInvoker(OnAfterCreateViewModelCore));
                return;
            }

            OnAfterCreateViewModelCore();
        }

        /// <summary>
        /// Grid before chart: SetupChart ends in SetupLegend, which reads grid column captions that
        /// SetupGrid set through OnTableDataChanged. SetupFormatting comes after the grid so that
        /// its columns exist to receive display formats.
        /// </summary>
        private void OnAfterCreateViewModelCore()
        {
            SetupGrid();
            SetupChart();
            SetupSymbols();
            SetupTenors();
            SetupTypes();
            SetupStrikes();
            SetupFormatting();
            SetupExecuteEnabled();
            SetupLegend();
        }

        /// <summary>
        /// Copies the view model's ExecuteEnabled flag to the button at setup time.
        /// </summary>
        private void SetupExecuteEnabled()
        {
            btnExecute.Enabled = m_ViewModel.ExecuteEnabled;
        }

        private void SetTextBoxesReadonly()
        {
            TextBoxHelper.SetReadOnly(txtCash);
            TextBoxHelper.SetReadOnly(txtDays);
            TextBoxHelper.SetReadOnly(txtDelta);
            TextBoxHelper.SetReadOnly(txtGamma);
            TextBoxHelper.SetReadOnly(txtOption);
            TextBoxHelper.SetReadOnly(txtTheta);
            TextBoxHelper.SetReadOnly(txtVega);
            TextBoxHelper.SetReadOnly(txtVolatility);
        }

        private void SetupLabels()
        {
            lblSymbol.Text = LanguageService.GetString("lbl.symbol.titlecase");
            lblType.Text = LanguageService.GetString("col.type");
            lblTenor.Text = LanguageService.GetString("lbl.expiry");
            lblStrike.Text = LanguageService.GetString("lbl.strike");
            lblUnderlying.Text = LanguageService.GetString("lbl.cash");
            lblOpt.Text = LanguageService.GetString("lbl.last");
            lblVol.Text = LanguageService.GetString("label.volatility.percent.abbr.titlecase");
            lblDtE.Text = LanguageService.GetString("label.days.to.expire.titlecase");
            lblStdDev.Text = LanguageService.GetString("label.deviation.titlecase");
            lblGam.Text = LanguageService.GetString("col.gamma");
            lblDel.Text = LanguageService.GetString("col.delta");
            lblVeg.Text = LanguageService.GetString("col.vega");
            lblThe.Text = LanguageService.GetString("col.theta");
            lblBid.Text = LanguageService.GetString("lbl.bid");
            lblAsk.Text = LanguageService.GetString("lbl.ask");
        }

        private void SetupTabs()
        {
            tabPageTable.Text = LanguageService.GetString("label.table.titlecase");
            tabPageGraph.Text = LanguageService.GetString("label.graph.titlecase");
        }

        private void SetupButtons()
        {
            btnGetLivePrices.Text = LanguageService.GetString("action.get.live.prices.titlecase");
            btnExecute.Text = LanguageService.GetString("action.execute.titlecase");
        }

        /// <summary>
        /// Rewrites all displayed values, then the grid column display formats, using the current
        /// format helper settings.
        /// </summary>
        private void SetupFormatting()
        {
            SetupControlsFormatting();
            SetupGridFormatting();
        }

        /// <summary>
        /// Reformats every value box from the current view model values. It is also used on culture
        /// change, so number and date formats follow the new culture.
        /// </summary>
        private void SetupControlsFormatting()
        {
            txtCash.Text = FormatHelper.FormatDouble(m_ViewModel.Underlying, m_DoubleFormatHelper.Format);
            txtDays.Text = FormatHelper.FormatDouble(m_ViewModel.DaysToExpire, DoubleFormat.Default);
            txtDeviation.Text = FormatHelper.FormatDouble(m_ViewModel.StandardDeviation, m_DoubleFormatHelper.Format);
            txtOption.Text = FormatHelper.FormatDouble(m_ViewModel.Premium, m_DoubleFormatHelper.Format);
            txtAsk.Text = FormatHelper.FormatDouble(m_ViewModel.Ask, m_DoubleFormatHelper.Format);
            txtBid.Text = FormatHelper.FormatDouble(m_ViewModel.Bid, m_DoubleFormatHelper.Format);
            txtTheta.Text = FormatHelper.FormatDouble(m_ViewModel.Theta, DoubleFormat.Precision3);
            txtVega.Text = FormatHelper.FormatDouble(m_ViewModel.Vega, DoubleFormat.Precision3);
            SetupDeltaFormatting();
            SetupGammaFormatting();
            SetupVolatilityFormatting();
            SetupTenorFormatting();
        }

        private void SetupVolatilityFormatting()
        {
            txtVolatility.Text = Common.UI.DevEx.Helpers.FormatHelper.FormatStringDouble(m_ViewModel.Volatility, m_DoubleFormatHelper.VolatilityFormatString);
        }

        private void SetupDeltaFormatting()
        {
            txtDelta.Text = Common.UI.DevEx.Helpers.FormatHelper.FormatStringDouble(m_ViewModel.Delta, m_DoubleFormatHelper.DeltaFormatString);
        }

        private void SetupGammaFormatting()
        {
            txtGamma.Text = Common.UI.DevEx.Helpers.FormatHelper.FormatStringDouble(m_ViewModel.Gamma, m_DoubleFormatHelper.GammaFormatString);
        }

        /// <summary>
        /// Applies the localized date pattern to the date half of the tenor editor.
        /// </summary>
        private void SetupTenorFormatting()
        {
            Common.UI.DevEx.Helpers.FormatHelper.SetDateEditFormat(cboTenor.DateEdit, LanguageService.GetString("other.format.option.sheet.date.pattern"));
        }

        /// <summary>
        /// Binds the placeholder lists and selects their first item. For cboType the handler is
        /// detached around the assignment, so that setting the placeholder does not call
        /// OnTypeSelected.
        /// </summary>
        private void SetupComboboxes()
        {
            LookUpEditBindingHelper.SetupSymbols(cboLongSymbols, m_blankSymbol, m_blankSymbol[0], new EventHandler(cboLongSymbols_EditValueChanged));
            LookUpEditBindingHelper.SetupTenorsLookUpDateEdit(cboTenor, m_blankTenor, m_blankTenor[0], new EventHandler<LookUpDateEventArgs>(cboTenor_EditValueChanged));

            cboType.EditValueChanged -= new EventHandler(cboType_EditValueChanged);
            cboType.Properties.DataSource = m_blankType;
            cboType.EditValue = m_blankType[0].Type;
            cboType.EditValueChanged += new EventHandler(cboType_EditValueChanged);
        }

        private void SetupSymbols()
        {
            // The helper receives the handler along with the data, which lets it manage that
            // handler while it rebinds.
            LookUpEditBindingHelper.SetupSymbols(cboLongSymbols, m_ViewModel.Symbols, m_ViewModel.SelectedSymbol, new EventHandler(cboLongSymbols_EditValueChanged));
        }

        private void SetupTenors()
        {
            LookUpEditBindingHelper.SetupTenorsLookUpDateEdit(cboTenor, m_ViewModel.Tenors, m_ViewModel.SelectedTenor, m_ViewModel.TenorEditMode, new EventHandler<LookUpDateEventArgs>(cboTenor_EditValueChanged));
        }

        /// <summary>
        /// The view model rebuilds localized tenor text first; rebinding afterwards makes the
        /// editor show it.
        /// </summary>
        private void UpdateTenors()
        {
            m_ViewModel.UpdateTenorsLocalization();
            SetupTenors();
        }

        /// <summary>
        /// Switching between index and date entry first maps the current selection into the new
        /// mode. If no mapping exists, the editor is left untouched. The view model is notified
        /// only when the mapped value differs, e.g. if the mapped tenor's date is not the
        /// previously selected date, OnTenorSelected recalculates for it; if it is the same date,
        /// nothing is recalculated.
        /// </summary>
        private void UpdateTenorEditMode()
        {
            LookUpDateEditMode editMode = m_ViewModel.TenorEditMode;
            DateTime previousValue = m_ViewModel.SelectedTenor.Value;
            TenorData tenorData = TenorDataExtensions.GetTenorData(m_ViewModel.Tenors, editMode, m_ViewModel.SelectedTenor);
            if (tenorData == null)
            {
                return;
            }

            LookUpEditBindingHelper.SetupTenorsLookUpDateEdit(cboTenor, m_ViewModel.Tenors, tenorData, editMode, new EventHandler<LookUpDateEventArgs>(cboTenor_EditValueChanged));
            if (tenorData.Value != previousValue)
            {
                m_ViewModel.OnTenorSelected(tenorData);
            }
        }

        /// <summary>
        /// The handler is detached so the programmatic EditValue assignment does not call
        /// OnTypeSelected. DataSource is set to null first so the lookup rebinds even if Types is
        /// the same list instance. Selection is by the Type value, with Text as the display member.
        /// </summary>
        private void SetupTypes()
        {
            cboType.EditValueChanged -= new EventHandler(cboType_EditValueChanged);
            cboType.Properties.DataSource = null;
            cboType.Properties.DataSource = m_ViewModel.Types;
            cboType.Properties.DisplayMember = "Text";
            cboType.Properties.ValueMember = "Type";
            cboType.EditValue = m_ViewModel.SelectedType.Type;
            LookUpEditBindingHelper.FinishSetupLookUpEdit(cboType);
            cboType.EditValueChanged += new EventHandler(cboType_EditValueChanged);
        }

        /// <summary>
        /// The handler is detached while increment, range, value and display precision are set, so
        /// that the default strike is not sent back to the view model as a user choice.
        /// </summary>
        private void SetupStrikes()
        {
            spnStrike.EditValueChanged -= new EventHandler(spnStrike_EditValueChanged);
            spnStrike.Properties.Increment = Convert.ToDecimal(m_ViewModel.StrikeProperties.StrikeIncrement);
            spnStrike.Properties.MinValue = m_ViewModel.StrikeProperties.MinStrike;
            spnStrike.Properties.MaxValue = m_ViewModel.StrikeProperties.MaxStrike;
            spnStrike.Value = Convert.ToDecimal(m_ViewModel.StrikeProperties.DefaultValue);
            Common.UI.DevEx.Helpers.FormatHelper.SetSpinEditFormat(spnStrike, m_ViewModel.StrikeProperties.Precision);
            spnStrike.EditValueChanged += new EventHandler(spnStrike_EditValueChanged);
        }

        /// <summary>
        /// The series must exist before OnChartDataChanged fills them. The flag is set before
        /// ResetChartStyle because that method does nothing until it is true.
        /// </summary>
        private void SetupChart()
        {
            SetupSeries();
            OnChartDataChanged();
            m_IsSeriesSetup = true;

            ResetChartStyle();

            XYDiagram diagram = chtResults.Diagram as XYDiagram;

            ChartHelper.SetupAxes(diagram);
            SetAxisSpacing();
            ChartHelper.SetupAxesTitles(diagram, LanguageService.GetString("label.underlying.price.titlecase"), string.Empty);
            ChartHelper.SetupGridLines(diagram, true, true);
        }

        private void SetAxisFormating()
        {
            XYDiagram diagram = chtResults.Diagram as XYDiagram;
            if (diagram == null)
            {
                return;
            }

            ChartHelper.SetupAxisFormating(diagram.AxisX);
            ChartHelper.SetupAxisFormating(diagram.AxisY);
        }

        /// <summary>
        /// Returns early if the chart has no XY diagram.
        /// </summary>
        private void SetAxisSpacing()
        {
            XYDiagram diagram = chtResults.Diagram as XYDiagram;
            if (diagram == null)
            {
                return;
            }

            ChartHelper.SetupUnderlyingAxisSpacing(diagram.AxisX, m_ViewModel.DoubleFormat, XAXIS_RANGE_THRESHOLD);
            ChartHelper.SetupAxisSpacing(diagram.AxisY, CHART_SPACING);
        }

        /// <summary>
        /// Colors and title depend on the series created in SetupChart; before then this is a
        /// no-op.
        /// </summary>
        private void ResetChartStyle()
        {
            if (!m_IsSeriesSetup)
            {
                return;
            }

            StyleHelper.ApplyStyleToChart(chtResults);
            ResetSeriesColors();
            ResetChartTitle();
        }

        /// <summary>
        /// Titles are cleared first so that restyling does not stack a second title.
        /// </summary>
        private void ResetChartTitle()
        {
            chtResults.Titles.Clear();
            ChartHelper.SetupChartTitle(chtResults, LanguageService.GetString("label.option.premium.titlecase"));
        }

        /// <summary>
        /// Always rebuilds exactly NUM_SERIES empty line series. OnChartDataChanged and
        /// ResetSeriesColors address them by index 0 to 4.
        /// </summary>
        private void SetupSeries()
        {
            chtResults.Series.Clear();
            for (int i = 0; i < NUM_SERIES; i++)
            {
                DevExpress.XtraCharts.Series series = ChartHelper.GetLineViewSeries();
                chtResults.Series.Add(series);
            }
        }

        /// <summary>
        /// The style must provide at least NUM_SERIES colors. The legend is refreshed afterwards so
        /// the label colors follow the new series colors.
        /// </summary>
        private void ResetSeriesColors()
        {
            System.Drawing.Color[] colors = GetStyle<OptionCalculatorStyle>().GetSeriesColors();
            for (int i = 0; i < NUM_SERIES; i++)
            {
                chtResults.Series[i].View.Color = colors[i];
            }

            SetupLegend();
        }

        /// <summary>
        /// Label i takes its text from grid column i + 2 and its color from series i; e.g. label 0
        /// gets column 2's caption, DaysToExpire0, and series 0's color. Column 0 (underlying) and
        /// column 1 (volatility) are not plotted.
        /// </summary>
        private void SetupLegend()
        {
            for (int i = 0; i < legendLabels.Length; i++)
            {
                legendLabels[i].Text = flexResultsView.Columns[i + 2].Caption;
                legendLabels[i].ForeColor = chtResults.Series[i].View.Color;
            }
        }

        private void ShowLegendLabels(bool show)
        {
            foreach (DevExpress.XtraEditors.LabelControl legendLabel in legendLabels)
            {
                legendLabel.Visible = show;
            }
        }

        #endregion

        #region Event handlers

        /// <summary>
        /// With no chart data, or no series in it, all five series are emptied. Otherwise view
        /// model series i feeds chart series i, so the two lists are expected to share that index
        /// order.
        /// </summary>
        private void OnChartDataChanged()
        {
            for (int i = 0; i < NUM_SERIES; i++)
            {
                if (m_ViewModel.ChartData == null || m_ViewModel.ChartData.Series == null || m_ViewModel.ChartData.Series.Length < 1)
                {
                    chtResults.Series[i].Points.Clear();
                    continue;
                }

                DevExpress.XtraCharts.Series series = chtResults.Series[i];
                ChartSeriesPoint[] points = m_ViewModel.ChartData.Series[i].Points;
                ChartHelper.UpdateSeries(series, points);
            }

            SetupLegend();
        }

        #endregion

        #region Helper

        /// <summary>
        /// Refreshes the localized titles and replays the data so the legend labels pick up the new
        /// captions.
        /// </summary>
        private void UpdateChart()
        {
            ChartHelper.UpdateChartTitle(chtResults, LanguageService.GetString("label.option.premium.titlecase"));
            ChartHelper.SetupAxesTitles(chtResults.Diagram as XYDiagram,
                                        LanguageService.GetString("label.underlying.price.titlecase"),
                                        string.Empty);
            OnChartDataChanged();
        }

        /// <summary>
        /// Designer layout. Things that other code relies on: the legend labels sit inside
        /// frmPosition, the chart's own legend is hidden, tabPageGraph's VisibleChanged drives
        /// legend visibility, and the grid column order (underlying, volatility, DaysToExpire0 to
        /// 3, expiration) fixes the i + 2 offset used by SetupLegend.
        /// </summary>
        private void InitializeComponent()
        {
            DevExpress.XtraCharts.PointSeriesLabel pointSeriesLabel3 = new DevExpress.XtraCharts.PointSeriesLabel();
            DevExpress.XtraCharts.LineSeriesView lineSeriesView4 = new DevExpress.XtraCharts.LineSeriesView();
            this.lblSymbol = new DevExpress.XtraEditors.LabelControl();
            this.cboLongSymbols = new DevExpress.XtraEditors.LookUpEdit();
            this.cboTenor = new EvtaTro.Tools.Common.UI.DevEx.Controls.LookUpDateEditControl();
            this.lblTenor = new DevExpress.XtraEditors.LabelControl();
            this.cboType = new DevExpress.XtraEditors.LookUpEdit();
            this.lblType = new DevExpress.XtraEditors.LabelControl();
            this.spnStrike = new DevExpress.XtraEditors.SpinEdit();
            this.lblStrike = new DevExpress.XtraEditors.LabelControl();
            this.lblUnderlying = new DevExpress.XtraEditors.LabelControl();
            this.txtCash = new DevExpress.XtraEditors.TextEdit();
            this.txtVolatility = new DevExpress.XtraEditors.TextEdit();
            this.lblVol = new DevExpress.XtraEditors.LabelControl();
            this.txtDays = new DevExpress.XtraEditors.TextEdit();
            this.lblDtE = new DevExpress.XtraEditors.LabelControl();
            this.txtDeviation = new DevExpress.XtraEditors.TextEdit();
            this.lblStdDev = new DevExpress.XtraEditors.LabelControl();
            this.txtOption = new DevExpress.XtraEditors.TextEdit();
            this.lblOpt = new DevExpress.XtraEditors.LabelControl();
            this.txtDelta = new DevExpress.XtraEditors.TextEdit();
            this.lblDel = new DevExpress.XtraEditors.LabelControl();
            this.txtGamma = new DevExpress.XtraEditors.TextEdit();
            this.lblGam = new DevExpress.XtraEditors.LabelControl();
            this.txtTheta = new DevExpress.XtraEditors.TextEdit();
            this.lblThe = new DevExpress.XtraEditors.LabelControl();
            this.txtVega = new DevExpress.XtraEditors.TextEdit();
            this.lblVeg = new DevExpress.XtraEditors.LabelControl();
            this.pnlParameters = new DevExpress.XtraEditors.PanelControl();
            this.frmPosition = new DevExpress.XtraEditors.GroupControl();
            this.pnlRight = new DevExpress.XtraEditors.PanelControl();
            this.pnlTableAndGraph = new DevExpress.XtraEditors.PanelControl();
            this.tabControl = new DevExpress.XtraTab.XtraTabControl();
            this.tabPageGraph = new DevExpress.XtraTab.XtraTabPage();
            this.chtResults = new DevExpress.XtraCharts.ChartControl();
            this.tabPageTable = new DevExpress.XtraTab.XtraTabPage();
            this.flexResults = new DevExpress.XtraGrid.GridControl();
            this.flexResultsView = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.gridColumnUnderlying = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnVolatility = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnDaysToExpire0 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnDaysToExpire1 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnDaysToExpire2 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnDaysToExpire3 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnExpiration = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.pnlButtons = new DevExpress.XtraEditors.PanelControl();
            this.btnGetLivePrices = new DevExpress.XtraEditors.SimpleButton();
            this.btnExecute = new DevExpress.XtraEditors.SimpleButton();
            this.txtAsk = new DevExpress.XtraEditors.TextEdit();
            this.lblAsk = new DevExpress.XtraEditors.LabelControl();
            this.txtBid = new DevExpress.XtraEditors.TextEdit();
            this.lblBid = new DevExpress.XtraEditors.LabelControl();
            this.lblExpirationLegend = new DevExpress.XtraEditors.LabelControl();
            this.lblDtE3Legend = new DevExpress.XtraEditors.LabelControl();
            this.lblDtE2Legend = new DevExpress.XtraEditors.LabelControl();
            this.lblDtE1Legend = new DevExpress.XtraEditors.LabelControl();
            this.lblDtE0Legend = new DevExpress.XtraEditors.LabelControl();
            this.waitingControl1 = new EvtaTro.Tools.Common.UI.DevEx.Controls.WaitingControl();
            ((System.ComponentModel.ISupportInitialize)(this.cboLongSymbols.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboType.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnStrike.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtCash.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtVolatility.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtDays.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtOption.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtDelta.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtGamma.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtTheta.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtVega.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pnlParameters)).BeginInit();
            this.pnlParameters.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.frmPosition)).BeginInit();
            this.frmPosition.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pnlRight)).BeginInit();
            this.pnlRight.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pnlTableAndGraph)).BeginInit();
            this.pnlTableAndGraph.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).BeginInit();
            this.tabControl.SuspendLayout();
            this.tabPageGraph.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.chtResults)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(pointSeriesLabel3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(lineSeriesView4)).BeginInit();
            this.tabPageTable.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.flexResults)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.flexResultsView)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridView1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pnlButtons)).BeginInit();
            this.pnlButtons.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtAsk.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtBid.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // lblSymbol
            // 
            this.lblSymbol.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblSymbol.Appearance.Options.UseBackColor = true;
            this.lblSymbol.Appearance.Options.UseTextOptions = true;
            this.lblSymbol.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblSymbol.AutoEllipsis = true;
            this.lblSymbol.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblSymbol.Location = new System.Drawing.Point(5, 23);
            this.lblSymbol.Name = "lblSymbol";
            this.lblSymbol.Size = new System.Drawing.Size(56, 20);
            this.lblSymbol.TabIndex = 0;
            this.lblSymbol.Text = "lblSymbol";
            // 
            // cboLongSymbols
            // 
            this.cboLongSymbols.Location = new System.Drawing.Point(67, 18);
            this.cboLongSymbols.Name = "cboLongSymbols";
            this.cboLongSymbols.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboLongSymbols.Size = new System.Drawing.Size(119, 20);
            this.cboLongSymbols.TabIndex = 1;
            this.cboLongSymbols.EditValueChanged += new System.EventHandler(this.cboLongSymbols_EditValueChanged);
            // 
            // cboTenor
            // 
            this.cboTenor.Location = new System.Drawing.Point(64, 42);
            this.cboTenor.Name = "cboTenor";
            this.cboTenor.EditorSize = new System.Drawing.Size(119, 20);
            this.cboTenor.TabIndex = 3;
            this.cboTenor.EditValueChanged += new EventHandler<LookUpDateEventArgs>(cboTenor_EditValueChanged);
            // 
            // lblTenor
            // 
            this.lblTenor.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblTenor.Appearance.Options.UseBackColor = true;
            this.lblTenor.Appearance.Options.UseTextOptions = true;
            this.lblTenor.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblTenor.AutoEllipsis = true;
            this.lblTenor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblTenor.Location = new System.Drawing.Point(5, 48);
            this.lblTenor.Name = "lblTenor";
            this.lblTenor.Size = new System.Drawing.Size(56, 20);
            this.lblTenor.TabIndex = 2;
            this.lblTenor.Text = "lblTenor";
            // 
            // cboType
            // 
            this.cboType.Location = new System.Drawing.Point(67, 68);
            this.cboType.Name = "cboType";
            this.cboType.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboType.Size = new System.Drawing.Size(119, 20);
            this.cboType.TabIndex = 5;
            this.cboType.EditValueChanged += new System.EventHandler(this.cboType_EditValueChanged);
            // 
            // lblType
            // 
            this.lblType.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblType.Appearance.Options.UseBackColor = true;
            this.lblType.Appearance.Options.UseTextOptions = true;
            this.lblType.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblType.AutoEllipsis = true;
            this.lblType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblType.Location = new System.Drawing.Point(5, 73);
            this.lblType.Name = "lblType";
            this.lblType.Size = new System.Drawing.Size(56, 20);
            this.lblType.TabIndex = 4;
            this.lblType.Text = "lblType";
            // 
            // spnStrike
            // 
            this.spnStrike.Location = new System.Drawing.Point(67, 94);
            this.spnStrike.Name = "spnStrike";
            this.spnStrike.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.spnStrike.Size = new System.Drawing.Size(119, 20);
            this.spnStrike.TabIndex = 7;
            this.spnStrike.EditValueChanged += new System.EventHandler(this.spnStrike_EditValueChanged);
            // 
            // lblStrike
            // 
            this.lblStrike.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblStrike.Appearance.Options.UseBackColor = true;
            this.lblStrike.Appearance.Options.UseTextOptions = true;
            this.lblStrike.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblStrike.AutoEllipsis = true;
            this.lblStrike.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblStrike.Location = new System.Drawing.Point(5, 98);
            this.lblStrike.Name = "lblStrike";
            this.lblStrike.Size = new System.Drawing.Size(56, 20);
            this.lblStrike.TabIndex = 6;
            this.lblStrike.Text = "lblStrike";
            // 
            // lblUnderlying
            // 
            this.lblUnderlying.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblUnderlying.Appearance.Options.UseBackColor = true;
            this.lblUnderlying.Appearance.Options.UseTextOptions = true;
            this.lblUnderlying.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblUnderlying.AutoEllipsis = true;
            this.lblUnderlying.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblUnderlying.Location = new System.Drawing.Point(5, 144);
            this.lblUnderlying.Name = "lblUnderlying";
            this.lblUnderlying.Size = new System.Drawing.Size(106, 20);
            this.lblUnderlying.TabIndex = 8;
            this.lblUnderlying.Text = "lblUnderlying";
            // 
            // txtCash
            // 
            this.txtCash.EditValue = "";
            this.txtCash.Location = new System.Drawing.Point(117, 141);
            this.txtCash.Name = "txtCash";
            this.txtCash.Properties.Appearance.Options.UseTextOptions = true;
            this.txtCash.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.txtCash.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            this.txtCash.Size = new System.Drawing.Size(69, 20);
            this.txtCash.TabIndex = 9;
            // 
            // txtVolatility
            // 
            this.txtVolatility.Location = new System.Drawing.Point(117, 167);
            this.txtVolatility.Name = "txtVolatility";
            this.txtVolatility.Properties.Appearance.Options.UseTextOptions = true;
            this.txtVolatility.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.txtVolatility.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            this.txtVolatility.Size = new System.Drawing.Size(69, 20);
            this.txtVolatility.TabIndex = 11;
            // 
            // lblVol
            // 
            this.lblVol.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblVol.Appearance.Options.UseBackColor = true;
            this.lblVol.Appearance.Options.UseTextOptions = true;
            this.lblVol.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblVol.AutoEllipsis = true;
            this.lblVol.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblVol.Location = new System.Drawing.Point(5, 169);
            this.lblVol.Name = "lblVol";
            this.lblVol.Size = new System.Drawing.Size(106, 20);
            this.lblVol.TabIndex = 10;
            this.lblVol.Text = "lblVolatility";
            // 
            // txtDays
            // 
            this.txtDays.Location = new System.Drawing.Point(117, 193);
            this.txtDays.Name = "txtDays";
            this.txtDays.Properties.Appearance.Options.UseTextOptions = true;
            this.txtDays.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.txtDays.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            this.txtDays.Size = new System.Drawing.Size(69, 20);
            this.txtDays.TabIndex = 13;
            // 
            // lblDtE
            // 
            this.lblDtE.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblDtE.Appearance.Options.UseBackColor = true;
            this.lblDtE.Appearance.Options.UseTextOptions = true;
            this.lblDtE.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblDtE.AutoEllipsis = true;
            this.lblDtE.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblDtE.Location = new System.Drawing.Point(5, 194);
            this.lblDtE.Name = "lblDtE";
            this.lblDtE.Size = new System.Drawing.Size(106, 20);
            this.lblDtE.TabIndex = 12;
            this.lblDtE.Text = "lblDtE";
            // 
            // txtDeviation
            // 
            this.txtDeviation.Location = new System.Drawing.Point(117, 220);
            this.txtDeviation.Name = "txtDeviation";
            this.txtDeviation.Properties.Appearance.Options.UseTextOptions = true;
            this.txtDeviation.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.txtDeviation.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            this.txtDeviation.Size = new System.Drawing.Size(69, 20);
            this.txtDeviation.TabIndex = 15;
            // 
            // lblStdDev
            // 
            this.lblStdDev.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblStdDev.Appearance.Options.UseBackColor = true;
            this.lblStdDev.Appearance.Options.UseTextOptions = true;
            this.lblStdDev.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblStdDev.AutoEllipsis = true;
            this.lblStdDev.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblStdDev.Location = new System.Drawing.Point(5, 220);
            this.lblStdDev.Name = "lblStdDev";
            this.lblStdDev.Size = new System.Drawing.Size(106, 20);
            this.lblStdDev.TabIndex = 14;
            this.lblStdDev.Text = "lblStdDev";
            // 
            // txtOption
            // 
            this.txtOption.Location = new System.Drawing.Point(117, 280);
            this.txtOption.Name = "txtOption";
            this.txtOption.Properties.Appearance.Options.UseTextOptions = true;
            this.txtOption.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.txtOption.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            this.txtOption.Size = new System.Drawing.Size(69, 20);
            this.txtOption.TabIndex = 17;
            // 
            // lblOpt
            // 
            this.lblOpt.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblOpt.Appearance.Options.UseBackColor = true;
            this.lblOpt.Appearance.Options.UseTextOptions = true;
            this.lblOpt.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblOpt.AutoEllipsis = true;
            this.lblOpt.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblOpt.Location = new System.Drawing.Point(5, 283);
            this.lblOpt.Name = "lblOpt";
            this.lblOpt.Size = new System.Drawing.Size(106, 20);
            this.lblOpt.TabIndex = 16;
            this.lblOpt.Text = "lblPremium";
            // 
            // txtDelta
            // 
            this.txtDelta.Location = new System.Drawing.Point(117, 340);
            this.txtDelta.Name = "txtDelta";
            this.txtDelta.Properties.Appearance.Options.UseTextOptions = true;
            this.txtDelta.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.txtDelta.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            this.txtDelta.Size = new System.Drawing.Size(69, 20);
            this.txtDelta.TabIndex = 19;
            // 
            // lblDel
            // 
            this.lblDel.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblDel.Appearance.Options.UseBackColor = true;
            this.lblDel.Appearance.Options.UseTextOptions = true;
            this.lblDel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblDel.AutoEllipsis = true;
            this.lblDel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblDel.Location = new System.Drawing.Point(5, 343);
            this.lblDel.Name = "lblDel";
            this.lblDel.Size = new System.Drawing.Size(106, 20);
            this.lblDel.TabIndex = 18;
            this.lblDel.Text = "lblDelta";
            // 
            // txtGamma
            // 
            this.txtGamma.Location = new System.Drawing.Point(117, 365);
            this.txtGamma.Name = "txtGamma";
            this.txtGamma.Properties.Appearance.Options.UseTextOptions = true;
            this.txtGamma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.txtGamma.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            this.txtGamma.Size = new System.Drawing.Size(69, 20);
            this.txtGamma.TabIndex = 21;
            // 
            // lblGam
            // 
            this.lblGam.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblGam.Appearance.Options.UseBackColor = true;
            this.lblGam.Appearance.Options.UseTextOptions = true;
            this.lblGam.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblGam.AutoEllipsis = true;
            this.lblGam.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblGam.Location = new System.Drawing.Point(5, 368);
            this.lblGam.Name = "lblGam";
            this.lblGam.Size = new System.Drawing.Size(106, 20);
            this.lblGam.TabIndex = 20;
            this.lblGam.Text = "lblGamma";
            // 
            // txtTheta
            // 
            this.txtTheta.Location = new System.Drawing.Point(117, 390);
            this.txtTheta.Name = "txtTheta";
            this.txtTheta.Properties.Appearance.Options.UseTextOptions = true;
            this.txtTheta.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.txtTheta.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            this.txtTheta.Size = new System.Drawing.Size(69, 20);
            this.txtTheta.TabIndex = 23;
            // 
            // lblThe
            // 
            this.lblThe.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblThe.Appearance.Options.UseBackColor = true;
            this.lblThe.Appearance.Options.UseTextOptions = true;
            this.lblThe.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblThe.AutoEllipsis = true;
            this.lblThe.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblThe.Location = new System.Drawing.Point(5, 393);
            this.lblThe.Name = "lblThe";
            this.lblThe.Size = new System.Drawing.Size(106, 20);
            this.lblThe.TabIndex = 22;
            this.lblThe.Text = "lblTheta";
            // 
            // txtVega
            // 
            this.txtVega.Location = new System.Drawing.Point(117, 415);
            this.txtVega.Name = "txtVega";
            this.txtVega.Properties.Appearance.Options.UseTextOptions = true;
            this.txtVega.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.txtVega.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            this.txtVega.Size = new System.Drawing.Size(69, 20);
            this.txtVega.TabIndex = 25;
            // 
            // lblVeg
            // 
            this.lblVeg.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblVeg.Appearance.Options.UseBackColor = true;
            this.lblVeg.Appearance.Options.UseTextOptions = true;
            this.lblVeg.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblVeg.AutoEllipsis = true;
            this.lblVeg.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblVeg.Location = new System.Drawing.Point(5, 418);
            this.lblVeg.Name = "lblVeg";
            this.lblVeg.Size = new System.Drawing.Size(106, 20);
            this.lblVeg.TabIndex = 24;
            this.lblVeg.Text = "lblVega";
            // 
            // lblDtE0Legend
            // 
            this.lblDtE0Legend.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblDtE0Legend.Appearance.Options.UseBackColor = true;
            this.lblDtE0Legend.Appearance.Options.UseForeColor = true;
            this.lblDtE0Legend.Appearance.Options.UseTextOptions = true;
            this.lblDtE0Legend.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblDtE0Legend.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblDtE0Legend.Location = new System.Drawing.Point(100, 462);
            this.lblDtE0Legend.Name = "lblDtE0Legend";
            this.lblDtE0Legend.Size = new System.Drawing.Size(106, 20);
            this.lblDtE0Legend.TabIndex = 26;
            this.lblDtE0Legend.Text = "";
            // 
            // lblDtE1Legend
            // 
            this.lblDtE1Legend.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblDtE1Legend.Appearance.Options.UseBackColor = true;
            this.lblDtE1Legend.Appearance.Options.UseForeColor = true;
            this.lblDtE1Legend.Appearance.Options.UseTextOptions = true;
            this.lblDtE1Legend.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblDtE1Legend.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblDtE1Legend.Location = new System.Drawing.Point(100, 484);
            this.lblDtE1Legend.Name = "lblDtE1Legend";
            this.lblDtE1Legend.Size = new System.Drawing.Size(106, 20);
            this.lblDtE1Legend.TabIndex = 27;
            this.lblDtE1Legend.Text = "";
            // 
            // lblDtE2Legend
            // 
            this.lblDtE2Legend.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblDtE2Legend.Appearance.Options.UseBackColor = true;
            this.lblDtE2Legend.Appearance.Options.UseForeColor = true;
            this.lblDtE2Legend.Appearance.Options.UseTextOptions = true;
            this.lblDtE2Legend.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblDtE2Legend.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblDtE2Legend.Location = new System.Drawing.Point(100, 506);
            this.lblDtE2Legend.Name = "lblDtE2Legend";
            this.lblDtE2Legend.Size = new System.Drawing.Size(106, 20);
            this.lblDtE2Legend.TabIndex = 28;
            this.lblDtE2Legend.Text = "";
            // 
            // lblDtE3Legend
            // 
            this.lblDtE3Legend.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblDtE3Legend.Appearance.Options.UseBackColor = true;
            this.lblDtE3Legend.Appearance.Options.UseForeColor = true;
            this.lblDtE3Legend.Appearance.Options.UseTextOptions = true;
            this.lblDtE3Legend.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblDtE3Legend.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblDtE3Legend.Location = new System.Drawing.Point(100, 528);
            this.lblDtE3Legend.Name = "lblDtE3Legend";
            this.lblDtE3Legend.Size = new System.Drawing.Size(106, 20);
            this.lblDtE3Legend.TabIndex = 29;
            this.lblDtE3Legend.Text = "";
            // 
            // lblExpirationLegend
            // 
            this.lblExpirationLegend.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblExpirationLegend.Appearance.Options.UseBackColor = true;
            this.lblExpirationLegend.Appearance.Options.UseForeColor = true;
            this.lblExpirationLegend.Appearance.Options.UseTextOptions = true;
            this.lblExpirationLegend.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblExpirationLegend.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblExpirationLegend.Location = new System.Drawing.Point(100, 550);
            this.lblExpirationLegend.Name = "lblExpirationLegend";
            this.lblExpirationLegend.Size = new System.Drawing.Size(106, 20);
            this.lblExpirationLegend.TabIndex = 30;
            this.lblExpirationLegend.Text = "";
            // 
            // pnlParameters
            // 
            this.pnlParameters.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.pnlParameters.Controls.Add(this.frmPosition);
            this.pnlParameters.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlParameters.Location = new System.Drawing.Point(0, 0);
            this.pnlParameters.MaximumSize = new System.Drawing.Size(200, 0);
            this.pnlParameters.MinimumSize = new System.Drawing.Size(200, 0);
            this.pnlParameters.Name = "pnlParameters";
            this.pnlParameters.Size = new System.Drawing.Size(200, 492);
            this.pnlParameters.TabIndex = 31;
            // 
            // frmPosition
            // 
            this.frmPosition.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat;
            this.frmPosition.Controls.Add(this.txtAsk);
            this.frmPosition.Controls.Add(this.lblAsk);
            this.frmPosition.Controls.Add(this.txtBid);
            this.frmPosition.Controls.Add(this.lblBid);
            this.frmPosition.Controls.Add(this.lblSymbol);
            this.frmPosition.Controls.Add(this.cboTenor);
            this.frmPosition.Controls.Add(this.txtDays);
            this.frmPosition.Controls.Add(this.lblOpt);
            this.frmPosition.Controls.Add(this.cboLongSymbols);
            this.frmPosition.Controls.Add(this.lblDtE);
            this.frmPosition.Controls.Add(this.lblStdDev);
            this.frmPosition.Controls.Add(this.txtDeviation);
            this.frmPosition.Controls.Add(this.lblTenor);
            this.frmPosition.Controls.Add(this.txtOption);
            this.frmPosition.Controls.Add(this.txtVega);
            this.frmPosition.Controls.Add(this.txtVolatility);
            this.frmPosition.Controls.Add(this.lblType);
            this.frmPosition.Controls.Add(this.lblDel);
            this.frmPosition.Controls.Add(this.lblVeg);
            this.frmPosition.Controls.Add(this.lblVol);
            this.frmPosition.Controls.Add(this.cboType);
            this.frmPosition.Controls.Add(this.txtDelta);
            this.frmPosition.Controls.Add(this.txtTheta);
            this.frmPosition.Controls.Add(this.txtCash);
            this.frmPosition.Controls.Add(this.lblStrike);
            this.frmPosition.Controls.Add(this.lblGam);
            this.frmPosition.Controls.Add(this.lblThe);
            this.frmPosition.Controls.Add(this.lblUnderlying);
            this.frmPosition.Controls.Add(this.spnStrike);
            this.frmPosition.Controls.Add(this.txtGamma);
            this.frmPosition.Controls.Add(this.lblExpirationLegend);
            this.frmPosition.Controls.Add(this.lblDtE3Legend);
            this.frmPosition.Controls.Add(this.lblDtE2Legend);
            this.frmPosition.Controls.Add(this.lblDtE1Legend);
            this.frmPosition.Controls.Add(this.lblDtE0Legend);
            this.frmPosition.Location = new System.Drawing.Point(5, 3);
            this.frmPosition.Name = "frmPosition";
            this.frmPosition.ShowCaption = false;
            this.frmPosition.Size = new System.Drawing.Size(191, 601);
            this.frmPosition.TabIndex = 32;
            this.frmPosition.Text = "frmPosition";
            // 
            // pnlRight
            // 
            this.pnlRight.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.pnlRight.Controls.Add(this.pnlTableAndGraph);
            this.pnlRight.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlRight.Location = new System.Drawing.Point(200, 0);
            this.pnlRight.Name = "pnlRight";
            this.pnlRight.Size = new System.Drawing.Size(601, 606);
            this.pnlRight.TabIndex = 33;
            // 
            // pnlTableAndGraph
            // 
            this.pnlTableAndGraph.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.pnlTableAndGraph.Controls.Add(this.tabControl);
            this.pnlTableAndGraph.Controls.Add(this.pnlButtons);
            this.pnlTableAndGraph.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlTableAndGraph.Location = new System.Drawing.Point(0, 0);
            this.pnlTableAndGraph.Name = "pnlTableAndGraph";
            this.pnlTableAndGraph.Size = new System.Drawing.Size(601, 606);
            this.pnlTableAndGraph.TabIndex = 34;
            // 
            // tabControl
            // 
            this.tabControl.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.tabControl.BorderStylePage = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl.Location = new System.Drawing.Point(0, 41);
            this.tabControl.Margin = new System.Windows.Forms.Padding(3, 20, 3, 3);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedTabPage = this.tabPageGraph;
            this.tabControl.Size = new System.Drawing.Size(601, 415);
            this.tabControl.TabIndex = 35;
            this.tabControl.TabPages.AddRange(new DevExpress.XtraTab.XtraTabPage[] {
            this.tabPageGraph,
            this.tabPageTable});
            // 
            // tabPageGraph
            // 
            this.tabPageGraph.Controls.Add(this.chtResults);
            this.tabPageGraph.Name = "tabPageGraph";
            this.tabPageGraph.Size = new System.Drawing.Size(594, 536);
            this.tabPageGraph.Text = "tabPageGraph";
            // 
            // chtResults
            // 
            this.chtResults.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chtResults.Legend.Visible = false;
            this.chtResults.Location = new System.Drawing.Point(0, 0);
            this.chtResults.Name = "chtResults";
            this.chtResults.SeriesSerializable = new DevExpress.XtraCharts.Series[0];
            pointSeriesLabel3.LineVisible = true;
            this.chtResults.SeriesTemplate.Label = pointSeriesLabel3;
            this.chtResults.SeriesTemplate.View = lineSeriesView4;
            this.chtResults.Size = new System.Drawing.Size(594, 536);
            this.chtResults.TabIndex = 1;
            // 
            // tabPageTable
            // 
            this.tabPageTable.Controls.Add(this.flexResults);
            this.tabPageTable.Name = "tabPageTable";
            this.tabPageTable.Size = new System.Drawing.Size(594, 536);
            this.tabPageTable.Text = "tabPageTable";
            // 
            this.tabPageGraph.VisibleChanged += new EventHandler(tabPageGraph_VisibleChanged);
            //          
            // flexResults
            // 
            this.flexResults.Location = new System.Drawing.Point(0, 0);
            this.flexResults.MainView = this.flexResultsView;
            this.flexResults.Name = "flexResults";
            this.flexResults.Size = new System.Drawing.Size(490, 501);
            this.flexResults.TabIndex = 1;
            this.flexResults.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.flexResultsView,
            this.gridView1});
            // 
            // flexResultsView
            // 
            this.flexResultsView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Style3D;
            this.flexResultsView.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.gridColumnUnderlying,
            this.gridColumnVolatility,
            this.gridColumnDaysToExpire0,
            this.gridColumnDaysToExpire1,
            this.gridColumnDaysToExpire2,
            this.gridColumnDaysToExpire3,
            this.gridColumnExpiration});
            this.flexResultsView.GridControl = this.flexResults;
            this.flexResultsView.Name = "flexResultsView";
            this.flexResultsView.OptionsView.AllowHtmlDrawHeaders = true;
            // 
            // gridColumnUnderlying
            // 
            this.gridColumnUnderlying.AppearanceCell.BackColor = System.Drawing.SystemColors.Control;
            this.gridColumnUnderlying.AppearanceCell.BorderColor = System.Drawing.Color.Black;
            this.gridColumnUnderlying.Caption = "Underlying";
            this.gridColumnUnderlying.FieldName = "Underlying";
            this.gridColumnUnderlying.Name = "gridColumnUnderlying";
            this.gridColumnUnderlying.Visible = true;
            this.gridColumnUnderlying.VisibleIndex = 0;
            this.gridColumnUnderlying.Width = 74;
            // 
            // gridColumnVolatility
            // 
            this.gridColumnVolatility.AppearanceCell.BackColor = System.Drawing.SystemColors.Control;
            this.gridColumnVolatility.AppearanceCell.Options.UseBackColor = true;
            this.gridColumnVolatility.Caption = "Volatility";
            this.gridColumnVolatility.FieldName = "Volatility";
            this.gridColumnVolatility.Name = "gridColumnVolatility";
            this.gridColumnVolatility.Visible = true;
            this.gridColumnVolatility.VisibleIndex = 1;
            this.gridColumnVolatility.Width = 62;
            // 
            // gridColumnDaysToExpire0
            // 
            this.gridColumnDaysToExpire0.Caption = "DtE 0";
            this.gridColumnDaysToExpire0.FieldName = "DaysToExpire0";
            this.gridColumnDaysToExpire0.Name = "gridColumnDaysToExpire0";
            this.gridColumnDaysToExpire0.Visible = true;
            this.gridColumnDaysToExpire0.VisibleIndex = 2;
            this.gridColumnDaysToExpire0.Width = 70;
            // 
            // gridColumnDaysToExpire1
            // 
            this.gridColumnDaysToExpire1.Caption = "DtE1";
            this.gridColumnDaysToExpire1.FieldName = "DaysToExpire1";
            this.gridColumnDaysToExpire1.Name = "gridColumnDaysToExpire1";
            this.gridColumnDaysToExpire1.Visible = true;
            this.gridColumnDaysToExpire1.VisibleIndex = 3;
            this.gridColumnDaysToExpire1.Width = 66;
            // 
            // gridColumnDaysToExpire2
            // 
            this.gridColumnDaysToExpire2.Caption = "DtE 2";
            this.gridColumnDaysToExpire2.FieldName = "DaysToExpire2";
            this.gridColumnDaysToExpire2.Name = "gridColumnDaysToExpire2";
            this.gridColumnDaysToExpire2.Visible = true;
            this.gridColumnDaysToExpire2.VisibleIndex = 4;
            this.gridColumnDaysToExpire2.Width = 67;
            // 
            // gridColumnDaysToExpire3
            // 
            this.gridColumnDaysToExpire3.Caption = "DtE3";
            this.gridColumnDaysToExpire3.FieldName = "DaysToExpire3";
            this.gridColumnDaysToExpire3.Name = "gridColumnDaysToExpire3";
            this.gridColumnDaysToExpire3.Visible = true;
            this.gridColumnDaysToExpire3.VisibleIndex = 5;
            this.gridColumnDaysToExpire3.Width = 57;
            // 
            // gridColumnExpiration
            // 
            this.gridColumnExpiration.Caption = "Expiration";
            this.gridColumnExpiration.FieldName = "Expiration";
            this.gridColumnExpiration.Name = "gridColumnExpiration";
            this.gridColumnExpiration.Visible = true;
            this.gridColumnExpiration.VisibleIndex = 6;
            this.gridColumnExpiration.Width = 73;
            // 
            // gridView1
            // 
            this.gridView1.GridControl = this.flexResults;
            this.gridView1.Name = "gridView1";
            // 
            // pnlButtons
            // 
            this.pnlButtons.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.pnlButtons.Controls.Add(this.waitingControl1);            
            this.pnlButtons.Controls.Add(this.btnGetLivePrices);
            this.pnlButtons.Controls.Add(this.btnExecute);
            this.pnlButtons.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlButtons.Location = new System.Drawing.Point(0, 0);
            this.pnlButtons.Name = "pnlButtons";
            this.pnlButtons.Size = new System.Drawing.Size(601, 41);
            this.pnlButtons.TabIndex = 25;
            // 
            // btnGetLivePrices
            // 
            this.btnGetLivePrices.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnGetLivePrices.Location = new System.Drawing.Point(367, 13);
            this.btnGetLivePrices.Name = "btnGetLivePrices";
            this.btnGetLivePrices.Size = new System.Drawing.Size(111, 23);
            this.btnGetLivePrices.TabIndex = 1;
            this.btnGetLivePrices.Text = "Get Live Prices";
            this.btnGetLivePrices.Click += new System.EventHandler(this.btnGetLivePrices_Click);
            // 
            // btnExecute
            // 
            this.btnExecute.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnExecute.Location = new System.Drawing.Point(484, 13);
            this.btnExecute.Name = "btnExecute";
            this.btnExecute.Size = new System.Drawing.Size(111, 23);
            this.btnExecute.TabIndex = 0;
            this.btnExecute.Text = "Execute";
            this.btnExecute.Click += new System.EventHandler(this.btnExecute_Click);
            // 
            // txtAsk
            // 
            this.txtAsk.Location = new System.Drawing.Point(117, 305);
            this.txtAsk.Name = "txtAsk";
            this.txtAsk.Properties.Appearance.Options.UseTextOptions = true;
            this.txtAsk.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.txtAsk.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            this.txtAsk.Size = new System.Drawing.Size(69, 20);
            this.txtAsk.TabIndex = 27;
            // 
            // lblAsk
            // 
            this.lblAsk.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblAsk.Appearance.Options.UseBackColor = true;
            this.lblAsk.Appearance.Options.UseTextOptions = true;
            this.lblAsk.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblAsk.AutoEllipsis = true;
            this.lblAsk.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblAsk.Location = new System.Drawing.Point(5, 308);
            this.lblAsk.Name = "lblAsk";
            this.lblAsk.Size = new System.Drawing.Size(106, 20);
            this.lblAsk.TabIndex = 26;
            this.lblAsk.Text = "lblAsk";
            // 
            // txtBid
            // 
            this.txtBid.Location = new System.Drawing.Point(117, 255);
            this.txtBid.Name = "txtBid";
            this.txtBid.Properties.Appearance.Options.UseTextOptions = true;
            this.txtBid.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.txtBid.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            this.txtBid.Size = new System.Drawing.Size(69, 20);
            this.txtBid.TabIndex = 25;
            // 
            // lblBid
            // 
            this.lblBid.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblBid.Appearance.Options.UseBackColor = true;
            this.lblBid.Appearance.Options.UseTextOptions = true;
            this.lblBid.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblBid.AutoEllipsis = true;
            this.lblBid.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblBid.Location = new System.Drawing.Point(5, 258);
            this.lblBid.Name = "lblBid";
            this.lblBid.Size = new System.Drawing.Size(106, 20);
            this.lblBid.TabIndex = 24;
            this.lblBid.Text = "lblBid";
            // 
            // waitingControl1
            // 
            this.waitingControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.waitingControl1.Location = new System.Drawing.Point(345, 17);
            this.waitingControl1.Name = "waitingControl1";
            this.waitingControl1.OwningForm = "OptionCalculator";
            this.waitingControl1.refreshRate = 300;
            this.waitingControl1.Size = new System.Drawing.Size(16, 16);
            this.waitingControl1.TabIndex = 17;
            this.waitingControl1.BackgroundImage = null;
            this.waitingControl1.Visible = false;
            // 
            // OptionCalculatorUserControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlRight);
            this.Controls.Add(this.pnlParameters);
            this.Name = "OptionCalculatorUserControl";
            this.Size = new System.Drawing.Size(801, 606);            
            this.Load += new System.EventHandler(this.OptionCalculatorUserControl_Load);
            ((System.ComponentModel.ISupportInitialize)(this.cboLongSymbols.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboType.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnStrike.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtCash.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtVolatility.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtDays.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtOption.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtDelta.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtGamma.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtTheta.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtVega.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pnlParameters)).EndInit();
            this.pnlParameters.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.frmPosition)).EndInit();
            this.frmPosition.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pnlRight)).EndInit();
            this.pnlRight.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pnlTableAndGraph)).EndInit();
            this.pnlTableAndGraph.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).EndInit();
            this.tabControl.ResumeLayout(false);
            this.tabPageGraph.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(pointSeriesLabel3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(lineSeriesView4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chtResults)).EndInit();
            this.tabPageTable.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.flexResults)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.flexResultsView)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridView1)).EndInit();            
            ((System.ComponentModel.ISupportInitialize)(this.pnlButtons)).EndInit();
            this.pnlButtons.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.txtAsk.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtBid.Properties)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Disposes designer-owned components before base disposal.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Grid
        /// <summary>
        /// Created once by SetupGrid. Its null state tells ResetGridStyle that the grid is not
        /// ready yet.
        /// </summary>
        private Common.UI.DevEx.Helpers.GridHelper m_GridHelper;

        /// <summary>
        /// Throws on a second call so the grid is never configured twice. Volatility and underlying
        /// get caption-style columns, the five value columns get regular ones. The initial data is
        /// bound at the end.
        /// </summary>
        private void SetupGrid()
        {
            if (m_GridHelper != null)
            {
                throw new System.ApplicationException("Can not setup grid twice.");
            }
            m_GridHelper = new EvtaTro.Tools.Common.UI.DevEx.Helpers.GridHelper(flexResults.MainView as DevExpress.XtraGrid.Views.Grid.GridView, GetGridStyle());
            m_GridHelper.SetupGrid();

            m_GridHelper.SetupCaptionGridColumn(gridColumnVolatility);
            m_GridHelper.SetupCaptionGridColumn(gridColumnUnderlying);
            m_GridHelper.SetupRegularGridColumn(gridColumnDaysToExpire0);
            m_GridHelper.SetupRegularGridColumn(gridColumnDaysToExpire1);
            m_GridHelper.SetupRegularGridColumn(gridColumnDaysToExpire2);
            m_GridHelper.SetupRegularGridColumn(gridColumnDaysToExpire3);
            m_GridHelper.SetupRegularGridColumn(gridColumnExpiration);

            OnTableDataChanged();
        }

        /// <summary>
        /// Style changes before SetupGrid are ignored, since there is no helper to apply them to.
        /// </summary>
        private void ResetGridStyle()
        {
            if (m_GridHelper == null)
            {
                return;
            }
            m_GridHelper.GridStyle = GetGridStyle();
        }

        /// <summary>
        /// The three fixed captions come from the language service, and the four DaysToExpire
        /// captions from the view model by index 0 to 3, so they change with the data.
        /// </summary>
        private void SetupGridColumnCaptions()
        {
            gridColumnExpiration.Caption = LanguageService.GetString("label.expiration.titlecase");
            gridColumnUnderlying.Caption = LanguageService.GetString("label.underlying.titlecase");
            gridColumnVolatility.Caption = LanguageService.GetString("label.volatility.titlecase");
            gridColumnDaysToExpire0.Caption = m_ViewModel.GetDaysToExpireColumnCaption(0);
            gridColumnDaysToExpire1.Caption = m_ViewModel.GetDaysToExpireColumnCaption(1);
            gridColumnDaysToExpire2.Caption = m_ViewModel.GetDaysToExpireColumnCaption(2);
            gridColumnDaysToExpire3.Caption = m_ViewModel.GetDaysToExpireColumnCaption(3);
        }
        
        /// <summary>
        /// Captions are refreshed before rebinding, because SetupLegend later copies them into the
        /// legend labels.
        /// </summary>
        private void OnTableDataChanged()
        {
            SetupGridColumnCaptions();
            flexResults.DataSource = m_ViewModel.TableData.Rows;
        }

        /// <summary>
        /// Volatility always shows Precision4. Every other column, Expiration included, follows the
        /// helper's FormatString, so they update together when FormatSring changes.
        /// </summary>
        private void SetupGridFormatting()
        {
            gridColumnUnderlying.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom;
            gridColumnUnderlying.DisplayFormat.FormatString = m_DoubleFormatHelper.FormatString;

            gridColumnVolatility.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom;
            gridColumnVolatility.DisplayFormat.FormatString = FormatHelper.GetFormatString(DoubleFormat.Precision4);

            gridColumnDaysToExpire0.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom;
            gridColumnDaysToExpire0.DisplayFormat.FormatString = m_DoubleFormatHelper.FormatString;

            gridColumnDaysToExpire1.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom;
            gridColumnDaysToExpire1.DisplayFormat.FormatString = m_DoubleFormatHelper.FormatString;

            gridColumnDaysToExpire2.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom;
            gridColumnDaysToExpire2.DisplayFormat.FormatString = m_DoubleFormatHelper.FormatString;

            gridColumnDaysToExpire3.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom;
            gridColumnDaysToExpire3.DisplayFormat.FormatString = m_DoubleFormatHelper.FormatString;

            gridColumnExpiration.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom;            
            gridColumnExpiration.DisplayFormat.FormatString = m_DoubleFormatHelper.FormatString;
        }

        /// <summary>
        /// All grids share the grid section of the common style.
        /// </summary>
        private Common.Services.Style.Data.GridStyle GetGridStyle()
        {
            return StyleHelper.CommonStyle.styles.grid;
        }

        /// <summary>
        /// Does nothing without a language service. Otherwise it relocalizes the captions and
        /// re-reads the current rows without replacing the data source.
        /// </summary>
        public void UpdateGrid()
        {
            if (LanguageService != null)
            {
                SetupGridColumnCaptions();
                flexResults.RefreshDataSource();
            }
        }
        #endregion
    }
}
