/*
 * Runs the volatility pricing model screen. On Load, Setup runs through AsyncHelper and may be off
 * the UI thread, so the steps that touch controls are marshalled with Invoke. First the labels and
 * blank lookups are set up, then the view model is created, then grids, charts and model rows are
 * bound to it. After that a fixed list of property names is replayed through
 * OnViewModelPropertyChanged so every control shows the starting state. Later view-model changes
 * arrive through PropertyChanged, which is marshalled to the UI thread and dispatched by property
 * name. User actions are forwarded to the view model's On... methods, and m_IsSetup keeps
 * restyling from reaching controls that are not built yet.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraCharts;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.VolatilityPricingModel.Model.Calculations;
using EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data;
using EvtaTro.Tools.VolatilityPricingModel.Model.Data;
using EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls;
using EvtaTro.Tools.VolatilityPricingModel.View;
using EvtaTro.Tools.VolatilityPricingModel.View.Data;
using EvtaTro.Tools.VolatilityPricingModel.View.ViewModel;
using FormatHelper = EvtaTro.Tools.Common.UI.Helpers.FormatHelper;

namespace EvtaTro.Tools.VolatilityPricingModel.UI.DevEx
{
    /// <summary>
    /// Volatility pricing model window: symbol and tenor, current and modified settings, and the
    /// premium, change, skew, premium chart and model tabs. Controls that depend on the view model
    /// are filled only after Setup has created it.
    /// </summary>
    public partial class VolatilityPricingModelUserControl : EvtaTroToolsUserControl
    {
        /// <summary>
        /// Must not exceed the length of m_ViewModel.ModelItems, because OnAfterCreateViewModel
        /// indexes that list with the same counter.
        /// </summary>
        private const int NUM_MODEL_ITEMS = 5;
        private VolatilityPricingModelViewModel m_ViewModel;
        /// <summary>
        /// The rows are created in the constructor so they exist before the view model does; their
        /// ViewModel is assigned only in OnAfterCreateViewModel.
        /// </summary>
        private readonly VolatilityPricingModelItem[] m_ModelItems = new VolatilityPricingModelItem[NUM_MODEL_ITEMS];
        /// <summary>
        /// Becomes true inside OnAfterCreateViewModel once charts are built; until then ResetStyle
        /// stops after the base call.
        /// </summary>
        private bool m_IsSetup;

        public VolatilityPricingModelUserControl(ILanguageService languageService)
            : base(languageService)
        {
            InitializeComponent();

            // Five model rows under the strike/current/modified captions, then the Model button.
            for (var i = 0; i < NUM_MODEL_ITEMS; i++)
            {
                // Rows are spaced 30 pixels apart starting at y = 58, so row 0 sits at 58 and row
                // 4 at 178; TabIndex runs from 1 to 5 in the same order.
                m_ModelItems[i] = new VolatilityPricingModelItem { Location = new Point(4, 58 + i * 30), TabIndex = i + 1 };
                pnlModel.Controls.Add(m_ModelItems[i]);
            }
        }

        public override string MenuCommandText
        {
            get { return LanguageService.GetString("label.volatility.pricing.model.titlecase"); }
        }

        public override string ConfigurationSectionName
        {
            get { return "volatilityPricingModel"; }
        }

        public override Type StyleType
        {
            get { return typeof(VolatilityPricingModelStyle); }
        }

        protected override WaitingControl WaitControl
        {
            get { return waitingControl1; }
        }

        public override void Reload()
        {
            // Re-selecting the current symbol makes the view model load its data again; tenors are
            // rebuilt afterwards because they depend on the symbol. This expects Setup to have
            // created the view model.
            m_ViewModel.OnSymbolSelected(m_ViewModel.SelectedSymbol);
            SetupTenors();
        }

        public override void OnBeforeClose()
        {
            base.OnBeforeClose();
            ForceHideWorking();
        }

        /// <summary>
        /// The host sets the style service before Load, so grids, charts and view model are only
        /// restyled once Setup has built them.
        /// </summary>
        protected override void ResetStyle()
        {
            base.ResetStyle();
            if (!m_IsSetup)
            {
                return;
            }

            // The view model is restyled first because the grid, chart and header code below reads
            // its colours from the view model.
            m_ViewModel.ResetStyle(StyleService);
            ApplyGridStyle();
            ApplyChartStyle();
            UpdateHeaderColors();
        }

        protected override void UpdateOnCultureChange()
        {
            base.UpdateOnCultureChange();
            // Each step below re-reads localized text: labels, tenor captions regenerated by the
            // view model and then rebound, axis titles, and the underlying text formatted for the
            // new culture.
            SetupLabels();
            m_ViewModel.UpdateTenorsLocalization();
            SetupTenors();
            SetupChartTitles();
            OnUnderlyingChanged();
        }

        #region Setup

        private void VolatilityPricingModelUserControl_Load(object sender, EventArgs e)
        {
            // Setup is handed to AsyncHelper, with OnUnhandledException as the callback for errors
            // that escape it.
            new AsyncHelper(Setup, OnUnhandledException).Execute();
        }

        private void Setup()
        {
            // In the designer there are no services to build a view model from, so nothing is set
            // up.
            if (DesignMode)
            {
                return;
            }

            try
            {
                // This is paired with HideWorking in the finally block, so the waiting overlay is
                // cleared on failure too.
                ShowWorking();
                // The culture is applied before any GetString call so the first labels come out in
                // the user's language.
                LanguageService.ApplyCulture();
                OnBeforeCreateViewModel();
                CreateViewModel();
                // Invoke is synchronous, so every binding and the initial replay finish on the UI
                // thread before the PropertyChanged subscription below. Changes raised during
                // m_ViewModel.Setup are therefore covered by the replay, not by the event.
                Invoke(new MethodInvoker(OnAfterCreateViewModel));
                m_ViewModel.PropertyChanged += m_ViewModel_PropertyChanged;
                OnLoaded();
            }
            catch (Exception ex)
            {
                // The error is logged first and then shown through the same handler AsyncHelper
                // uses.
                LoggingService.Instance.Log(ex);
                OnUnhandledException(ex);
            }
            finally
            {
                HideWorking();
            }
        }

        private void OnBeforeCreateViewModel()
        {
            // When called off the UI thread, the method re-runs itself there and returns, so the
            // control code below only ever runs on the UI thread.
            if (InvokeRequired)
            {
                Invoke(new MethodInvoker(OnBeforeCreateViewModel));
                return;
            }

            SetupLabels();
            TextBoxHelper.SetReadOnly(txtUnderlying);
            TextBoxHelper.SetReadOnly(txtDays);
            // Both lookups start on blank lists so they can be used before the view model exists;
            // OnAfterCreateViewModel rebinds them to real data with the same handlers.
            LookUpEditBindingHelper.SetupSymbols(cboLongSymbols, m_blankSymbol, m_blankSymbol[0], cboLongSymbols_EditValueChanged);
            LookUpEditBindingHelper.SetupTenorsLookUpEdit(cboTenor, m_blankTenor, m_blankTenor[0], cboTenor_EditValueChanged);
        }

        private void CreateViewModel()
        {
            m_ViewModel = new VolatilityPricingModelViewModel(EvtaTroTraderService, LanguageService, StyleService, new VolatilityPricingCalculator(EvtaTroTraderService));
            ShowContents();
            // Working-screen and message events are hooked before m_ViewModel.Setup so any events
            // it raises during setup reach the control.
            m_ViewModel.ShowWorkingScreen += (s, e) => ShowWorking();
            m_ViewModel.HideWorkingScreen += (s, e) => HideWorking();
            m_ViewModel.ShowMessage += (s, e) => ShowMessage(e.Message, e.Caption);
            m_ViewModel.Setup();
            OnViewModelCreated(m_ViewModel);
        }

        private void OnAfterCreateViewModel()
        {
            // The symbol lookup is rebound to the view model's symbols and selection, replacing
            // the blank list.
            LookUpEditBindingHelper.SetupSymbols(cboLongSymbols, m_ViewModel.Symbols, m_ViewModel.SelectedSymbol, cboLongSymbols_EditValueChanged);
            SetupTenors();

            settingsCurrent.ViewModel = m_ViewModel.CurrentSettings;
            settingsModified.ViewModel = m_ViewModel.ModifiedSettings;

            var gridStyle = StyleHelper.CommonStyle.styles.grid;
            // All four grids share the view model's MarkedRowsInPremiumTables, so marking is the
            // same across the premium and change tabs.
            foreach (var grid in new[] { gridPremiumCurrent, gridPremiumModified, gridChangeCurrent, gridChangeModified })
            {
                grid.Setup(gridStyle);
                grid.LanguageService = LanguageService;
                grid.MarkedRows = m_ViewModel.MarkedRowsInPremiumTables;
            }
            // Scrolling a premium grid is written back to the view model. The change grids only
            // receive their top row from the view model and do not report it back.
            gridPremiumCurrent.GridView.TopRowChanged += (s, e) => m_ViewModel.TopRowInCurrentPremiumTable = gridPremiumCurrent.GridView.TopRowIndex;
            gridPremiumModified.GridView.TopRowChanged += (s, e) => m_ViewModel.TopRowInModifiedPremiumTable = gridPremiumModified.GridView.TopRowIndex;

            // Row i of the panel is bound to ModelItems[i] of the view model.
            for (var i = 0; i < NUM_MODEL_ITEMS; i++)
            {
                m_ModelItems[i].LanguageService = LanguageService;
                m_ModelItems[i].ViewModel = m_ViewModel.ModelItems[i];
            }

            // The charts are built before m_IsSetup becomes true; SetupCharts applies the chart
            // style itself, while the grid style is applied just after the flag is set.
            SetupCharts();
            m_IsSetup = true;
            ApplyGridStyle();

            // Replaying these names pushes the initial values into the controls. DoubleFormat
            // comes first, and its case also rewrites the underlying text. IsHeaderColored is left
            // out because UpdateHeaderColors is called explicitly at the end.
            foreach (var property in new[] { "DoubleFormat", "StrikeFormat", "Underlying", "DaysToExpire", "ModelMode", "CurrentPremiumTable", "ModifiedPremiumTable",
                "SkewChart", "Premium20Chart", "Premium80Chart", "RegressionChart", "TopRowInCurrentPremiumTable", "TopRowInModifiedPremiumTable",
                "TopRowInCurrentChangeTable", "TopRowInModifiedChangeTable" })
            {
                OnViewModelPropertyChanged(property);
            }
            // The handler is attached only after the ModelMode replay, so setting the initial
            // EditValue does not send a mode change back to the view model.
            rgpModelMode.SelectedIndexChanged += rgpModelMode_SelectedIndexChanged;

            // The tab that the view model remembers is restored, and SelectTab writes the actual
            // selection back to the view model.
            SelectTab(m_ViewModel.SelectedTab);
            UpdateHeaderColors();
        }

        private void SetupLabels()
        {
            lblSymbol.Text = LanguageService.GetString("lbl.symbol.titlecase");
            lblTenor.Text = LanguageService.GetString("lbl.expiry");
            lblUnderlying.Text = LanguageService.GetString("label.underlying.titlecase");
            lblDays.Text = LanguageService.GetString("label.days.to.expire.titlecase");
            btnGetLivePrices.Text = LanguageService.GetString("action.get.live.prices.titlecase");
            btnReset.Text = LanguageService.GetString("button.reset");
            btnModel.Text = LanguageService.GetString("label.model.titlecase");
            tabPagePremium.Text = LanguageService.GetString("label.premium.titlecase");
            tabPageChange.Text = LanguageService.GetString("lbl.chg");
            tabPageSkew.Text = LanguageService.GetString("col.skew.percent");
            tabPagePremiumChart20.Text = LanguageService.GetString("label.premium.chart.20.titlecase");
            tabPagePremiumChart80.Text = LanguageService.GetString("label.premium.chart.80.titlecase");
            tabPageModel.Text = LanguageService.GetString("label.model.titlecase");
            // The chained assignment gives the premium group, the change group and the model
            // caption the same text.
            grpPremiumCurrent.Text = grpChangeCurrent.Text = lblModelCurrent.Text = LanguageService.GetString("label.current.titlecase");
            grpPremiumModified.Text = grpChangeModified.Text = lblModelModified.Text = LanguageService.GetString("label.modified.titlecase");
            lblModelStrike.Text = LanguageService.GetString("lbl.strike");
            // The radio items are expected in the order volatility, calls, puts.
            rgpModelMode.Properties.Items[0].Description = LanguageService.GetString("label.volatility.titlecase");
            rgpModelMode.Properties.Items[1].Description = LanguageService.GetString("lbl.calls");
            rgpModelMode.Properties.Items[2].Description = LanguageService.GetString("lbl.puts");
        }

        private void SetupTenors()
        {
            // With no tenor selected, the lookup keeps its current list, which is the blank list
            // until a tenor exists.
            if (m_ViewModel.SelectedTenor == null)
            {
                return;
            }

            LookUpEditBindingHelper.SetupTenorsLookUpEdit(cboTenor, m_ViewModel.Tenors, m_ViewModel.SelectedTenor, cboTenor_EditValueChanged);
        }

        /// <summary>
        /// Skew and premium charts hold the current series before the modified ones; the model
        /// chart adds the model strike points after its two curves.
        /// </summary>
        private void SetupCharts()
        {
            var current = m_ViewModel.CurrentColor;
            var modified = m_ViewModel.ModifiedColor;
            // Series per chart: skew has 2, each premium chart has 4 (two current, then two
            // modified), and the model chart has 2 lines plus 1 point series, 3 in all.
            // UpdateSeries fills them by the same positions.
            AddLineSeries(chtSkew, current, modified);
            AddLineSeries(chtPremium20, current, current, modified, modified);
            AddLineSeries(chtPremium80, current, current, modified, modified);
            AddLineSeries(chtModel, current, modified);
            chtModel.Series.Add(ChartHelper.GetPointViewSeries(ChartSeriesPoint.XProperty, ChartSeriesPoint.YProperty, new ChartSeriesPoint[0], modified));

            foreach (var chart in new[] { chtSkew, chtPremium20, chtPremium80, chtModel })
            {
                // The cast expects each of these charts to use an XY diagram, which line series
                // give it.
                var diagram = (XYDiagram)chart.Diagram;
                ChartHelper.SetupAxes(diagram);
                ChartHelper.SetupGridLines(diagram, true, true);
                chart.Legend.Visible = false;
            }
            SetupChartTitles();
            ApplyChartStyle();
        }

        private static void AddLineSeries(ChartControl chart, params Color[] colors)
        {
            foreach (var color in colors)
            {
                chart.Series.Add(ChartHelper.GetLineViewSeries(color));
            }
        }

        private void SetupChartTitles()
        {
            var strike = LanguageService.GetString("label.strike.price.titlecase");
            var volatility = LanguageService.GetString("label.volatility.titlecase");
            var premium = LanguageService.GetString("label.premium.titlecase");
            ChartHelper.SetupAxesTitles((XYDiagram)chtSkew.Diagram, strike, volatility);
            ChartHelper.SetupAxesTitles((XYDiagram)chtPremium20.Diagram, strike, premium);
            ChartHelper.SetupAxesTitles((XYDiagram)chtPremium80.Diagram, strike, premium);
            ChartHelper.SetupAxesTitles((XYDiagram)chtModel.Diagram, strike, volatility);
        }

        private void ApplyGridStyle()
        {
            var gridStyle = StyleHelper.CommonStyle.styles.grid;
            // Marked cells take the colour from this screen's own style, while the rest of the
            // grid uses the common grid style.
            var marked = GetStyle<VolatilityPricingModelStyle>().markedRowsColor.ToCLRColor();
            foreach (var grid in new[] { gridPremiumCurrent, gridPremiumModified, gridChangeCurrent, gridChangeModified })
            {
                grid.ResetStyle(gridStyle);
                grid.MarkedCellColor = marked;
            }
        }

        private void ApplyChartStyle()
        {
            foreach (var chart in new[] { chtSkew, chtPremium20, chtPremium80, chtModel })
            {
                StyleHelper.ApplyStyleToChart(chart);
                for (var i = 0; i < chart.Series.Count; i++)
                {
                    // The first half of a chart's series, by integer division, gets the current
                    // colour. Skew (2 series): series 0 is current, 1 is modified. Premium (4):
                    // 0–1 current, 2–3 modified. Model (3): 3/2 = 1, so only series 0 is current
                    // and the second curve plus the strike points are modified, as in SetupCharts.
                    chart.Series[i].View.Color = i < chart.Series.Count / 2 ? m_ViewModel.CurrentColor : m_ViewModel.ModifiedColor;
                }
            }
        }

        #endregion

        #region View model

        private void m_ViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // The view model computes on the AsyncHelper thread for live prices.
            if (InvokeRequired)
            {
                // Invoke blocks the calling thread until the UI thread has handled the change.
                Invoke(new Action<string>(OnViewModelPropertyChanged), e.PropertyName);
                return;
            }

            OnViewModelPropertyChanged(e.PropertyName);
        }

        private void OnViewModelPropertyChanged(string propertyName)
        {
            switch (propertyName)
            {
                case "CurrentPremiumTable":
                    // A null table is ignored, and the grids keep the rows they already have.
                    if (m_ViewModel.CurrentPremiumTable != null)
                    {
                        // The premium grid and the change grid of the same side are bound to the
                        // same Rows collection.
                        gridPremiumCurrent.DataSource = gridChangeCurrent.DataSource = m_ViewModel.CurrentPremiumTable.Rows;
                    }
                    break;
                case "ModifiedPremiumTable":
                    if (m_ViewModel.ModifiedPremiumTable != null)
                    {
                        gridPremiumModified.DataSource = gridChangeModified.DataSource = m_ViewModel.ModifiedPremiumTable.Rows;
                    }
                    break;
                case "SkewChart":
                    if (m_ViewModel.SkewChart != null)
                    {
                        // Series 0 takes the current points and series 1 the modified points,
                        // matching the order used in SetupCharts.
                        UpdateSeries(chtSkew, m_ViewModel.SkewChart.CurrentSeries.Points, m_ViewModel.SkewChart.ModifiedSeries.Points);
                    }
                    break;
                case "Premium20Chart":
                    UpdatePremiumChart(chtPremium20, m_ViewModel.Premium20Chart);
                    break;
                case "Premium80Chart":
                    UpdatePremiumChart(chtPremium80, m_ViewModel.Premium80Chart);
                    break;
                case "RegressionChart":
                    var regression = m_ViewModel.RegressionChart;
                    if (regression != null)
                    {
                        // The third argument fills the model chart's third series, the point
                        // series that SetupCharts added after the two curves.
                        UpdateSeries(chtModel, regression.CurrentSeries.Points, regression.ModifiedSeries.Points, regression.StrikePoints);
                    }
                    break;
                case "TopRowInCurrentPremiumTable":
                    // Setting a premium grid's top row raises TopRowChanged, which writes the same
                    // value back to the view model.
                    gridPremiumCurrent.GridView.TopRowIndex = m_ViewModel.TopRowInCurrentPremiumTable;
                    break;
                case "TopRowInModifiedPremiumTable":
                    gridPremiumModified.GridView.TopRowIndex = m_ViewModel.TopRowInModifiedPremiumTable;
                    break;
                case "TopRowInCurrentChangeTable":
                    gridChangeCurrent.GridView.TopRowIndex = m_ViewModel.TopRowInCurrentChangeTable;
                    break;
                case "TopRowInModifiedChangeTable":
                    gridChangeModified.GridView.TopRowIndex = m_ViewModel.TopRowInModifiedChangeTable;
                    break;
                case "Underlying":
                    OnUnderlyingChanged();
                    break;
                case "DaysToExpire":
                    // Days always use the default number format, unlike the underlying value,
                    // which follows the view model's DoubleFormat.
                    txtDays.Text = FormatHelper.FormatDouble(m_ViewModel.DaysToExpire, DoubleFormat.Default);
                    break;
                case "DoubleFormat":
                    foreach (var grid in new[] { gridPremiumCurrent, gridPremiumModified, gridChangeCurrent, gridChangeModified })
                    {
                        grid.ChangeNonStrikeColumnsFormat(m_ViewModel.DoubleFormat);
                    }
                    // The underlying text box follows DoubleFormat, so it is reformatted here as
                    // well.
                    OnUnderlyingChanged();
                    break;
                case "StrikeFormat":
                    foreach (var grid in new[] { gridPremiumCurrent, gridPremiumModified, gridChangeCurrent, gridChangeModified })
                    {
                        grid.ChangeStrikeColumnFormat(m_ViewModel.StrikeFormat);
                    }
                    break;
                case "ModelMode":
                    // The handler is detached around the assignment so a change made by code is
                    // not reported back as a user choice.
                    rgpModelMode.SelectedIndexChanged -= rgpModelMode_SelectedIndexChanged;
                    rgpModelMode.EditValue = m_ViewModel.ModelMode;
                    rgpModelMode.SelectedIndexChanged += rgpModelMode_SelectedIndexChanged;
                    break;
                case "IsHeaderColored":
                    UpdateHeaderColors();
                    break;
            }
        }

        private void OnUnderlyingChanged()
        {
            // The guard lets this run from paths that can come before Setup has created the view
            // model.
            if (m_ViewModel != null)
            {
                txtUnderlying.Text = FormatHelper.FormatDouble(m_ViewModel.Underlying, m_ViewModel.DoubleFormat);
            }
        }

        private void UpdatePremiumChart(ChartControl chart, PremiumChart data)
        {
            if (data != null)
            {
                // The argument order current[0], current[1], modified[0], modified[1] matches the
                // series order and the colour split of the premium charts.
                UpdateSeries(chart, data.CurrentSeries[0].Points, data.CurrentSeries[1].Points, data.ModifiedSeries[0].Points, data.ModifiedSeries[1].Points);
            }
        }

        private static void UpdateSeries(ChartControl chart, params ChartSeriesPoint[][] series)
        {
            // Array i goes to chart series i, so the chart needs at least as many series as arrays
            // are passed.
            for (var i = 0; i < series.Length; i++)
            {
                ChartHelper.UpdateSeries(chart.Series[i], series[i]);
            }
        }

        /// <summary>
        /// On chart tabs the settings captions take the series colours, so the user can tell the
        /// current curves from the modified ones.
        /// </summary>
        private void UpdateHeaderColors()
        {
            var colored = m_ViewModel.IsHeaderColored;
            // When IsHeaderColored is false, both headers fall back to DefaultColor.
            settingsCurrent.HeaderColor = colored ? m_ViewModel.CurrentColor : m_ViewModel.DefaultColor;
            settingsModified.HeaderColor = colored ? m_ViewModel.ModifiedColor : m_ViewModel.DefaultColor;
        }

        private void SelectTab(VolatilityPricingModelTab tab)
        {
            foreach (DevExpress.XtraTab.XtraTabPage page in tabControl.TabPages)
            {
                // The page whose Tag equals the tab is selected; if more than one matches, the
                // last one wins, and if none matches the current page stays selected.
                if (tab.Equals(page.Tag))
                {
                    tabControl.SelectedTabPage = page;
                }
            }
            // The view model is then set from the page actually selected, so both sides agree even
            // when no page matched.
            m_ViewModel.SelectedTab = (VolatilityPricingModelTab)tabControl.SelectedTabPage.Tag;
        }

        #endregion

        #region Event handlers

        private void OnUnhandledException(Exception ex)
        {
            // Errors that arrive while the control is closing are not reported.
            if (!isControlClosing)
            {
                ExceptionHelper.ProcessUnhandledException(ex);
                MessageBox.Show(ex.Message);
            }
        }

        private void cboLongSymbols_EditValueChanged(object sender, EventArgs e)
        {
            try
            {
                // Symbol changes are handled synchronously on the UI thread, with the waiting
                // overlay shown for their duration.
                ShowWorking();
                m_ViewModel.OnSymbolSelected(LookUpEditBindingHelper.GetEditValue<SymbolData>(cboLongSymbols));
                // The tenor list is rebuilt because the symbol just chosen decides which tenors
                // exist.
                SetupTenors();
            }
            finally
            {
                HideWorking();
            }
        }

        private void cboTenor_EditValueChanged(object sender, EventArgs e)
        {
            try
            {
                ShowWorking();
                m_ViewModel.OnTenorSelected(LookUpEditBindingHelper.GetEditValue<TenorData>(cboTenor));
            }
            finally
            {
                HideWorking();
            }
        }

        private void btnGetLivePrices_Click(object sender, EventArgs e)
        {
            // Live prices are fetched through AsyncHelper, so the resulting PropertyChanged events
            // can come from another thread and go through the Invoke in
            // m_ViewModel_PropertyChanged.
            new AsyncHelper(m_ViewModel.OnGetLivePricesClick, OnUnhandledException).Execute();
        }

        private void btnReset_Click(object sender, EventArgs e)
        {
            m_ViewModel.OnResetClick();
        }

        private void btnModel_Click(object sender, EventArgs e)
        {
            m_ViewModel.OnModelClick();
        }

        private void rgpModelMode_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The radio group's EditValue is cast straight to the model mode enum, the same type
            // the ModelMode replay assigns to it.
            m_ViewModel.OnVolatilityPricingModelModeChanged((VolatilityPricingModelMode)rgpModelMode.EditValue);
        }

        private void tabControl_SelectedPageChanged(object sender, DevExpress.XtraTab.TabPageChangedEventArgs e)
        {
            // The page can change before the view model exists, for example while the designer
            // code runs, so the null checks skip that case.
            if (m_ViewModel != null && e.Page != null)
            {
                m_ViewModel.SelectedTab = (VolatilityPricingModelTab)e.Page.Tag;
            }
        }

        #endregion
    }
}
