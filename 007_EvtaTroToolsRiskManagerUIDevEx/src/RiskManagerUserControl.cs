/*
 * Hosts a four-tab risk view (positions, risk table, risk graph, pricing) that forwards user
 * actions to a RiskManagerViewModel and reflects its state back into grids, a chart and header
 * controls. On Load, Setup builds the view model and subscribes to its events, then
 * OnAfterViewModelCreatedCore wires grids, radio groups, chart, settings and localized text on the
 * UI thread. Later PropertyChanged events from the view model and its Layout are marshalled with
 * Invoke when needed and dispatched by property name. Most members dereference m_ViewModel without
 * a check, so they require Setup to have assigned it first.
 */
using System.Windows.Forms;

namespace EvtaTro.Tools.RiskManager.UI.DevEx
{
    using DevExpress.XtraCharts;
    using DevExpress.XtraEditors;
    using DevExpress.XtraEditors.Controls;
    using DevExpress.XtraGrid.Views.Grid;
    using EvtaTro.Tools.Common.Services.Language;
    using EvtaTro.Tools.Common.Services.Logging;
    using EvtaTro.Tools.Common.UI.Controls.Settings;
    using EvtaTro.Tools.Common.UI.Data;
    using EvtaTro.Tools.Common.UI.DevEx;
    using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
    using EvtaTro.Tools.Common.UI.DevEx.Controls;
    using EvtaTro.Tools.Common.UI.DevEx.Controls.Settings;
    using EvtaTro.Tools.Common.UI.DevEx.Helpers;
    using EvtaTro.Tools.Common.UI.Helpers;
    using EvtaTro.Tools.Common.Utils;
    using EvtaTro.Tools.Common.ViewModel;
    using EvtaTro.Tools.RiskManager.Model.Calculations.Data;
    using EvtaTro.Tools.RiskManager.Model.Data;
    using EvtaTro.Tools.RiskManager.UI.DevEx.Controls;
    using EvtaTro.Tools.RiskManager.UI.DevEx.Controls.UpperPane;
    using EvtaTro.Tools.RiskManager.UI.DevEx.Helpers;
    using EvtaTro.Tools.RiskManager.View;
    using EvtaTro.Tools.RiskManager.View.Data;
    using EvtaTro.Tools.RiskManager.View.ViewModel;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using ConstantLine = EvtaTro.Tools.Common.UI.Data.ConstantLine;
    using FormatHelper = EvtaTro.Tools.Common.UI.Helpers.FormatHelper;

    public partial class RiskManagerUserControl : EvtaTroToolsUserControl
    {
        /// <summary>
        /// Threshold passed, together with the view model's DoubleFormat, to
        /// ChartHelper.SetupUnderlyingAxisSpacing for the X axis in SetupChartFormatting; its
        /// effect is decided inside that helper.
        /// </summary>
        private const int XAXIS_RANGE_THRESHOLD = 20;

        /// <summary>
        /// Becomes true the first time SetupChartDiagram configures axes, grid lines and zoom; it
        /// stops that setup from repeating and tells ResetChartStyle whether a chart title may be
        /// rebuilt.
        /// </summary>
        private bool m_ChartDiagramSetUp;
        /// <summary>
        /// Holds the four UpperPane controls registered in the constructor, so view-model setup and
        /// combo visibility can be applied to all of them in one call.
        /// </summary>
        private readonly UpperPanesContainer m_UpperPanes = new UpperPanesContainer();
        /// <summary>
        /// The current and modified settings controls are registered with this mediator in
        /// SetupSettings, after each has received its view model.
        /// </summary>
        private readonly SettingsMediator m_SettingsMediator = new SettingsMediator();
        /// <summary>
        /// Null until Setup creates it; only OnBeforeClose and ResetModelStyle check for null,
        /// everything else assumes Setup has already run.
        /// </summary>
        private RiskManagerViewModel m_ViewModel;
        /// <summary>
        /// Wraps gridViewRisk for column formatting, hot tracking, marked rows and auto-sizing; it
        /// is readonly, so it has to be built in the constructor.
        /// </summary>
        private readonly GridHelper m_GridViewRiskHelper;

        /// <summary>
        /// Builds the designer controls and does the work that needs no view model; all
        /// view-model-dependent setup is deferred to the Load event.
        /// </summary>
        public RiskManagerUserControl(ILanguageService languageService)
            : base(languageService)
        {
            // Must run first, since every following line uses controls that InitializeComponent
            // creates.
            InitializeComponent();

            // Tags are set before the display-text handler is attached, because that handler
            // unboxes e.Column.Tag as RiskGridTableColumns and a column with no tag would make
            // that cast fail.
            TagRiskGridColumns();

            // decided to hide last textbox for the time being
            txtLast.Visible = false;
            lblLast.Visible = false;

            // Registering here, before Load, means m_UpperPanes already holds all four panes when
            // OnAfterViewModelCreatedCore calls m_UpperPanes.Setup and ApplyLayout sets combo
            // visibility.
            RegisterUpperPanes();

            // hide the crux calculation settings
            settingsModified.EnableCrux = false;

            m_GridViewRiskHelper = new GridHelper(gridViewRisk);

            // Attached in code; the designer only wires tab, radio, button and Load events.
            gridViewRisk.CustomColumnDisplayText += gridViewRisk_CustomColumnDisplayText;
        }

        /// <summary>
        /// Overrides display text only for the Delta, Gamma, Theta and Vega columns; the other
        /// columns keep the text from their column format. The cell value must be a boxed double.
        /// When FormatHelper.UseSymbolDecimalFormat(value, 100) is true, the value is reformatted
        /// with the selected symbol's decimal places; otherwise the QtySize format set in
        /// SetupRiskGridColumns stays in effect.
        /// </summary>
        private void gridViewRisk_CustomColumnDisplayText(object sender, DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs e)
        {
            RiskGridTableColumns columnIndex = (RiskGridTableColumns)e.Column.Tag;
            switch (columnIndex)
            {
                case RiskGridTableColumns.Delta:
                case RiskGridTableColumns.Gamma:
                case RiskGridTableColumns.Theta:
                case RiskGridTableColumns.Vega:
                    {
                        var doubleVal = (double)e.Value;
                        if (FormatHelper.UseSymbolDecimalFormat(doubleVal, 100))
                        {
                            e.DisplayText = FormatHelper.FormatDouble(doubleVal, m_ViewModel.SelectedSymbolDecimalPlaces);
                        }
                        break;
                    }
            }

        }

        /// <summary>
        /// Detaches from the view model before the control goes away, so account updates stop
        /// calling back into a closing control, then force-hides the working indicator even if a
        /// Refresh click left it shown.
        /// </summary>
        public override void OnBeforeClose()
        {
            base.OnBeforeClose();

            if (m_ViewModel != null)
            {
                m_ViewModel.AccountUpdateRefreshDone -= m_ViewModel_AccountUpdateRefreshDone;
                m_ViewModel.UnsubscribeToAccountUpdates();
            }

            ForceHideWorking();
        }

        /// <summary>
        /// Localized menu title, looked up on every read so it follows the current culture.
        /// </summary>
        public override string MenuCommandText
        {
            get
            {
                return LanguageService.GetString("label.risk.manager.titlecase");
            }
        }

        /// <summary>
        /// Name of the configuration section this control uses.
        /// </summary>
        public override string ConfigurationSectionName
        {
            get
            {
                return "riskManager";
            }
        }

        /// <summary>
        /// Style type reported to the base class for this control.
        /// </summary>
        public override Type StyleType
        {
            get
            {
                return typeof(RiskManagerStyle);
            }
        }

        /// <summary>
        /// Runs the base reset first, then refreshes view-model colors before restyling grids and
        /// chart, so legend and header colors are taken from the new style; ResetModelStyle does
        /// nothing until Setup has created the view model.
        /// </summary>
        protected override void ResetStyle()
        {
            base.ResetStyle();
            ResetModelStyle();
            ResetGridStyle();
            ResetChartStyle();
        }

        /// <summary>
        /// Hands the designer's waitingControl1 to the base class as its wait indicator.
        /// </summary>
        protected override WaitingControl WaitControl
        {
            get
            {
                return waitingControl1;
            }
        }

        /// <summary>
        /// Set only by btnRefresh_Click right after ShowWorking; OnAccountUpdateRefresh hides the
        /// indicator and clears the flag only when it is set, so only a refresh started from that
        /// button is ended there.
        /// </summary>
        private bool ShowWorkingFormManuallyShown = false;

        /// <summary>
        /// Setup is run through AsyncHelper with OnUnhandledException as the error callback, so a
        /// failure during view-model construction is reported rather than lost.
        /// </summary>
        private void RiskManagerUserControl_Load(object sender, EventArgs e)
        {
            var helper = new AsyncHelper(Setup, OnUnhandledException);
            helper.Execute();
        }

        /// <summary>
        /// The selected item is read here and captured, so the lambda only calls the view model and
        /// does not read the control. Item values are PersonType values added by
        /// SetupDealerCustomerRadioGroup.
        /// </summary>
        private void rgpDealerCustomer_SelectedIndexChanged(object sender, EventArgs e)
        {
            var index = rgpDealerCustomer.SelectedIndex;
            var item = rgpDealerCustomer.Properties.Items[index];
            new AsyncHelper(() =>
            {
                m_ViewModel.OnPersonTypeChanged((PersonType)item.Value);
            }, OnUnhandledException).Execute();
        }

        /// <summary>
        /// The selected index is cast straight to RiskManagerGraphType, which relies on
        /// SetupGraphTypesRadioGroup adding its items in the enum's numeric order.
        /// </summary>
        private void radGraphTypes_SelectedIndexChanged(object sender, EventArgs e)
        {
            new AsyncHelper(() =>
            {
                m_ViewModel.OnGraphTypeSelected((RiskManagerGraphType)radGraphTypes.SelectedIndex);
            }, OnUnhandledException).Execute();
        }

        /// <summary>
        /// Selects the radio item whose value equals the view model's SelectedGraphType.
        /// SetupGraphTypesRadioGroup has already re-attached the change handler and selected the
        /// last item, so a different index here can raise radGraphTypes_SelectedIndexChanged.
        /// </summary>
        private void SetupChart()
        {
            radGraphTypes.SelectedIndex = radGraphTypes.Properties.Items.GetItemIndexByValue(m_ViewModel.SelectedGraphType);
            // Attached once, because SetupChart is only called from OnAfterViewModelCreatedCore.
            chtRisk.CustomDrawAxisLabel += chtRisk_CustomDrawAxisLabel;
        }

        /// <summary>
        /// Formats Y-axis labels only, and only once a graph exists. A scale above 1 multiplies the
        /// axis value: 2.5 with Scale 1000 is shown as 2500. Grid spacing below 1 uses the symbol's
        /// decimal places. Otherwise GraphFormat decides: Percentage uses "P", so 0.25 shows as 25
        /// percent in the culture's percent format; QtySize uses "N0", so 1234.6 shows as 1,235 in
        /// en-US; any other format uses plain ToString.
        /// </summary>
        void chtRisk_CustomDrawAxisLabel(object sender, CustomDrawAxisLabelEventArgs e)
        {
            if (m_ViewModel != null && m_ViewModel.RiskManagerGraph != null)
            {
                var axis = e.Item.Axis as AxisY;
                if (axis != null)
                {
                    // Assumes a numeric Y axis, since AxisValue is unboxed directly as double.
                    var val = (double)e.Item.AxisValue;
                    if (m_ViewModel.RiskManagerGraph.Scale > 1)
                    {
                        val *= m_ViewModel.RiskManagerGraph.Scale;
                    }

                    if (axis.GridSpacing < 1)
                    {
                        e.Item.Text = FormatHelper.FormatDouble(val, m_ViewModel.SelectedSymbolDecimalPlaces);
                    }
                    else
                    {
                        switch (m_ViewModel.GraphFormat)
                        {
                            case DoubleFormat.Percentage:
                                e.Item.Text = val.ToString("P");
                                break;
                            case DoubleFormat.QtySize:
                                e.Item.Text = val.ToString("N0");
                                break;
                            default:
                                e.Item.Text = val.ToString();
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Configures axes, grid lines, zooming and the axis titles once per control lifetime;
        /// later calls return at once. It is called from UpdateRiskManagerChart after series have
        /// been added, since the chart's diagram is typed from its series.
        /// </summary>
        private void SetupChartDiagram()
        {
            if (m_ChartDiagramSetUp)
            {
                return;
            }
            var diagram = chtRisk.Diagram as XYDiagram;

            ChartHelper.SetupAxes(diagram);          
            ChartHelper.SetupGridLines(diagram, true, true);
            ChartHelper.SetupZooming(diagram, true);
            ChartHelper.SetupAxesTitles(diagram, LanguageService.GetString("label.underlying.price.titlecase"), string.Empty);

            // The flag is set before ResetChartStyle so that this call also rebuilds the chart
            // title.
            m_ChartDiagramSetUp = true;

            ResetChartStyle();
        }

        /// <summary>
        /// Clears and redraws the sigma markers on the X axis; nothing is drawn when the central
        /// spot value is 0 or below. Seven lines are added: three-sigma bounds dash-dot, two-sigma
        /// dotted, one-sigma solid, and the central spot dashed. Five strips tile the bands: with
        /// central 100, one-sigma 95/105, two-sigma 90/110 and three-sigma 85/115, the strips are
        /// 95–105, 90–95, 105–110, 85–90 and 110–115. The outer halves of the two- and three-sigma
        /// bands have empty titles, so each band is labelled once.
        /// </summary>
        private void UpdateConstantLines()
        {
            ClearConstantLines();
            ClearDeviationStrips();

            var riskManagerGraph = m_ViewModel.RiskManagerGraph;
            var centralSpotLine = riskManagerGraph.CentralSpotLine;
            if (centralSpotLine.Value > 0)
            {          
                var oneSigmaLineMin = riskManagerGraph.OneSigmaLinePair.Left;
                var oneSigmaLineMax = riskManagerGraph.OneSigmaLinePair.Right;
                var twoSigmaLineMin = riskManagerGraph.TwoSigmaLinePair.Left;
                var twoSigmaLineMax = riskManagerGraph.TwoSigmaLinePair.Right;
                var threeSigmaLineMin = riskManagerGraph.ThreeSigmaLinePair.Left;
                var threeSigmaLineMax = riskManagerGraph.ThreeSigmaLinePair.Right;

                AddConstantLine(threeSigmaLineMin, ConstantLineStyle.DashDot);
                AddConstantLine(threeSigmaLineMax, ConstantLineStyle.DashDot);

                AddConstantLine(twoSigmaLineMin, ConstantLineStyle.Dotted);
                AddConstantLine(twoSigmaLineMax, ConstantLineStyle.Dotted);

                AddConstantLine(oneSigmaLineMin, ConstantLineStyle.Solid);
                AddConstantLine(oneSigmaLineMax, ConstantLineStyle.Solid);

                AddConstantLine(centralSpotLine, ConstantLineStyle.Dashed);

                AddDeviationStrip(LanguageService.GetString(oneSigmaLineMin.TitleToken), oneSigmaLineMin.Value, oneSigmaLineMax.Value, m_ViewModel.OneSigmaStripColor);
                AddDeviationStrip(LanguageService.GetString(twoSigmaLineMin.TitleToken), twoSigmaLineMin.Value, oneSigmaLineMin.Value, m_ViewModel.TwoSigmaStripColor);
                AddDeviationStrip(string.Empty, oneSigmaLineMax.Value, twoSigmaLineMax.Value, m_ViewModel.TwoSigmaStripColor);
                AddDeviationStrip(LanguageService.GetString(threeSigmaLineMin.TitleToken), threeSigmaLineMin.Value, twoSigmaLineMin.Value, m_ViewModel.ThreeSigmaStripColor);
                AddDeviationStrip(string.Empty, twoSigmaLineMax.Value, threeSigmaLineMax.Value, m_ViewModel.ThreeSigmaStripColor);
            }
        }

        /// <summary>
        /// Removes every X-axis constant line so repeated updates do not stack lines.
        /// </summary>
        private void ClearConstantLines()
        {
            ChartHelper.ClearConstantLinesForXAxis((XYDiagram)chtRisk.Diagram);
        }

        /// <summary>
        /// The line position goes through FormatHelper.FormatDoubleToNumber with the view model's
        /// DoubleFormat, while strips are placed from raw values; the title comes from the line's
        /// TitleToken and the color from ConstantLineColor.
        /// </summary>
        private void AddConstantLine(ConstantLine line, ConstantLineStyle style)
        {
            ChartHelper.AddConstantLineForXAxis((XYDiagram)chtRisk.Diagram, FormatHelper.FormatDoubleToNumber(line.Value, m_ViewModel.DoubleFormat), LanguageService.GetString(line.TitleToken), style, m_ViewModel.ConstantLineColor);
        }

        /// <summary>
        /// Removes every X-axis strip before UpdateConstantLines adds new ones.
        /// </summary>
        private void ClearDeviationStrips()
        {
            ChartHelper.ClearStripsForXAxis((XYDiagram)chtRisk.Diagram);
        }

        /// <summary>
        /// Adds one shaded X-axis band from minValue to maxValue; an empty title leaves the band
        /// without a label.
        /// </summary>
        private void AddDeviationStrip(string title, double minValue, double maxValue, Color stripColor)
        {
            ChartHelper.AddStripForXAxis((XYDiagram)chtRisk.Diagram, title, minValue, maxValue, stripColor);
        }

        /// <summary>
        /// Legend label colors use the same view-model colors as the matching series in
        /// UpdateRiskManagerChart; ResetModelStyle calls this again after a style change.
        /// </summary>
        private void SetupLegendsColor()
        {
            lblActualLegend.Appearance.ForeColor = m_ViewModel.ColorActual;
            lblCombinedLegend.Appearance.ForeColor = m_ViewModel.ColorCombined;
            lblSimulatedLegend.Appearance.ForeColor = m_ViewModel.ColorSimulated;
        }

        /// <summary>
        /// Applies the shared chart style; the title is rebuilt only after SetupChartDiagram has
        /// run, so before the first graph the chart gets no title.
        /// </summary>
        private void ResetChartStyle()
        {
            StyleHelper.ApplyStyleToChart(chtRisk);

            if(m_ChartDiagramSetUp)
            {
                ResetChartTitle();
            }
        }

        /// <summary>
        /// Clears every title and adds one default title; UpdateChartTitles later replaces its text
        /// through ChartHelper.UpdateChartTitle.
        /// </summary>
        private void ResetChartTitle()
        {
            chtRisk.Titles.Clear();
            ChartHelper.SetupChartTitle(chtRisk, LanguageService.GetString("label.option.premium.titlecase"));         
        }

        /// <summary>
        /// Rebuilds the whole graph from the view model's RiskManagerGraph on each RiskManagerGraph
        /// change and on culture change. Zoom is reset first so the new data is not shown through
        /// the previous zoom window. Six series are added: the three dashed ones pair with the
        /// lblDate legend line and the three solid "today" series with lblToday. Diagram setup,
        /// axis formatting and sigma lines follow the series, then legends and titles.
        /// </summary>
        private void UpdateRiskManagerChart()
        {
            var diagram = chtRisk.Diagram as XYDiagram;
            if(diagram != null)
            {
                ChartHelper.ResetZoom(diagram);
            }

            chtRisk.Series.Clear();
            const DashStyle dashedDashStyle = DevExpress.XtraCharts.DashStyle.Dash;
            // BeginUpdate batches the six additions; the finally block makes sure EndUpdate runs
            // even if adding a series throws.
            try
            {
                chtRisk.Series.BeginUpdate();
                
                AddSeries(m_ViewModel.RiskManagerGraph.ActualSeries.Points, m_ViewModel.ColorActual, dashedDashStyle);
                AddSeries(m_ViewModel.RiskManagerGraph.CombinedSeries.Points, m_ViewModel.ColorCombined, dashedDashStyle);
                AddSeries(m_ViewModel.RiskManagerGraph.SimulatedSeries.Points, m_ViewModel.ColorSimulated, dashedDashStyle);

                const DashStyle solidDashStyle = DevExpress.XtraCharts.DashStyle.Solid;
                AddSeries(m_ViewModel.RiskManagerGraph.ActualTodaySeries.Points, m_ViewModel.ColorActual, solidDashStyle);
                AddSeries(m_ViewModel.RiskManagerGraph.CombinedTodaySeries.Points, m_ViewModel.ColorCombined, solidDashStyle);
                AddSeries(m_ViewModel.RiskManagerGraph.SimulatedTodaySeries.Points, m_ViewModel.ColorSimulated, solidDashStyle);  
            }
            finally
            {
                chtRisk.Series.EndUpdate();
            }

            // These run after the series exist, because they work on the chart's XYDiagram, and
            // AddConstantLine casts chtRisk.Diagram to XYDiagram directly.
            SetupChartDiagram();
            SetupChartFormatting();

            UpdateConstantLines();

            UpdateLegendLabelsVisibility();
            UpdateLegendLines();
            UpdateChartTitles();
        }

        /// <summary>
        /// The title is the selected radio item's description plus the central spot label and value
        /// when a spot line exists: with description Delta, token text T and value formatted as
        /// 101.25, the title is "Delta (T: 101.25)". A valid radio selection is required, since the
        /// index is used directly. Axis titles are set again so they follow the current culture.
        /// </summary>
        private void UpdateChartTitles()
        {
            var chartType = radGraphTypes.Properties.Items[radGraphTypes.SelectedIndex].Description;
            var detail = string.Empty;

            var riskManagerGraph = m_ViewModel.RiskManagerGraph;
            if (riskManagerGraph != null)
            {
                var centralSpotLine = riskManagerGraph.CentralSpotLine;
                if(centralSpotLine != null)
                {
                    var lastLabel = LanguageService.GetString(centralSpotLine.TitleToken);
                    var lastValue = FormatHelper.FormatDouble(centralSpotLine.Value, m_ViewModel.DoubleFormat);
                    detail = string.Format(" ({0}: {1})", lastLabel, lastValue);
                }
            }

            ChartHelper.UpdateChartTitle(chtRisk, string.Format("{0}{1}", chartType, detail));
            ChartHelper.SetupAxesTitles(chtRisk.Diagram as XYDiagram, LanguageService.GetString("label.underlying.price.titlecase"), string.Empty);
        }

        /// <summary>
        /// Shows the today/date legend panel only when the layout asks for it; its texts are only
        /// refreshed while visible.
        /// </summary>
        private void UpdateLegendLines()
        {
            pnlLegend.Visible = m_ViewModel.Layout.LegendLinesVisible;
            if(pnlLegend.Visible)
            {
                lblToday.Text = m_ViewModel.LegendTodayText;
                lblDate.Text = m_ViewModel.LegendDateText;
            }
        }

        /// <summary>
        /// Each legend label follows its own layout flag, independent of whether its series had
        /// points.
        /// </summary>
        private void UpdateLegendLabelsVisibility()
        {
            lblActualLegend.Visible = m_ViewModel.Layout.LegendLabelActualVisible;
            lblSimulatedLegend.Visible = m_ViewModel.Layout.LegendLabelSimulatedVisible;
            lblCombinedLegend.Visible = m_ViewModel.Layout.LegendLabelCombinedVisible;
        }

        /// <summary>
        /// An empty point array adds no series at all. Every graph type offered by the radio group
        /// is in the first case list and gets a line series; a spline series is used only for any
        /// other RiskManagerGraphType value. Points are bound through their X and Y members.
        /// </summary>
        private void AddSeries(ChartSeriesPoint[] points, Color color, DevExpress.XtraCharts.DashStyle dashStyle)
        {
            if(points.Length == 0)
            {
                return;
            }

            var selectedGraphType = m_ViewModel.SelectedGraphType;
            switch (selectedGraphType)
            {
                case RiskManagerGraphType.Delta:
                case RiskManagerGraphType.Gamma:
                case RiskManagerGraphType.Theta:
                case RiskManagerGraphType.Vega:
                case RiskManagerGraphType.DollarPremium:
                case RiskManagerGraphType.DollarIntrinsic:
                case RiskManagerGraphType.DollarProfitLoss:
                case RiskManagerGraphType.RequiredMargin:
                    {
                        chtRisk.Series.Add(ChartHelper.GetLineViewSeries("X", "Y", points, color, dashStyle));
                    }
                    break;
                default:
                    {
                        chtRisk.Series.Add(ChartHelper.GetSplineViewSeries("X", "Y", points, color, dashStyle));
                    }
                    break;
            }

        }

        /// <summary>
        /// The X axis is the underlying price and follows DoubleFormat; the Y axis follows
        /// GraphFormat. When the chart has no XYDiagram yet, nothing happens, which lets
        /// DoubleFormat and GraphFormat changes arrive before the first graph.
        /// </summary>
        private void SetupChartFormatting()
        {
            var xyDiagram = chtRisk.Diagram as XYDiagram;
            if (xyDiagram != null)
            {
                ChartHelper.SetupAxisFormating(xyDiagram.AxisX, m_ViewModel.DoubleFormat);
                ChartHelper.SetupAxisFormating(xyDiagram.AxisY, m_ViewModel.GraphFormat);

                ChartHelper.SetupUnderlyingAxisSpacing(xyDiagram.AxisX, m_ViewModel.DoubleFormat, XAXIS_RANGE_THRESHOLD);
            }
        }
        /// <summary>
        /// Forwards the newly selected tab to the view model; the page's Tag must already hold a
        /// RiskManagerTab, which SetupTabsTags assigns.
        /// </summary>
        private void tabControl_SelectedPageChanged(object sender, DevExpress.XtraTab.TabPageChangedEventArgs e)
        {
            new AsyncHelper(() =>
            {
                m_ViewModel.OnTabSelected((RiskManagerTab)e.Page.Tag);
            }, OnUnhandledException).Execute();
        }

        /// <summary>
        /// Runs the view model's summary action through AsyncHelper with the shared error callback.
        /// </summary>
        private void btnSigma_Click(object sender, EventArgs e)
        {
            new AsyncHelper(m_ViewModel.OnSummaryClick, OnUnhandledException).Execute();
        }

        /// <summary>
        /// Acts only when the view model has an account. Unlike the other buttons it calls
        /// OnRefreshClick directly; the indicator is shown and the flag set before the call, so the
        /// account-refresh-done callback can hide it.
        /// </summary>
        private void btnRefresh_Click(object sender, EventArgs e)
        {
            if (m_ViewModel.mAccount != null)
            {
                ShowWorking();
                ShowWorkingFormManuallyShown = true;
                m_ViewModel.OnRefreshClick();
            }
        }

        /// <summary>
        /// Runs the view model's live-price request through AsyncHelper with the shared error
        /// callback.
        /// </summary>
        private void btnGetLivePrices_Click(object sender, EventArgs e)
        {
            new AsyncHelper(m_ViewModel.OnGetLivePricesClick, OnUnhandledException).Execute();
        }

        /// <summary>
        /// Runs OnExecuteClick through AsyncHelper with the shared error callback.
        /// </summary>
        private void btnExecute_Click(object sender, EventArgs e)
        {
            new AsyncHelper(OnExecuteClick, OnUnhandledException).Execute();
        }

        /// <summary>
        /// Invoke runs the dispatch on the UI thread and blocks the raising thread until it
        /// finishes, so controls are only touched from the UI thread and the view model does not
        /// continue before the UI is updated.
        /// </summary>
        private void m_ViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (InvokeRequired)
            {

                Invoke((Action<string>)OnViewModelPropertyChanged, e.PropertyName);
            }
            else
            {
                OnViewModelPropertyChanged(e.PropertyName);
            }
        }

        /// <summary>
        /// Same marshalling as m_ViewModel_PropertyChanged, for changes on the view model's Layout
        /// object.
        /// </summary>
        private void Layout_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (InvokeRequired)
            {

                Invoke((Action<string>)OnLayoutPropertyChanged, e.PropertyName);
            }
            else
            {
                OnLayoutPropertyChanged(e.PropertyName);
            }
        }

        /// <summary>
        /// Hides the working indicator when the view model asks for it.
        /// </summary>
        private void m_ViewModel_HideWorkingScreen(object sender, EventArgs e)
        {
            HideWorking();
        }

        /// <summary>
        /// Shows the working indicator when the view model asks for it.
        /// </summary>
        private void m_ViewModel_ShowWorkingScreen(object sender, EventArgs e)
        {
            ShowWorking();
        }

        /// <summary>
        /// Shows the view model's message with its caption through the base class.
        /// </summary>
        private void m_ViewModel_ShowMessage(object sender, ShowMessageEventArgs e)
        {
            ShowMessage(e.Message, e.Caption);
        }

        /// <summary>
        /// Mirrors the view model's ExecuteEnabled flag on the Execute button.
        /// </summary>
        private void SetExecuteEnabled()
        {
            btnExecute.Enabled = m_ViewModel.ExecuteEnabled;
        }

        /// <summary>
        /// Applies the layout's hidden flag to all four tabs. Each message label was added first to
        /// its tab's Controls, so it sits at the top of the z-order and covers the docked content
        /// when shown.
        /// </summary>
        private void HideTabsContent()
        {
            HidePositionsTabContents();
            HideRiskTableTabContents();
            HideRiskGraphTabContents();
            HidePricingTabContents();
        }

        private void HidePositionsTabContents()
        {
            HideTabContents(lblMessPositions, m_ViewModel.Layout.PositionsTabContentHidden, m_ViewModel.PositionsTabContentHiddenMessage);
        }

        private void HidePricingTabContents()
        {
            HideTabContents(lblMessPricing, m_ViewModel.Layout.PricingTabContentHidden, m_ViewModel.PricingTabContentHiddenMessage);
        }

        private void HideRiskGraphTabContents()
        {
            HideTabContents(lblMessRiskGraph, m_ViewModel.Layout.RiskGraphHidden, m_ViewModel.RiskGraphTabContentHiddenMessage);
        }

        private void HideRiskTableTabContents()
        {
            HideTabContents(lblMessRiskTable, m_ViewModel.Layout.RiskTableHidden, m_ViewModel.RiskTableTabContentHiddenMessage);
        }

        /// <summary>
        /// The text is set before the label is shown so the old message never flashes; hiding
        /// leaves the last text in place.
        /// </summary>
        private static void HideTabContents(Control messageLabel, bool hide, string messageIfHidden)
        {
            if (hide)
            {
                messageLabel.Text = messageIfHidden;
                messageLabel.Show();
            }
            else
            {
                messageLabel.Hide();
            }
        }

        /// <summary>
        /// These tags are what tabControl_SelectedPageChanged and GetTabPage cast to
        /// RiskManagerTab, so they must be set before either runs.
        /// </summary>
        private void SetupTabsTags()
        {
            tabPagePositions.Tag = RiskManagerTab.Positions;
            tabPagePricing.Tag = RiskManagerTab.Pricing;
            tabPageRiskGraph.Tag = RiskManagerTab.RiskGraph;
            tabPageRiskTable.Tag = RiskManagerTab.RiskTable;
        }

        /// <summary>
        /// Linear search over the tab pages by tag; returns null when no page carries the requested
        /// value.
        /// </summary>
        private DevExpress.XtraTab.XtraTabPage GetTabPage(RiskManagerTab tab)
        {
            foreach (DevExpress.XtraTab.XtraTabPage tabPage in tabControl.TabPages)
            {
                if (tabPage.Tag != null && (RiskManagerTab)tabPage.Tag == tab)
                {
                    return tabPage;
                }
            }

            return null;
        }

        /// <summary>
        /// The handler is detached while the view model drives the tab switch, so the change is not
        /// sent back to the view model as a new OnTabSelected; it is re-attached right after.
        /// </summary>
        private void GoToTab(RiskManagerTab tab)
        {
            tabControl.SelectedPageChanged -= tabControl_SelectedPageChanged;
            tabControl.SelectedTabPage = GetTabPage(tab);
            tabControl.SelectedPageChanged += tabControl_SelectedPageChanged;
        }

        /// <summary>
        /// Keeps the header's last value formatted with the current DoubleFormat, even though the
        /// constructor hides the text box.
        /// </summary>
        private void UpdateLastText()
        {
            txtLast.Text = FormatHelper.FormatDouble(m_ViewModel.HeaderLast, m_ViewModel.DoubleFormat);
        }

        /// <summary>
        /// Applies layout visibility once after the view model exists; the combo flags go to every
        /// registered upper pane through m_UpperPanes.
        /// </summary>
        private void ApplyLayout()
        {
            rgpDealerCustomer.Visible = m_ViewModel.Layout.RadioGroupDealerCustomerVisible;
            tabPagePricing.PageVisible = m_ViewModel.Layout.TabPagePricingVisible;

            m_UpperPanes.SetComboCustomersVisible(m_ViewModel.Layout.ComboCustomersVisible);
            m_UpperPanes.SetComboOfficesVisible(m_ViewModel.Layout.ComboOfficesVisible);
        }

        /// <summary>
        /// Attached only after SetupHeaderControls has filled the lookup with a null handler, so
        /// the initial selection is not sent back to the view model.
        /// </summary>
        private void SubscribeToEvents()
        {
            cboSymbol.EditValueChanged += cboSymbol_EditValueChanged;
        }

        /// <summary>
        /// Errors are ignored while the control is closing; otherwise they go to the shared
        /// exception handler and then to a message box.
        /// </summary>
        private void OnUnhandledException(Exception ex)
        {
            if (!isControlClosing)
            {
                ExceptionHelper.ProcessUnhandledException(ex);
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Passes the lookup's current value as SymbolData to the view model through AsyncHelper.
        /// </summary>
        private void cboSymbol_EditValueChanged(object sender, EventArgs e)
        {
            new AsyncHelper(() =>
            {
                m_ViewModel.OnSymbolSelected(cboSymbol.GetEditValue<SymbolData>());                
            }, OnUnhandledException).Execute();
        }

        /// <summary>
        /// Setup runs through AsyncHelper. Work that touches controls goes through Invoke or
        /// OnAfterViewModelCreated, which marshal to the UI thread.
        /// </summary>
        private void Setup()
        {
            try
            {
                // Each upper pane gets the trader service and refuses old dates before the view
                // model that drives them exists.
                upperPanePositions.AllowOldDatesToBeSelected = false;
                upperPanePositions.EvtaTroTraderService = EvtaTroTraderService;
                upperPanePricing.AllowOldDatesToBeSelected = false;
                upperPanePricing.EvtaTroTraderService = EvtaTroTraderService;
                upperPaneRiskGraph.AllowOldDatesToBeSelected = false;
                upperPaneRiskGraph.EvtaTroTraderService = EvtaTroTraderService;
                upperPaneRiskTable.AllowOldDatesToBeSelected = false;
                upperPaneRiskTable.EvtaTroTraderService = EvtaTroTraderService;

                // Main controls are disabled through Invoke until setup completes. With enable
                // false, EnableMainControls short-circuits before reading m_ViewModel, which is
                // still null at this point.
                Invoke(new Action<bool>(EnableMainControls), false);

                LanguageService.ApplyCulture();
                m_ViewModel = new RiskManagerViewModel(EvtaTroTraderService, LanguageService, StyleService);
                // Working and message events are subscribed before m_ViewModel.Setup so anything
                // it raises reaches the control; PropertyChanged is subscribed only afterwards,
                // and OnAfterViewModelCreatedCore then reads the finished state directly.
                m_ViewModel.ShowWorkingScreen += m_ViewModel_ShowWorkingScreen;
                m_ViewModel.HideWorkingScreen += m_ViewModel_HideWorkingScreen;
                m_ViewModel.ShowMessage += m_ViewModel_ShowMessage;
                m_ViewModel.Setup();
                m_ViewModel.PropertyChanged += m_ViewModel_PropertyChanged;
                m_ViewModel.Layout.PropertyChanged += Layout_PropertyChanged;

                OnViewModelCreated(m_ViewModel);

                // Detached again in OnBeforeClose together with the account-update subscription.
                m_ViewModel.AccountUpdateRefreshDone += m_ViewModel_AccountUpdateRefreshDone;

                OnAfterViewModelCreated();

                // OnLoaded runs last, on the UI thread, once every control is wired.
                Invoke(new MethodInvoker(OnLoaded));

            }
            catch (Exception ex)
            {
                // The exception is logged here and then passed to the shared error path, which
                // shows it unless the control is closing.
                LoggingService.Instance.Log(ex);
                OnUnhandledException(ex);
            }
        }

        /// <summary>
        /// Toggles the header controls and the risk table, risk graph and pricing pages together;
        /// the positions page is left as it is. Execute additionally needs ExecuteEnabled, and with
        /// enable false the &amp;&amp; stops before m_ViewModel is read.
        /// </summary>
        private void EnableMainControls(bool enable)
        {
            cboSymbol.Enabled = enable;
            btnSigma.Enabled = enable;
            btnRefresh.Enabled = enable;
            btnGetLivePrices.Enabled = enable;
            btnExecute.Enabled = enable && m_ViewModel.ExecuteEnabled;
            rgpDealerCustomer.Enabled = enable;
            tabPageRiskTable.PageEnabled = enable;
            tabPageRiskGraph.PageEnabled = enable;
            tabPagePricing.PageEnabled = enable;
        }

        /// <summary>
        /// Marshals the account-refresh notification to the UI thread with Invoke so
        /// OnAccountUpdateRefresh can touch the working indicator.
        /// </summary>
        private void m_ViewModel_AccountUpdateRefreshDone(object sender, EventArgs e)
        {
            if (InvokeRequired)
            {
                Invoke(new MethodInvoker(OnAccountUpdateRefresh));
            }
        }

        /// <summary>
        /// Ends the indicator only for a refresh started by the Refresh button, then clears the
        /// flag so later account updates do not hide an indicator shown for other work.
        /// </summary>
        private void OnAccountUpdateRefresh()
        {
            if (ShowWorkingFormManuallyShown)
            {
                HideWorking();
                ShowWorkingFormManuallyShown = false;
            }
        }

        /// <summary>
        /// Setup calls this from AsyncHelper, so the core runs through Invoke when off the UI
        /// thread and directly otherwise.
        /// </summary>
        private void OnAfterViewModelCreated()
        {
            if (InvokeRequired)
            {
                Invoke(new MethodInvoker(OnAfterViewModelCreatedCore));
            }
            else
            {
                OnAfterViewModelCreatedCore();
            }
        }

        /// <summary>
        /// Order matters: tab tags before anything can select a tab; the graph-type radio group
        /// before SetupChart, which selects among its items; header controls before
        /// SubscribeToEvents, so the initial symbol does not echo back; settings before their
        /// header colors. Execute state and tab message labels come last so they reflect the
        /// finished view-model state.
        /// </summary>
        private void OnAfterViewModelCreatedCore()
        {
            SetupTabsTags();
            ApplyLayout();
            SetupHeaderControls();
            SetupDealerCustomerRadioGroup();
            SetupGraphTypesRadioGroup();

            m_UpperPanes.Setup(m_ViewModel, LanguageService);
            SetupPositionsGrids();
            SetupRiskGrid();
            SetupChart();
            SetupLegendsColor();

            SetupSettings();
            SetSettingsAndGroupsHeaderColor();
            SetupLocalizationStrings();

            SubscribeToEvents();
            SetExecuteEnabled();
            HideTabsContent();

        }

        /// <summary>
        /// The underlying column's caption formatting follows the view model's DoubleFormat; it is
        /// reapplied whenever DoubleFormat changes.
        /// </summary>
        private void SetupUnderlyingFormating()
        {
            m_GridViewRiskHelper.SetupCaptionGridColumn(colUnderlying, m_ViewModel.DoubleFormat);
        }

        /// <summary>
        /// ResetStyle can run before Setup has created the view model, so this returns early in
        /// that case; otherwise the view model's colors are reset first and the header and legend
        /// colors read from it afterwards.
        /// </summary>
        private void ResetModelStyle()
        {
            if (m_ViewModel == null)
            {
                return;
            }
            m_ViewModel.ResetStyle(StyleService);
            SetSettingsAndGroupsHeaderColor();
            SetupLegendsColor();
        }

        /// <summary>
        /// The lookup is filled with a null change handler, since SubscribeToEvents attaches
        /// cboSymbol_EditValueChanged later.
        /// </summary>
        private void SetupHeaderControls()
        {
            btnSigma.Text = char.ConvertFromUtf32(0x03A3);
            cboSymbol.SetupLookUpEdit(m_ViewModel.HeaderSymbols, m_ViewModel.SelectedHeaderSymbol, null);
            txtLast.Enabled = m_ViewModel.Layout.TextBoxHeaderLastEnabled;
            UpdateLastText();
        }

        /// <summary>
        /// Called at setup and again on every culture change, so every static caption, button text,
        /// tab title and group title is looked up again.
        /// </summary>
        private void SetupLocalizationStrings()
        {
            lblSymbol.Text = LanguageService.GetString("lbl.symbol.titlecase");

            lblLast.Text = LanguageService.GetString("lbl.last");

            lblSimulatedLegend.Text = LanguageService.GetString("label.simulated.titlecase");
            lblCombinedLegend.Text = LanguageService.GetString("label.combined.titlecase");
            lblActualLegend.Text = LanguageService.GetString("label.actual.titlecase");

            btnExecute.Text = LanguageService.GetString("action.execute.titlecase");
            btnGetLivePrices.Text = LanguageService.GetString("action.get.live.prices.titlecase");
            btnRefresh.Text = LanguageService.GetString("action.refresh.titlecase");

            tabPageRiskTable.Text = LanguageService.GetString("label.risk.table.titlecase");
            tabPageRiskGraph.Text = LanguageService.GetString("label.risk.graph.titlecase");
            tabPagePricing.Text = LanguageService.GetString("label.pricing.titlecase");
            tabPagePositions.Text = LanguageService.GetString("lbl.positions");

            grpCurrentPosition.Text = LanguageService.GetString("label.current.position.titlecase");
            grpModifiedPosition.Text = LanguageService.GetString("label..modified.position.titlecase");
        }

        /// <summary>
        /// The handler is detached while the designer's placeholder items are replaced with eight
        /// items whose values are RiskManagerGraphType values, so clearing and re-selecting does
        /// not send graph types to the view model. The last item is selected as a default (index 7
        /// with eight items); SetupChart then selects the view model's actual graph type.
        /// </summary>
        private void SetupGraphTypesRadioGroup()
        {
            radGraphTypes.SelectedIndexChanged -= radGraphTypes_SelectedIndexChanged;

            radGraphTypes.Properties.Items.Clear();
            radGraphTypes.Properties.Items.AddRange(new[] { new RadioGroupItem(RiskManagerGraphType.Delta, LanguageService.GetString("col.delta")),
                                                          new RadioGroupItem(RiskManagerGraphType.Gamma, LanguageService.GetString("col.gamma")),
                                                          new RadioGroupItem(RiskManagerGraphType.Theta, LanguageService.GetString("col.theta")),
                                                          new RadioGroupItem(RiskManagerGraphType.Vega, LanguageService.GetString("col.vega")),
                                                          new RadioGroupItem(RiskManagerGraphType.DollarPremium, LanguageService.GetString("col.premium")),
                                                          new RadioGroupItem(RiskManagerGraphType.DollarIntrinsic, LanguageService.GetString("col.intrinsic")),
                                                          new RadioGroupItem(RiskManagerGraphType.DollarProfitLoss, LanguageService.GetString("label.profit.loss.titlecase")),
                                                          new RadioGroupItem(RiskManagerGraphType.RequiredMargin, LanguageService.GetString("col.required.margin")) });

            radGraphTypes.SelectedIndex = radGraphTypes.Properties.Items.Count - 1;
            radGraphTypes.BackColor = Color.Transparent;
            radGraphTypes.SelectedIndexChanged += radGraphTypes_SelectedIndexChanged;
        }

        /// <summary>
        /// Replaces the items with Dealer and Customer values with the handler detached. If the
        /// view model's PersonType is neither, the selection is left as it stands after AddRange.
        /// The designer's two columns place both options side by side.
        /// </summary>
        private void SetupDealerCustomerRadioGroup()
        {
            rgpDealerCustomer.SelectedIndexChanged -= rgpDealerCustomer_SelectedIndexChanged;

            rgpDealerCustomer.Properties.Items.Clear();
            rgpDealerCustomer.Properties.Items.AddRange(new[] { new RadioGroupItem(PersonType.Dealer, LanguageService.GetString("title.dealer")),
                                                                new RadioGroupItem(PersonType.Customer, LanguageService.GetString("lbl.report.customer"))});
            switch (m_ViewModel.PersonType)
            {
                case PersonType.Dealer:
                    rgpDealerCustomer.SelectedIndex = rgpDealerCustomer.Properties.Items.GetItemIndexByValue(PersonType.Dealer);
                    break;
                case PersonType.Customer:
                    rgpDealerCustomer.SelectedIndex = rgpDealerCustomer.Properties.Items.GetItemIndexByValue(PersonType.Customer);
                    break;
            }
            rgpDealerCustomer.BackColor = Color.Transparent;
            rgpDealerCustomer.SelectedIndexChanged += rgpDealerCustomer_SelectedIndexChanged;
        }

        /// <summary>
        /// Adds each tab's upper pane to the shared container; called once from the constructor.
        /// </summary>
        private void RegisterUpperPanes()
        {
            m_UpperPanes.RegisterUpperPane(upperPanePositions);
            m_UpperPanes.RegisterUpperPane(upperPanePricing);
            m_UpperPanes.RegisterUpperPane(upperPaneRiskGraph);
            m_UpperPanes.RegisterUpperPane(upperPaneRiskTable);
        }

        /// <summary>
        /// Each settings control gets its view model before it is registered with the mediator.
        /// </summary>
        private void SetupSettings()
        {
            settingsCurrent.ViewModel = m_ViewModel.CurrentSettingsViewModel;
            m_SettingsMediator.Register(settingsCurrent);

            settingsModified.ViewModel = m_ViewModel.ModifiedSettingsViewModel;
            m_SettingsMediator.Register(settingsModified);
        }

        /// <summary>
        /// Current and modified colors are applied both to the settings headers and to the captions
        /// of the matching position groups, so each grid matches its settings panel.
        /// </summary>
        private void SetSettingsAndGroupsHeaderColor()
        {
            settingsCurrent.HeaderColor = m_ViewModel.CurrentColor;
            settingsModified.HeaderColor = m_ViewModel.ModifiedColor;
            grpCurrentPosition.AppearanceCaption.ForeColor = m_ViewModel.CurrentColor;
            grpModifiedPosition.AppearanceCaption.ForeColor = m_ViewModel.ModifiedColor;
        }

        /// <summary>
        /// Dispatches view-model changes by exact property name; names not listed here are ignored.
        /// Grid cases rebind the new table view, RiskManagerGraph rebuilds the chart, SelectedTab
        /// switches tabs without echoing back, and format changes re-run the affected formatting.
        /// </summary>
        private void OnViewModelPropertyChanged(string propertyName)
        {
            switch (propertyName)
            {
                case ("ActualPositionsTableView"):
                    {
                        gridActualPositions.DataSource = m_ViewModel.ActualPositionsTableView;
                        break;
                    }
                case ("SimulatedPositionsTableView"):
                    {
                        gridSimulatedPositions.DataSource = m_ViewModel.SimulatedPositionsTableView;
                        break;
                    }
                case ("CurrentPositionsTableView"):
                    {
                        gridCurrentPosition.DataSource = m_ViewModel.CurrentPositionsTableView;
                        break;
                    }
                case ("ModifiedPositionsTableView"):
                    {
                        gridModifiedPosition.DataSource = m_ViewModel.ModifiedPositionsTableView;
                        break;
                    }
                case ("RiskManagerGraph"):
                    {
                        UpdateRiskManagerChart();
                        break;
                    }
                case ("SelectedTab"):
                    {
                        GoToTab(m_ViewModel.SelectedTab);
                        break;
                    }
                case ("DoubleFormat"):
                    {
                        UpdateLastText();
                        SetupUnderlyingFormating();
                        SetupChartFormatting();
                        break;
                    }
                case ("GraphFormat"):
                    {
                        SetupChartFormatting();
                        break;
                    }
                case ("RiskTable"):
                    {
                        UpdateRiskManagerTable();
                        break;
                    }
                case ("SelectedHeaderSymbol"):
                    {
                        cboSymbol.ChangeEditValue(m_ViewModel.SelectedHeaderSymbol, cboSymbol_EditValueChanged);
                        break;
                    }
                case ("ExecuteEnabled"):
                    {
                        SetExecuteEnabled();
                        break;
                    }
                case ("SelectedSymbol"):
                    {
                        cboSymbol.ChangeEditValue(m_ViewModel.SelectedSymbol, cboSymbol_EditValueChanged);
                        break;
                    }
                case ("HeaderLast"):
                    {
                        UpdateLastText();
                        break;
                    }
                // A blank customer disables the main controls. The required-margin column and its
                // radio item follow RequiredMarginVisible; when margin is hidden while it is the
                // selected graph, selecting Delta raises the radio handler, which sends Delta to
                // the view model.
                case ("SelectedHeaderCustomer"):
                    {
                        EnableMainControls(!m_ViewModel.IsBlankCustomerSelected);
                        colRequiredMargin.Visible = m_ViewModel.RequiredMarginVisible;
                        var rmGraphTypeItem = radGraphTypes.Properties.Items.GetItemByValue(RiskManagerGraphType.RequiredMargin);
                        rmGraphTypeItem.Enabled = m_ViewModel.RequiredMarginVisible;
                        if(!m_ViewModel.RequiredMarginVisible)
                        {
                            if(m_ViewModel.SelectedGraphType == RiskManagerGraphType.RequiredMargin)
                            {
                                radGraphTypes.SelectedIndex = radGraphTypes.Properties.Items.GetItemIndexByValue(RiskManagerGraphType.Delta);
                            }
                        }
                        break;
                    }
                case ("SelectedHeaderOffice"):
                    {
                        EnableMainControls(!m_ViewModel.IsBlankCustomerSelected);
                        break;
                    }
            }
        }

        /// <summary>
        /// Dispatches Layout changes by name; Update makes each changed button or text box repaint
        /// at once instead of waiting for the next paint cycle.
        /// </summary>
        private void OnLayoutPropertyChanged(string propertyName)
        {
            switch (propertyName)
            {
                case ("ButtonRefreshEnabled"):
                    {
                        btnRefresh.Enabled = m_ViewModel.Layout.ButtonRefreshEnabled;
                        btnRefresh.Update();
                        break;
                    }

                case ("ButtonGetLivePricesEnabled"):
                    {
                        btnGetLivePrices.Enabled = m_ViewModel.Layout.ButtonGetLivePricesEnabled;
                        btnGetLivePrices.Update();
                        break;
                    }
                case ("TextBoxHeaderLastEnabled"):
                    {
                        txtLast.Enabled = m_ViewModel.Layout.TextBoxHeaderLastEnabled;
                        txtLast.Update();
                        break;
                    }

                case ("PositionsTabHidden"):
                    {
                        HidePositionsTabContents();
                        break;
                    }

                case ("RiskTableHidden"):
                    {
                        HideRiskTableTabContents();
                        break;
                    }
                case ("RiskGraphHidden"):
                    {
                        HideRiskGraphTabContents();
                        break;
                    }
                case ("PricingTabHidden"):
                    {
                        HidePricingTabContents();
                        break;
                    }
            }
        }

        /// <summary>
        /// Relabels the existing items by value instead of rebuilding them, so the current
        /// selection and the attached handler stay untouched on a culture change.
        /// </summary>
        private void UpdateGraphTypesRadioGroupDescription()
        {
            var items = radGraphTypes.Properties.Items;
            items.GetItemByValue(RiskManagerGraphType.Delta).Description = LanguageService.GetString("col.delta");
            items.GetItemByValue(RiskManagerGraphType.Gamma).Description = LanguageService.GetString("col.gamma");
            items.GetItemByValue(RiskManagerGraphType.Theta).Description = LanguageService.GetString("col.theta");
            items.GetItemByValue(RiskManagerGraphType.Vega).Description = LanguageService.GetString("col.vega");
            items.GetItemByValue(RiskManagerGraphType.DollarPremium).Description = LanguageService.GetString("col.premium");
            items.GetItemByValue(RiskManagerGraphType.DollarIntrinsic).Description = LanguageService.GetString("col.intrinsic");
            items.GetItemByValue(RiskManagerGraphType.DollarProfitLoss).Description = LanguageService.GetString("label.profit.loss.titlecase");
            items.GetItemByValue(RiskManagerGraphType.RequiredMargin).Description = LanguageService.GetString("col.required.margin");
        }

        /// <summary>
        /// Relabels the Dealer and Customer items by value, keeping the current selection.
        /// </summary>
        private void UpdateDealerCustomerRadioGroupDescription()
        {
            var items = rgpDealerCustomer.Properties.Items;
            items.GetItemByValue(PersonType.Dealer).Description = LanguageService.GetString("title.dealer");
            items.GetItemByValue(PersonType.Customer).Description = LanguageService.GetString("lbl.report.customer");
        }

        /// <summary>
        /// Only the risk graph and risk table message labels get this text; the positions and
        /// pricing labels keep what HideTabsContent set.
        /// </summary>
        private void UpdateMessageLabelText()
        {
            var message = LanguageService.GetString("message.choose.symbol.risk.analysis.titlecase");
            lblMessRiskGraph.Text = message;
            lblMessRiskTable.Text = message;
        }

        /// <summary>
        /// Runs only when header symbols, a selected symbol and a repository all exist; the
        /// repository is relocalized and the lookup rebuilt, this time with the change handler
        /// passed in.
        /// </summary>
        private void UpdateSymbols()
        {
            if (m_ViewModel.HeaderSymbols != null && m_ViewModel.SelectedHeaderSymbol != null)
            {
                if (m_ViewModel.SymbolRepository != null)
                {
                    m_ViewModel.SymbolRepository.UpdateSymbolRepositoryLocalization(LanguageService);
                    cboSymbol.SetupLookUpEdit(m_ViewModel.HeaderSymbols, m_ViewModel.SelectedHeaderSymbol, cboSymbol_EditValueChanged);
                }
            }
        }

        /// <summary>
        /// These tags are what gridViewRisk_CustomColumnDisplayText reads to choose which columns
        /// get symbol-decimal formatting.
        /// </summary>
        private void TagRiskGridColumns()
        {
            colUnderlying.Tag = RiskGridTableColumns.Underlying;
            colDelta.Tag = RiskGridTableColumns.Delta;
            colGamma.Tag = RiskGridTableColumns.Gamma;
            colTheta.Tag = RiskGridTableColumns.Theta;
            colVega.Tag = RiskGridTableColumns.Vega;
            colPremium.Tag = RiskGridTableColumns.Premium;
            colIntrinsic.Tag = RiskGridTableColumns.Intrinsic;
            colProfitLoss.Tag = RiskGridTableColumns.ProfitLoss;
            colIncPremium.Tag = RiskGridTableColumns.Premium;
            colIncPL.Tag = RiskGridTableColumns.IncPL;
            colRequiredMargin.Tag = RiskGridTableColumns.RequiredMargin;
        }

        /// <summary>
        /// Re-applies every localized text after a culture change, then rebuilds the chart so axis
        /// labels, constant-line titles and the chart title use the new culture, invalidates the
        /// chart to repaint it, and finally asks the view model to invalidate its own state.
        /// </summary>
        protected override void UpdateOnCultureChange()
        {
            base.UpdateOnCultureChange();
            UpdateLastText();
            SetupLocalizationStrings();
            UpdateGraphTypesRadioGroupDescription();
            UpdateDealerCustomerRadioGroupDescription();
            UpdateMessageLabelText();
            SetupRiskGridColumnsLocalization();
            UpdateSymbols();
            UpdateRiskManagerChart();
            chtRisk.Invalidate(true);
            m_ViewModel.Invalidate();
        }

        /// <summary>
        /// Each grid's Setup runs before its data source is bound. Only the actual-positions grid
        /// gets hot tracking, sorting and the symbol double-click handler; the editable simulated
        /// grid also receives the view model itself.
        /// </summary>
        private void SetupPositionsGrids()
        {
            gridActualPositions.Setup();
            gridActualPositions.DataSource = m_ViewModel.ActualPositionsTableView;
            gridActualPositions.PositionsTableInfoProvider = m_ViewModel;
            gridActualPositions.IsHotTrackingEnabled = true;
            gridActualPositions.EnableSorting();
            gridActualPositions.LanguageService = LanguageService;
            gridActualPositions.SymbolDoubleClick += gridActualPositions_SymbolDoubleClick;

            gridSimulatedPositions.Setup();
            gridSimulatedPositions.DataSource = m_ViewModel.SimulatedPositionsTableView;
            gridSimulatedPositions.PositionsTableInfoProvider = m_ViewModel;
            gridSimulatedPositions.ViewModel = m_ViewModel;
            gridSimulatedPositions.LanguageService = LanguageService;

            gridCurrentPosition.Setup();
            gridCurrentPosition.DataSource = m_ViewModel.CurrentPositionsTableView;
            gridCurrentPosition.LanguageService = LanguageService;

            gridModifiedPosition.Setup();
            gridModifiedPosition.DataSource = m_ViewModel.ModifiedPositionsTableView;
            gridModifiedPosition.LanguageService = LanguageService;
        }

        /// <summary>
        /// Passes the double-clicked row's symbol index to the view model through AsyncHelper.
        /// </summary>
        private void gridActualPositions_SymbolDoubleClick(object sender, SymbolDoubleClickEventArgs e)
        {
            new AsyncHelper(() =>
            {
                m_ViewModel.OnSymbolDoubleClick(e.SymbolIndex);
            }, OnUnhandledException).Execute();
        }

        /// <summary>
        /// The underlying column follows DoubleFormat; every other column starts from QtySize, and
        /// the Greek columns can be further reformatted by the display-text handler.
        /// </summary>
        private void SetupRiskGridColumns()
        {
            SetupUnderlyingFormating();
            m_GridViewRiskHelper.SetupRegularGridColumn(colDelta, DoubleFormat.QtySize);
            m_GridViewRiskHelper.SetupRegularGridColumn(colGamma, DoubleFormat.QtySize);
            m_GridViewRiskHelper.SetupRegularGridColumn(colTheta, DoubleFormat.QtySize);
            m_GridViewRiskHelper.SetupRegularGridColumn(colVega, DoubleFormat.QtySize);
            m_GridViewRiskHelper.SetupRegularGridColumn(colPremium, DoubleFormat.QtySize);
            m_GridViewRiskHelper.SetupRegularGridColumn(colIntrinsic, DoubleFormat.QtySize);
            m_GridViewRiskHelper.SetupRegularGridColumn(colProfitLoss, DoubleFormat.QtySize);
            m_GridViewRiskHelper.SetupRegularGridColumn(colIncPremium, DoubleFormat.QtySize);
            m_GridViewRiskHelper.SetupRegularGridColumn(colIncPL, DoubleFormat.QtySize);
            m_GridViewRiskHelper.SetupRegularGridColumn(colRequiredMargin, DoubleFormat.QtySize);
        }

        private void UpdateRiskManagerTable()
        {
            // The underlying column takes the risk table's own format before the rows are rebound.
            EvtaTro.Tools.Common.UI.DevEx.Helpers.FormatHelper.SetColumnFormat(colUnderlying, m_ViewModel.RiskTable.UnderlyingFormat);
            SetupRiskGridDataSource();
        }

        /// <summary>
        /// Applies the shared grid style to the four position grids.
        /// </summary>
        private void ResetGridStyle()
        {
            var gridStyle = StyleHelper.CommonStyle.styles.grid;
            gridModifiedPosition.ResetStyle(gridStyle);
            gridSimulatedPositions.ResetStyle(gridStyle);
            gridCurrentPosition.ResetStyle(gridStyle);
            gridActualPositions.ResetStyle(gridStyle);
        }

        /// <summary>
        /// Captions and column formats are set before the data source is bound, so the final
        /// auto-size measures localized headers and formatted values; marked rows come from the
        /// view model.
        /// </summary>
        private void SetupRiskGrid()
        {
            m_GridViewRiskHelper.SetupGrid();
            m_GridViewRiskHelper.IsHotTrackingEnabled = true;
            SetupRiskGridColumnsLocalization();
            SetupRiskGridColumns();
            m_GridViewRiskHelper.MarkedRows = m_ViewModel.RiskMarkedRows;
            SetupRiskGridDataSource();
        }

        /// <summary>
        /// Columns are auto-sized after binding so widths match the new rows; the designer's field
        /// names match the row members such as Delta and RequiredMargin.
        /// </summary>
        private void SetupRiskGridDataSource()
        {
            gridRisk.DataSource = m_ViewModel.RiskTable.Rows;
            m_GridViewRiskHelper.AutoSizeColumns();
        }

        /// <summary>
        /// Called at setup and on culture change, so every risk-grid caption follows the current
        /// language.
        /// </summary>
        private void SetupRiskGridColumnsLocalization()
        {
            colUnderlying.Caption = LanguageService.GetString("label.underlying.titlecase");
            colVega.Caption = LanguageService.GetString("col.vega");
            colDelta.Caption = LanguageService.GetString("col.delta");
            colGamma.Caption = LanguageService.GetString("col.gamma");
            colIncPL.Caption = LanguageService.GetString("col.inc.profit.loss");
            colRequiredMargin.Caption = LanguageService.GetString("col.required.margin");
            colIncPremium.Caption = LanguageService.GetString("col.inc.premium");
            colIntrinsic.Caption = LanguageService.GetString("col.intrinsic");
            colPremium.Caption = LanguageService.GetString("col.premium");
            colProfitLoss.Caption = LanguageService.GetString("col.profit.loss.abbr");
            colTheta.Caption = LanguageService.GetString("col.theta");
        }
    }
}
