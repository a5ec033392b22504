/*
 * Hosts the strategy optimizer screen: a symbol picker, a target price and date, a risk amount,
 * lists of available and selected strategies, an optimize results grid, and an analysis area with
 * a radio group of measures, a five-series line chart and a table. The control keeps no business
 * state of its own. User input goes to StrategyOptimizerViewModel through its On... methods, and
 * the view model answers by raising PropertyChanged, which OnViewModelPropertyChanged maps by name
 * to the matching control refresh. Load hands Setup to AsyncHelper, so steps that touch controls
 * are marshalled through Invoke. Many refreshes detach a control's handler, change the control and
 * reattach it, so changes made in code are not echoed back to the view model.
 */
#region Namespaces

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraCharts;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraTab;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.Common.ViewModel;
using Models.Application;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;
using EvtaTro.Tools.StrategyOptimizer.UI.DevEx.Controls;
using EvtaTro.Tools.StrategyOptimizer.View;
using EvtaTro.Tools.StrategyOptimizer.View.Data;
using EvtaTro.Tools.StrategyOptimizer.View.ViewModel;
using ConstantLine = EvtaTro.Tools.Common.UI.Data.ConstantLine;
using FormatHelper = EvtaTro.Tools.Common.UI.DevEx.Helpers.FormatHelper;

#endregion Namespaces

namespace EvtaTro.Tools.StrategyOptimizer.UI.DevEx
{
    /// <summary>
    /// This is the StrategyOptimizer GUI module, with states and functions to be visible on module navigation.
    /// </summary>
    public class StrategyOptimizerUserControl : EvtaTroToolsUserControl
    {
        #region Fields

        /// <summary>
        /// Set in CreateViewModel. ResetModelStyle and SetupGraphSeries check it for null because
        /// they can run before that.
        /// </summary>
        private StrategyOptimizerViewModel m_ViewModel;
        /// <summary>
        /// The guide window, or null when it is not open. ShowGuide creates it on the first show
        /// and clears it on hide, so the next show builds a new window.
        /// </summary>
        private GuideView m_GuideView;
        /// <summary>
        /// Stays false until SetupChart has configured the axes, zoom and label hook. It makes
        /// SetupChart run its work only once and makes ResetChartStyle do nothing before then.
        /// </summary>
        private bool m_IsChartSetUp;
        /// <summary>
        /// Passed together with StrikeFormat to SetupUnderlyingAxisSpacing for the X axis in
        /// SetupChartFormatting.
        /// </summary>
        private const int XAXIS_RANGE_THRESHOLD = 15;
        /// <summary>
        /// Container that Dispose releases when it is not null.
        /// </summary>
        private IContainer components;

        #endregion Fields

        #region Delegates

        /// <summary>
        /// Lets EnableAnalysisRadioGroup call itself again on the radio group's UI thread.
        /// </summary>
        private delegate void EnableAnalysisRadioGroupDelegate(bool bEnable);

        #endregion Delegates

        #region Public Members

        /// <summary>
        /// Initializes a new instance of the <see cref="StrategyOptimizerUserControl"/> class.
        /// </summary>
        /// <param name="languageService">The language service.</param>
        public StrategyOptimizerUserControl(ILanguageService languageService)
            : base(languageService)
        {
            // Creates and lays out every child control and wires the handlers attached there,
            // before the label and date-edit settings below change them.
            InitializeComponent();

            // hide dynamically created chart level captions since mouse over for data points
            // tells us this info
            chartLabel1.Visible = false;
            chartLabel2.Visible = false;
            chartLabel3.Visible = false;
            chartLabel4.Visible = false;
            chartLabel5.Visible = false;

            // Keeps the target date editor from offering past dates. The editor's trader service
            // is set later, in Setup.
            spnDtDate.AllowOldDatesToBeSelected = false;
        }

        #region ModuleUserControl members

        /// <summary>
        /// Gets the name of the module as it appears in the navigation pane.
        /// </summary>
        /// <returns>The name of the module as it appears in the navigation pane.</returns>
        /// <seealso cref="EvtaTro.Tools.Models.ModuleNavItem.Name"/>
        public override string MenuCommandText
        {
            // The string is looked up on each read, so the caption follows the current culture.
            get { return LanguageService.GetString("label.strategy.optimizer.titlecase"); }
        }

        /// <summary>
        /// Gets the name of the configuration section for this module.
        /// </summary>
        /// <returns>The name of the configuration section in the app.config.</returns>
        public override string ConfigurationSectionName
        {
            get { return "strategyOptimizer"; }
        }

        /// <summary>
        /// Gets the type of the style that this module provides.
        /// </summary>
        public override Type StyleType
        {
            get { return typeof(StrategyOptimizerStyle); }
        }

        /// <summary>
        /// Resets the module style.
        /// </summary>
        protected override void ResetStyle()
        {
            // The view model's colours are reset first, then the grid styles, then the chart,
            // because the chart rebuild reads the view model's date and line colours.
            ResetModelStyle();
            ResetGridStyle();
            ResetChartStyle();
        }

        /// <summary>
        /// This method is invoked when the module is displayed again
        /// </summary>
        public override void Reload()
        {
            // Sends the current symbol through the same path a user pick takes, so the view model
            // handles it as a fresh selection.
            m_ViewModel.OnSymbolSelected(m_ViewModel.SelectedSymbol);
        }

        /// <summary>
        /// This method is invoked by OnBeforeClose
        /// </summary>
        public override void OnBeforeClose()
        {
            base.OnBeforeClose();

            // Runs after the base close handling, so the wait indicator is hidden as the module
            // closes.
            ForceHideWorking();
        }

        /// <summary>
        /// WaitControl property to use when displaying the ShowWorking message box.
        /// </summary>
        /// <value>The wait control.</value>
        protected override WaitingControl WaitControl
        {
            get { return waitingControl1; }
        }

        #endregion ModuleUserControl members

        #endregion Public Members

        #region Private Members

        #region Event Handlers

        private void StrategyOptimizerUserControl_Load(object sender, EventArgs e)
        {
            // Setup runs through AsyncHelper with OnUnhandledException as the error callback, so
            // it may run off the UI thread. The Invoke checks in Setup's steps exist for that
            // case.
            new AsyncHelper(Setup, OnUnhandledException).Execute();
        }

        private void OnUnhandledException(Exception ex)
        {
            // While the control is closing, errors are dropped without a message.
            if (!isControlClosing)
            {
                // Disables the measure choices. cboLongSymbols_EditValueChanged enables them again
                // when a symbol is picked.
                EnableAnalysisRadioGroup(false);

                ExceptionHelper.ProcessUnhandledException(ex);
                MessageBox.Show(LanguageService.GetString("error.strategy.not.available.sentencecase"));
            }
        }

        private void EnableAnalysisRadioGroup(bool bEnable)
        {
            // Invoke cannot be used before the handle exists, so the call does nothing then and
            // the group keeps its current Enabled state.
            if (analysisRadioGroup.IsHandleCreated)
            {
                if (analysisRadioGroup.InvokeRequired)
                {
                    // Re-enters this method on the UI thread with the same flag.
                    analysisRadioGroup.Invoke(new EnableAnalysisRadioGroupDelegate(EnableAnalysisRadioGroup), bEnable);
                }
                else
                {
                    analysisRadioGroup.Enabled = bEnable;
                }
            }
        }
        
        /// <summary>
        /// The order matters. Culture is applied before any string lookups. Controls get blank data
        /// and captions, then the view model is created and its values copied in. Model and control
        /// events are hooked last, so the initial population does not raise them. Exceptions are
        /// logged and reported; the working indicator is always hidden.
        /// </summary>
        private void Setup()
        {
            // Skipped in the designer, so nothing below runs at design time.
            if (DesignMode)
            {
                return;
            }

            try
            {
                ShowWorking();

                LanguageService.ApplyCulture();

                OnBeforeCreateViewModel();

                // The date editor gets the trader service before the view model exists and before
                // SetupDate assigns its first date.
                spnDtDate.EvtaTroTraderService = EvtaTroTraderService;

                CreateViewModel();
                OnAfterCreateViewModel();

                SubscribeToModelEvents();
                SubscribeToControlsEvents();

                OnLoaded();
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
                // The error is logged here and then reported by OnUnhandledException, which also
                // disables the analysis choices.
                OnUnhandledException(ex);
            }
            finally
            {
                HideWorking();
            }
        }
        
        private void lstStratAvailable_SelectedValueChanged(object sender, EventArgs e)
        {
            int lastSelectedIndex;
            // Returns null with index -1 when nothing is selected.
            var selectedStrategies = ConvertSelectedItemsToStrategies(lstStratAvailable, out lastSelectedIndex);
            m_ViewModel.OnAvailStratSelected(selectedStrategies, lastSelectedIndex);
        }

        private void lstStratSelected_SelectedValueChanged(object sender, EventArgs e)
        {
            int lastSelectedIndex;
            var selectedStrategies = ConvertSelectedItemsToStrategies(lstStratSelected, out lastSelectedIndex);
            m_ViewModel.OnSelectedStratSelected(selectedStrategies, lastSelectedIndex);
        }

        private void cboLongSymbols_EditValueChanged(object sender, EventArgs e)
        {
            try
            {
                ShowWorking();
                // Re-enables the analysis choices that a failed load may have disabled.
                EnableAnalysisRadioGroup(true);
                // The wait indicator wraps this call, and the finally block hides it even if the
                // view model throws.
                m_ViewModel.OnSymbolSelected(cboLongSymbols.GetEditValue<SymbolData>());
            }
            finally
            {
                HideWorking();
            }
        }

        private void PriceLookUpEdit_EditValueChanged(object sender, EventArgs e)
        {
            m_ViewModel.OnPriceSelected(spnLookUpPrice.GetEditValue<PriceData>());
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            // Detached during the add, so a selection change the view model causes in this list is
            // not reported back as a user selection.
            lstStratAvailable.SelectedValueChanged -= lstStratAvailable_SelectedValueChanged;
            m_ViewModel.AddSelectedStrategy();
            lstStratAvailable.SelectedValueChanged += lstStratAvailable_SelectedValueChanged;
        }

        private void btnRemove_Click(object sender, EventArgs e)
        {
            // Detached during the remove for the same reason as in btnAdd_Click.
            lstStratSelected.SelectedValueChanged -= lstStratSelected_SelectedValueChanged;
            m_ViewModel.RemoveSelectedStrategy();
            lstStratSelected.SelectedValueChanged += lstStratSelected_SelectedValueChanged;
        }

        private void chkGuide_CheckedChanged(object sender, EventArgs e)
        {
            // The view model raises GuideChecked in return, and OnViewModelPropertyChanged turns
            // that into ShowGuide.
            m_ViewModel.GuideChecked = chkGuide.Checked;
        }

        private void gridAnalysis_FocusedRowChanged(object sender, FocusedRowChangedEventArgs e)
        {
            // Passes the grid's focused row index, not a data item.
            m_ViewModel.OnAnalysisGridSelectedRowChanged(gridOptimizeTabAnalysis.FocusedRowIndex);
        }

        private void AnalysisRadioGroup_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The radio index is cast straight to AnalysisType, so the item order in
            // SetupAnalysisRadiogroup must match that enum's values.
            m_ViewModel.OnAnalysisTypeChanged((AnalysisType)analysisRadioGroup.SelectedIndex);
        }

        private void RiskComboEdit_Validating(object sender, CancelEventArgs e)
        {
            // Raised when the risk editor loses focus, including when the user has typed free
            // text.
            object editValue = spnCboRisk.ComboEdit.EditValue;

            // A value already picked from the list is skipped here; RiskComboEdit_EditValueChanged
            // handles it.
            if (!(editValue is RiskData))
            {
                double doubleRisk;
                // Empty, non-numeric, zero or negative input cancels validation, which keeps focus
                // in the editor. For example, "-5" and "abc" are rejected, while "250" passes.
                if (editValue == null ||
                    !double.TryParse(editValue.ToString(), out doubleRisk) || doubleRisk <= 0)
                {
                    e.Cancel = true;
                }
                else
                {
                    RiskData itemRisk = null;
                    // Locks the item collection's sync root while it scans for an existing risk
                    // with exactly the typed value. The match uses double equality, so 250 matches
                    // 250.0 but not 250.0001.
                    lock (((System.Collections.ICollection)spnCboRisk.Items).SyncRoot)
                    {
						foreach (object risk in spnCboRisk.Items)
                        {
                            RiskData item = risk as RiskData;
                            if (item != null && item.Value == doubleRisk)
							{
                                itemRisk = item;
								break;
							}
                        }
                    }

                    if (itemRisk == null)
                    {
                        // With no match, a new RiskData gets the next index, equal to the current
                        // ItemCount, so it goes at the end and SelectedIndex can use its Index.
                        // For example, items 100 and 500 have indices 0 and 1, so a typed 250 gets
                        // index 2.
                        itemRisk = new RiskData(spnCboRisk.ItemCount, doubleRisk, m_ViewModel.RiskFormat, true);

						spnCboRisk.Items.PopulateComboEditItems(new object[] {itemRisk}, false);
						spnCboRisk.ComboEdit.SelectedIndex = itemRisk.Index;
                    }
			
                    // A matched risk and a newly added one both reach the view model through this
                    // same call.
                    m_ViewModel.OnRiskSelected(itemRisk);
                }
            }
        }

        private void RiskComboEdit_InvalidValue(object sender, InvalidValueExceptionEventArgs e)
        {
            // Ignore stops the editor's own error handling; the messages below are shown instead.
            e.ExceptionMode = ExceptionMode.Ignore;
            // Exceptions that are not warnings are logged and shown as a technical-difficulties
            // debug message.
            if (!(e.Exception is WarningException) && //do not log warning using logging service
                e.Exception != null)
            {
                LoggingService.Instance.Log(e.Exception.ToString());
                ApplicationModel.AppMsgBox.DebugMsg(e.Exception, "error.technical.difficulties");
            }

            // Warning exceptions show only the invalid-value error and are not logged.
            if (e.Exception is WarningException)
            {
                ApplicationModel.AppMsgBox.ErrorMsg("error.invalid.value");
            }
        }

        private void RiskComboEdit_EditValueChanged(object sender, EventArgs e)
        {
            // Typed text is not RiskData, so it is left to RiskComboEdit_Validating; only list
            // picks go straight to the view model.
            var riskData = spnCboRisk.ComboEdit.SelectedItem as RiskData;
            if (riskData != null)
            {
                m_ViewModel.OnRiskSelected(riskData);
            }
        }

        private void DateEdit_EditValueChanged(object sender, EventArgs e)
        {
            m_ViewModel.OnDateSelected(spnDtDate.DateTime);
        }

        private void tabControl_SelectedPageChanging(object sender, TabPageChangingEventArgs e)
        {
            // The page's StrategyOptimizerTab comes from the Tag set in SetupTabs. The view model
            // can refuse the switch, which keeps the current page.
            bool result = m_ViewModel.OnBeforeChangeCurrentTab((StrategyOptimizerTab)e.Page.Tag);
            if (!result)
            {
                e.Cancel = true;
            }
        }

        private void tabControl_SelectedPageChanged(object sender, TabPageChangedEventArgs e)
        {
            // The tab change is reported through AsyncHelper, so failures go to
            // OnUnhandledException and not into the tab event.
            new AsyncHelper(() => { m_ViewModel.OnCurrentTabChanged((StrategyOptimizerTab)e.Page.Tag); }, OnUnhandledException).Execute();
        }

        private void tpageTable_VisibleChanged(object sender, EventArgs e)
        {
            // The chart labels are shown exactly when the table page is not visible.
            bool show = !tpageTable.Visible;
            ShowChartLabels(show);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // OK, Execute and Get Live Prices all run through AsyncHelper with
            // OnUnhandledException; Cancel calls the view model directly.
            new AsyncHelper(m_ViewModel.OnOkayClick, OnUnhandledException).Execute();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            m_ViewModel.OnCancelClick();
        }

        private void btnExecute_Click(object sender, EventArgs e)
        {
            new AsyncHelper(OnExecuteClick, OnUnhandledException).Execute();
        }

        private void btnGetLivePrices_Click(object sender, EventArgs e)
        {
            new AsyncHelper(m_ViewModel.OnGetLivePricesClick, OnUnhandledException).Execute();
        }

        #region ViewModel events

        private void m_ViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // The view model may raise PropertyChanged from AsyncHelper work, so the update is
            // marshalled to the UI thread. Invoke waits until the update has run.
            if (this.InvokeRequired)
            {
                this.Invoke(new Action<string>(OnViewModelPropertyChanged), e.PropertyName);
            }
            else
            {
                OnViewModelPropertyChanged(e.PropertyName);
            }
        }

        private void m_ViewModel_ShowMessage(object sender, ShowMessageEventArgs e)
        {
            ShowMessage(e.Message, e.Caption);
        }

        private void m_ViewModel_HideWorkingScreen(object sender, EventArgs e)
        {
            // Together with m_ViewModel_ShowWorkingScreen, this lets the view model drive the wait
            // indicator during its own work.
            HideWorking();
        }

        private void SetExecuteEnabled()
        {
            // Mirrors the view model's flag. Called when ExecuteEnabled changes and once after
            // setup.
            btnExecute.Enabled = m_ViewModel.ExecuteEnabled;
        }

        private void m_ViewModel_ShowWorkingScreen(object sender, EventArgs e)
        {
            ShowWorking();
        }

        #endregion

        #endregion Event Handlers

        #region Setups

        /// <summary>
        /// A click in one strategy list clears the other list's selection: a click in the available
        /// list clears the selected list, and the reverse. Other property names do nothing.
        /// </summary>
        private void ClearListSelection(string propertyName)
        {
            ListBoxControl listBox = null;
            switch (propertyName)
            {
                case "ClickedAvailableStrategy":
                    listBox = lstStratSelected;
                    break;
                case "ClickedSelectedStrategy":
                    listBox = lstStratAvailable;
                    break;
            }

            if (listBox != null)
            {
                // -1 means no selection.
                listBox.SelectedIndex = -1;
            }
        }

        /// <summary>
        /// Builds an array of the list's selected items, each cast to StrategyData, and reports the
        /// list index stored at the last position of SelectedIndices. With no list or no selection
        /// it returns null and -1.
        /// </summary>
        private static StrategyData[] ConvertSelectedItemsToStrategies(ListBoxControl listBox, out int lastSelectedIndex)
        {
            BaseListBoxControl.SelectedItemCollection items = null;
            StrategyData[] selectedStrategies = null;
            lastSelectedIndex = -1;

            if (listBox != null && listBox.SelectedItems.Count > 0)
            {
                items = listBox.SelectedItems;
                selectedStrategies = new StrategyData[items.Count];
                for (var i = 0; i < items.Count; i++)
                {
                    var strategyData = (StrategyData)items[i];
                    selectedStrategies.SetValue(strategyData, i);
                }
                // For example, if SelectedIndices holds 1 and 4, two strategies are returned and
                // lastSelectedIndex is 4.
                lastSelectedIndex = listBox.SelectedIndices[items.Count - 1];
            }

            return selectedStrategies;
        }

        private void ResetChartStyle()
        {
            // Before SetupChart has run there are no axes or series to restyle. SetupChart calls
            // this method again once the flag is set.
            if (!m_IsChartSetUp)
            {
                return;
            }

            StyleHelper.ApplyStyleToChart(analysisChart);
            // Rebuilding the series picks up the date colours that ResetModelStyle has just
            // refreshed in the view model.
            SetupGraphSeries();
            ResetChartTitle();
        }

        private void ResetGridStyle()
        {
            // All three grids share the common grid style.
            GridStyle gridStyle = StyleHelper.CommonStyle.styles.grid;
            gridOptimizeTabAnalysis.GridStyle = gridStyle;
            gridOptimizeTabOptimize.GridStyle = gridStyle;
            gridAnalysis.GridStyle = gridStyle;
        }

        private void ResetModelStyle()
        {
            // ResetStyle can run before Setup has created the view model.
            if (m_ViewModel == null)
            {
                return;
            }

            m_ViewModel.ResetStyle(StyleService);
        }

        private void ShowGuide(bool show)
        {
            if (show)
            {
                // The view model chooses which strategy the guide shows.
                var strategy = m_ViewModel.GetStrategyToShow();
                if (m_GuideView == null)
                {
                    // The window is owned by the host form. Later calls only change its strategy.
                    m_GuideView = new GuideView(m_ViewModel, strategy, LanguageService);
                    m_GuideView.Owner = FindForm();
                    m_GuideView.Show();
                }
                else
                {
                    m_GuideView.GuideViewModel.Strategy = strategy;
                }
            }
            else
            {
                // Unchecking with the handler detached keeps chkGuide_CheckedChanged from writing
                // GuideChecked back to the view model, which would raise another GuideChecked
                // change.
                chkGuide.CheckedChanged -= chkGuide_CheckedChanged;
                chkGuide.Checked = false; 
                chkGuide.CheckedChanged += chkGuide_CheckedChanged;

                if (m_GuideView == null)
                {
                    return;
                }

                // The Closed handler is removed before Close, so closing from here does not run
                // the guide's own close handling.
                m_GuideView.Closed -= m_GuideView.GuideView_Closed;
                m_GuideView.Close();
                // Cleared so the next show creates a fresh window.
                m_GuideView = null;
            }
        }
        
        private void SetupGrids()
        {
            // The two StrategyOptimizerGrid instances get different Setup flags. Only the
            // analysis-tab grid has focused rows turned on, and its row changes feed
            // gridAnalysis_FocusedRowChanged.
            gridOptimizeTabAnalysis.Setup(LanguageService, false);
            gridOptimizeTabOptimize.Setup(LanguageService, true);

            gridOptimizeTabAnalysis.FocusedRowEnabled = true;
            gridAnalysis.Setup(LanguageService);
        }

        private void SetupAnalysisRadiogroup()
        {
            // The handler is detached while the items are replaced and the default is chosen, so
            // setup does not send an analysis type to the view model, which does not exist yet at
            // this point.
            analysisRadioGroup.SelectedIndexChanged -= AnalysisRadioGroup_SelectedIndexChanged;
            analysisRadioGroup.Properties.Items.Clear();
            analysisRadioGroup.Properties.Items.AddRange(new RadioGroupItem[]
            {
                new RadioGroupItem(null, LanguageService.GetString("col.delta")),
                new RadioGroupItem(null, LanguageService.GetString("col.gamma")),
                new RadioGroupItem(null, LanguageService.GetString("label.usd.theta.titlecase")),
                new RadioGroupItem(null, LanguageService.GetString("label.usd.vega.titlecase")),
                new RadioGroupItem(null, LanguageService.GetString("label.usd.premium.titlecase")),
                new RadioGroupItem(null, LanguageService.GetString("label.usd.intrinsic.titlecase")),
                new RadioGroupItem(null, LanguageService.GetString("label.usd.profit.loss.titlecase")),
                new RadioGroupItem(null, LanguageService.GetString("label.percent.ror.abbr.titlecase"))
            });
            analysisRadioGroup.BackColor = Color.Transparent;
            // Defaults to the last of the eight items, index 7.
            analysisRadioGroup.SelectedIndex = analysisRadioGroup.Properties.Items.Count - 1;
            analysisRadioGroup.SelectedIndexChanged += AnalysisRadioGroup_SelectedIndexChanged;
        }

        private void SetupTabs()
        {
            // change tab page text and tag directly, this must not come from the resources
            tabPageAnalysis.Tag = StrategyOptimizerTab.TableAnalysis;
            // GetTabPage and both tab-change handlers cast the Tag back to StrategyOptimizerTab,
            // so every page in tabControl must carry one.
            tabPageOptimize.Tag = StrategyOptimizerTab.TableOptimize;

            UpdateTabsCaption();
        }

        private XtraTabPage GetTabPage(StrategyOptimizerTab tab)
        {
            foreach (XtraTabPage tabPage in tabControl.TabPages)
            {
                // Returns the first page whose Tag matches, or null when none does.
                if ((StrategyOptimizerTab)tabPage.Tag == tab)
                {
                    return tabPage;
                }
            }

            return null;
        }

        private void SetupLabelsAndCaptionsFromStrings()
        {
            // The risk label stays blank until the view model exists.
            lblUSD.Text = m_ViewModel == null ? string.Empty : m_ViewModel.RiskLabelCaption;

            lblSymbol.Text = LanguageService.GetString("label.symbol.colon.titlecase");
            lblSelected.Text = LanguageService.GetString("label.selected.titlecase");
            lblPrice.Text = LanguageService.GetString("label.price.colon.titlecase");
            lblLast.Text = LanguageService.GetString("label.last.colon.titlecase");
            lblDate.Text = LanguageService.GetString("label.date.colon.titlecase");
            lblAvailable.Text = LanguageService.GetString("status.available");
            chkGuide.Text = LanguageService.GetString("label.guide.titlecase");

            grpResults.Text = LanguageService.GetString("label.results.titlecase");
            grpTarget.Text = LanguageService.GetString("label.target.titlecase");
            grpRisk.Text = LanguageService.GetString("label.risk.titlecase");
            grpStrategies.Text = LanguageService.GetString("label.strategies.titlecase");

            btnOK.Text = LanguageService.GetString("button.ok");
            btnCancel.Text = LanguageService.GetString("button.cancel");
            btnGetLivePrices.Text = LanguageService.GetString("action.get.live.prices.titlecase");
            btnAdd.Text = LanguageService.GetString("menu.add");
            btnRemove.Text = LanguageService.GetString("action.remove.titlecase");
            btnExecute.Text = LanguageService.GetString("action.execute.titlecase");
        }

        private void SetupChart()
        {
            // Runs its work only once, so the label hook below is never added twice.
            if (m_IsChartSetUp)
            {
                return;
            }

            XYDiagram diagram = analysisChart.Diagram as XYDiagram;
            // Leaves the flag false, so a later UpdateChartData call tries again.
            if (diagram == null)
            {
                return;
            }

            diagram.SetupAxes();
            diagram.SetupGridLines(true, true);
            analysisChart.SetupZeroLevelVisibility(false);
            SetupChartFormatting();
            diagram.SetupZooming(true);

            analysisChart.CustomDrawAxisLabel += analysisChart_CustomDrawAxisLabel;

            // The flag is set before ResetChartStyle, because that method returns early while the
            // flag is false.
            m_IsChartSetUp = true;
            ResetChartStyle();
        }

        private void analysisChart_CustomDrawAxisLabel(object sender, CustomDrawAxisLabelEventArgs e)
        {
            // Only Y-axis labels change, and only when that axis's grid spacing is below 1. X-axis
            // labels and coarser Y axes keep the format from SetupAxisFormating.
            if (m_ViewModel != null)
            {
                if(m_ViewModel.AnalysisGraph != null)
                {
                    var axis = e.Item.Axis;
                    if (axis is AxisY)
                    {
                        var valToFormat = (double)e.Item.AxisValue;

                        //figure out which axis to format and apply format to axis
                        if(axis.GridSpacing < 1)
                        {
                            // Profit/loss values use four decimal places; every other measure uses
                            // the symbol's decimal places. For example, on a profit/loss chart
                            // with a spacing of 0.25, a label at 0.5 gets the four-decimal format.
                            string frmtStr = m_ViewModel.SelectedAnalysisType == AnalysisType.ProfitLossValue ? 
                                FormatHelper.GetFormatString(DoubleFormat.FourDecimalPlaces) :
                                FormatHelper.GetFormatString(m_ViewModel.SelectedSymbolDecimalPlaces); //by correlation

                            e.Item.Text = FormatHelper.FormatDouble(valToFormat, frmtStr);
                        }    
                    }
                }
            }

        }

        private void UpdateConstantLines()
        {
            // Old lines and strips are always cleared, so when there is no central spot the chart
            // shows none.
            ClearConstantLines();
            ClearDeviationStrips();

            StrategyOptimizerGraph graph = m_ViewModel.AnalysisGraph;
            // Lines and strips are drawn only when the central spot value is above zero.
            if (graph.CentralSpotLine.Value > 0)
            {
                ConstantLine oneSigmaLow = graph.OneSigmaLinePair.Left;
                ConstantLine oneSigmaHigh = graph.OneSigmaLinePair.Right;
                ConstantLine twoSigmaLow = graph.TwoSigmaLinePair.Left;
                ConstantLine twoSigmaHigh = graph.TwoSigmaLinePair.Right;
                ConstantLine threeSigmaLow = graph.ThreeSigmaLinePair.Left;
                ConstantLine threeSigmaHigh = graph.ThreeSigmaLinePair.Right;

                // The outer lines are added first: three sigma dashed, two sigma dotted, one sigma
                // solid, then the central spot dash-dot.
                AddConstantLine(threeSigmaLow, ConstantLineStyle.Dashed);
                AddConstantLine(threeSigmaHigh, ConstantLineStyle.Dashed);
                AddConstantLine(twoSigmaLow, ConstantLineStyle.Dotted);
                AddConstantLine(twoSigmaHigh, ConstantLineStyle.Dotted);
                AddConstantLine(oneSigmaLow, ConstantLineStyle.Solid);
                AddConstantLine(oneSigmaHigh, ConstantLineStyle.Solid);
                AddConstantLine(graph.CentralSpotLine, ConstantLineStyle.DashDot);
                
                // The strips cover the range between the lines without overlap: one band from one
                // sigma low to one sigma high, and two outer bands each for two and three sigma.
                // For example, with a central spot of 100 and sigma lines at 90/110, 80/120 and
                // 70/130, the strips are 90–110, 80–90, 110–120, 70–80 and 120–130.
                AddDeviationStrip(LanguageService.GetString(oneSigmaLow.TitleToken), oneSigmaLow.Value, oneSigmaHigh.Value, m_ViewModel.OneSigmaStripColor);
                AddDeviationStrip(LanguageService.GetString(twoSigmaLow.TitleToken), twoSigmaLow.Value, oneSigmaLow.Value, m_ViewModel.TwoSigmaStripColor);
                // Only the low-side band of each pair has a title, so each sigma level is named
                // once.
                AddDeviationStrip(string.Empty, oneSigmaHigh.Value, twoSigmaHigh.Value, m_ViewModel.TwoSigmaStripColor);
                AddDeviationStrip(LanguageService.GetString(threeSigmaLow.TitleToken), threeSigmaLow.Value, twoSigmaLow.Value, m_ViewModel.ThreeSigmaStripColor);
                AddDeviationStrip(string.Empty, twoSigmaHigh.Value, threeSigmaHigh.Value, m_ViewModel.ThreeSigmaStripColor);
            }
        }

        private void ClearConstantLines()
        {
            (analysisChart.Diagram as XYDiagram).ClearConstantLinesForXAxis();
        }

        /// <summary>
        /// Places the line at its value after it is formatted with the view model's DoubleFormat
        /// and turned back into a number. Its title comes from the line's language token.
        /// </summary>
        private void AddConstantLine(ConstantLine line, ConstantLineStyle style)
        {
            (analysisChart.Diagram as XYDiagram).AddConstantLineForXAxis(FormatHelper.FormatDoubleToNumber(line.Value, m_ViewModel.DoubleFormat), LanguageService.GetString(line.TitleToken), style, m_ViewModel.ConstantLineColor);
        }

        private void ClearDeviationStrips()
        {
            (analysisChart.Diagram as XYDiagram).ClearStripsForXAxis();
        }

        private void AddDeviationStrip(string title, double minValue, double maxValue, Color stripColor)
        {
            (analysisChart.Diagram as XYDiagram).AddStripForXAxis(title, minValue, maxValue, stripColor);
        }

        /// <summary>
        /// Applies the strike format to the X axis alone. SetupChartFormatting does the same and
        /// also formats the Y axis and sets the spacing.
        /// </summary>
        private void SetupChartStrikeFormatting()
        {
            (analysisChart.Diagram as XYDiagram).AxisX.SetupAxisFormating(m_ViewModel.StrikeFormat);
        }

        private void SetupChartResultsFormatting()
        {
            (analysisChart.Diagram as XYDiagram).AxisY.SetupAxisFormating(m_ViewModel.ResultsFormat);
        }

        private void UpdateChartData()
        {
			// With no graph, nothing is drawn and the chart keeps its previous content.
			if (m_ViewModel.AnalysisGraph == null)
			{
				return;
			}

            // The series are built before SetupChart, which looks for the chart's XYDiagram.
            SetupGraphSeries();
            SetupChartLabelsText();

            // Label visibility follows the same rule as tpageTable_VisibleChanged.
            var show = !tpageTable.Visible;
            ShowChartLabels(show);

            // SetupChart only acts the first time. SetupChartFormatting still runs on every
            // update, so format changes reach the axes.
            SetupChart();
            SetupChartFormatting();
            UpdateConstantLines();
            UpdateChartTitles();

		}

        private void ResetChartTitle()
        {
            analysisChart.Titles.Clear();
            // The title is the description of the selected radio item, so it follows the chosen
            // measure.
            analysisChart.SetupChartTitle(analysisRadioGroup.Properties.Items[analysisRadioGroup.SelectedIndex].Description);
        }

        private void SetupChartFormatting()
        {
            XYDiagram diagram = analysisChart.Diagram as XYDiagram;
            // X gets the strike format and Y the results format. The X spacing is then set from
            // the strike format and XAXIS_RANGE_THRESHOLD.
            if (diagram != null)
            {
                //applying label format to axes
                diagram.AxisX.SetupAxisFormating(m_ViewModel.StrikeFormat);
                diagram.AxisY.SetupAxisFormating(m_ViewModel.ResultsFormat);

                //fix below to have uniform distribution in x axis (first zoomed)
                diagram.AxisX.SetupUnderlyingAxisSpacing(m_ViewModel.StrikeFormat, XAXIS_RANGE_THRESHOLD);
            }
        }

        private void SetupGraphSeries()
        {
            // This method also runs from ResetChartStyle, which can happen while the view model is
            // not set.
            if(m_ViewModel == null)
            {
                return;
            }

            XYDiagram diagram = analysisChart.Diagram as XYDiagram;
            if(diagram != null)
            {
                // The zoom is reset before the series are replaced, so the new data is shown
                // unzoomed.
                diagram.ResetZoom();
            }

            analysisChart.Series.Clear();
            // Graphs 0 to 4 pair with the Date1, Date3, Date5, Date7 and Date9 colours, in the
            // same order SetupChartLabelsColor gives them to chartLabels.
            AddSeries(m_ViewModel.AnalysisGraph[0].Points, m_ViewModel.Date1Color);
            AddSeries(m_ViewModel.AnalysisGraph[1].Points, m_ViewModel.Date3Color);
            AddSeries(m_ViewModel.AnalysisGraph[2].Points, m_ViewModel.Date5Color);
            AddSeries(m_ViewModel.AnalysisGraph[3].Points, m_ViewModel.Date7Color);
            AddSeries(m_ViewModel.AnalysisGraph[4].Points, m_ViewModel.Date9Color);

            // The zero line on the Y axis is added again on every rebuild.
            AddZeroConstantLine();
        }

        private void AddZeroConstantLine()
        {
            ((XYDiagram) analysisChart.Diagram).AddConstantLineForYAxis(0, ConstantLineStyle.Solid, m_ViewModel.ZeroLineColor);
        }

        private void AddSeries(ChartSeriesPoint[] points, Color color)
        {
            // Each series plots the points' X and Y fields as a line in the given colour.
            analysisChart.Series.Add(EvtaTro.Tools.Common.UI.DevEx.Helpers.ChartHelper.GetLineViewSeries("X", "Y", points, color));
        }

        private void SetupStrategies()
        {
            SetupAvailableStrategies();
            SetupSelectedStrategies();
        }

        private void SetupSelectedStrategies()
        {
            SetupStrategiesListBox(lstStratSelected, m_ViewModel.SelectedStrategies,
                                   lstStratSelected_SelectedValueChanged);
        }

        private void SetupAvailableStrategies()
        {
            SetupStrategiesListBox(lstStratAvailable, m_ViewModel.AvailableStrategies,
                                   lstStratAvailable_SelectedValueChanged);
        }

        private void SetupRisks()
        {
            spnCboRisk.SetupSpinComboEditRisk(m_ViewModel.Risks, m_ViewModel.SelectedRisk, RiskComboEdit_EditValueChanged);
        }

        private void SetupPrices()
        {
            spnLookUpPrice.SetupSpinLookUpEditPrice(m_ViewModel.Prices, m_ViewModel.SelectedPrice,
                                                    PriceLookUpEdit_EditValueChanged, m_ViewModel.DoubleFormat);
        }

        private void SetupDate()
        {
            spnDtDate.DateTime = m_ViewModel.SelectedDate;
        }

        private void SetupLast()
        {
            txtLast.Text = FormatHelper.FormatDouble(m_ViewModel.Last, m_ViewModel.DoubleFormat);
        }

        private void SetupSymbols()
        {
            cboLongSymbols.SetupSymbols(m_ViewModel.Symbols, m_ViewModel.SelectedSymbol, cboLongSymbols_EditValueChanged);
        }

        private void SetupFormatting()
        {
            // Same display as SetupLast, run again so the last price picks up a new DoubleFormat.
            txtLast.Text = FormatHelper.FormatDouble(m_ViewModel.Last, m_ViewModel.DoubleFormat);
            spnLookUpPrice.DoubleFormat = m_ViewModel.DoubleFormat;
            spnCboRisk.DoubleFormat = m_ViewModel.RiskFormat;
            gridOptimizeTabAnalysis.SetupFormating(m_ViewModel.DoubleFormat);
            gridOptimizeTabOptimize.SetupFormating(m_ViewModel.DoubleFormat);
            gridAnalysis.SetupFormatingForUnderlying(m_ViewModel.DoubleFormat);

            XYDiagram diagram = analysisChart.Diagram as XYDiagram;
            if(diagram != null)
            {
                // This sets the X axis to DoubleFormat, while SetupChartFormatting sets it to
                // StrikeFormat, so whichever runs last decides the axis format.
                diagram.AxisX.SetupAxisFormating(m_ViewModel.DoubleFormat);
            }
        }
        private void SetupStrikeFormatting()
        {
            gridOptimizeTabAnalysis.SetupStrikeFormating(m_ViewModel.StrikeFormat);
            gridOptimizeTabOptimize.SetupStrikeFormating(m_ViewModel.StrikeFormat);
        }

        private void SetupResultsFormating()
        {
            gridAnalysis.SetupFormating(m_ViewModel.ResultsFormat);

            XYDiagram diagram = analysisChart.Diagram as XYDiagram;
            if(diagram != null)
            {
                diagram.AxisY.SetupAxisFormating(m_ViewModel.ResultsFormat);
            }
        }

        private static void SetupStrategiesListBox(ListBoxControl listBox, IList<StrategyData> strategies, EventHandler editValueChangedEventHandler)
        {
            // The handler is detached while rebinding, because changing DataSource and
            // SelectedIndex raises SelectedValueChanged.
            listBox.SelectedValueChanged -= editValueChangedEventHandler;
            // Clearing first makes the list rebind even when the same list object is assigned
            // again.
            listBox.DataSource = null;
            listBox.DataSource = strategies;
            // Each strategy's Value is displayed, and its Index is used as the list value.
            listBox.DisplayMember = "Value";
            listBox.ValueMember = "Index";
            // The list starts with no selection.
            listBox.SelectedIndex = -1;
            listBox.SelectedValueChanged += editValueChangedEventHandler;
            listBox.Refresh();
        }

        private void SubscribeToModelEvents()
        {
            m_ViewModel.PropertyChanged += m_ViewModel_PropertyChanged;
            m_ViewModel.ShowMessage += m_ViewModel_ShowMessage;
            m_ViewModel.ShowWorkingScreen += m_ViewModel_ShowWorkingScreen;
            m_ViewModel.HideWorkingScreen += m_ViewModel_HideWorkingScreen;
        }
        
        private void CreateViewModel()
        {
            // The view model gets the same trader, language and style services as the control.
            m_ViewModel = new StrategyOptimizerViewModel(EvtaTroTraderService, LanguageService, StyleService);
            // ShowContents runs before the view model's own Setup. OnViewModelCreated runs after
            // it, once the view model is ready.
            ShowContents();
            m_ViewModel.Setup();
            OnViewModelCreated(m_ViewModel);
        }

        #endregion Setups

        #region Control and Labels

        private void ShowChartLabels(bool show)
        {
            // Iterates all five slots of chartLabels, which SetupChartLabels fills after the view
            // model is created.
            foreach (LabelControl chartLabel in chartLabels)
            {
                chartLabel.Visible = show;
            }
        }

        private void SetupChartLabelsColor()
        {
            // These colours pair with the graph series in SetupGraphSeries.
            chartLabels[0].ForeColor = m_ViewModel.Date1Color;
            chartLabels[1].ForeColor = m_ViewModel.Date3Color;
            chartLabels[2].ForeColor = m_ViewModel.Date5Color;
            chartLabels[3].ForeColor = m_ViewModel.Date7Color;
            chartLabels[4].ForeColor = m_ViewModel.Date9Color;
        }

        private void SetupChartLabelsText()
        {
            for (var i = 0; i < chartLabels.Length; i++)
            {
                // Label i takes the name of graph i, so the label array and the first five graphs
                // stay in step.
                chartLabels[i].Text = m_ViewModel.AnalysisGraph[i].Name;
            }
        }

        private void SubscribeToControlsEvents()
        {
            // Control events are hooked only after the controls hold view model data.
            spnLookUpPrice.LookUpEdit.EditValueChanged += PriceLookUpEdit_EditValueChanged;

            spnCboRisk.ComboEdit.EditValueChanged += RiskComboEdit_EditValueChanged;
            spnCboRisk.ComboEdit.Validating += RiskComboEdit_Validating;
            spnCboRisk.ComboEdit.InvalidValue += RiskComboEdit_InvalidValue;

            spnDtDate.DateEdit.EditValueChanged += DateEdit_EditValueChanged;
            gridOptimizeTabAnalysis.FocusedRowChanged += gridAnalysis_FocusedRowChanged;
        }

        private void SetupChartLabels()
        {
            // chartLabel1 to chartLabel5 go into slots 0 to 4, matching graphs 0 to 4.
            chartLabels[0] = chartLabel1;
            chartLabels[1] = chartLabel2;
            chartLabels[2] = chartLabel3;
            chartLabels[3] = chartLabel4;
            chartLabels[4] = chartLabel5;

            SetupChartLabelsColor();
        }

        private void UpdateTableOptimizeDataSources()
        {
			// Both grids show the same optimize table. The analysis-tab grid's row handler is
			// detached while it rebinds, so the new binding's focus change is not sent to the view
			// model.
			gridOptimizeTabOptimize.DataSource = m_ViewModel.TableOptimize;
            gridOptimizeTabAnalysis.FocusedRowChanged -= gridAnalysis_FocusedRowChanged;
            gridOptimizeTabAnalysis.DataSource = m_ViewModel.TableOptimize;
            gridOptimizeTabAnalysis.FocusedRowChanged += gridAnalysis_FocusedRowChanged;
        }

        private void UpdateAnalysisType()
        {
            analysisRadioGroup.SelectedIndexChanged -= AnalysisRadioGroup_SelectedIndexChanged;
            // Turns the enum back into the radio index with the handler detached, so this does not
            // notify the view model again.
            analysisRadioGroup.SelectedIndex = Convert.ToInt32(m_ViewModel.SelectedAnalysisType);
            analysisRadioGroup.SelectedIndexChanged += AnalysisRadioGroup_SelectedIndexChanged;
        }

        #endregion Control and  Labels

        #region View Model Events

        private void OnViewModelPropertyChanged(string propertyName)
        {
            // Names not listed here are ignored.
            switch (propertyName)
            {
                case "GuideChecked":
                    ShowGuide(m_ViewModel.GuideChecked);
                    break;
                case "ClickedAvailableStrategy":
                // A click in either strategy list clears the other list and refreshes the guide,
                // which shows the strategy the view model now chooses.
                case "ClickedSelectedStrategy":
                    ClearListSelection(propertyName);
                    ShowGuide(m_ViewModel.GuideChecked);
                    break;
                case "ExecuteEnabled":
                    SetExecuteEnabled();
                    break;
                case "AvailableStrategies":
                    SetupAvailableStrategies();
                    break;
                case "SelectedStrategies":
                    SetupSelectedStrategies();
                    break;
                case "TableOptimize":
                    UpdateTableOptimizeDataSources();
                    break;
                case "AnalysisGraph":
                    UpdateChartData();
                    break;
                case "TableAnalysis":
                    gridAnalysis.DataSource = m_ViewModel.TableAnalysis;
                    break;
                case "CurrentTab":
                    // GetTabPage returns null when no page carries the tab.
                    tabControl.SelectedTabPage = GetTabPage(m_ViewModel.CurrentTab);
                    break;
                case "SelectedAnalysisType":
                    UpdateAnalysisType();
                    break;
                case "Prices":
                    SetupPrices();
                    break;
                case "DoubleFormat":
                    SetupFormatting();
                    break;
                case "StrikeFormat":
                    SetupStrikeFormatting();
                    break;
                case "ResultsFormat":
                    SetupResultsFormating();
                    break;
                case "SelectedAnalysisRowIndex":
                    gridOptimizeTabAnalysis.FocusedRowIndex = m_ViewModel.SelectedAnalysisRowIndex;
                    break;
                case "SelectedDate":
                    spnDtDate.DateTime = m_ViewModel.SelectedDate;
                    break;
                case "Last":
                    txtLast.Text = FormatHelper.FormatDouble(m_ViewModel.Last, m_ViewModel.DoubleFormat);
                    break;
                case "Risks":
                    SetupRisks();
                    break;
            }
        }

        #endregion View Model Events

        #region On After/Before Load

        private void OnAfterCreateViewModel()
        {
            // Setup may run off the UI thread, so the control work is marshalled; Invoke waits
            // until it finishes.
            if (InvokeRequired)
            {
                Invoke(new MethodInvoker(OnAfterCreateViewModelCore));
            }
            else
            {
                OnAfterCreateViewModelCore();
            }
        }

        private void OnAfterCreateViewModelCore()
        {
            // Symbols, last price, date, prices, risks and strategies are filled first, then
            // chartLabels, the formats and the Execute state. chartLabels must be filled here
            // before any UpdateChartData call uses it.
            SetupSymbols();
            SetupLast();
            SetupDate();
            SetupPrices();
            SetupRisks();
            SetupStrategies();
            SetupChartLabels();
            SetupFormatting();
            SetupStrikeFormatting();
            SetExecuteEnabled();
        }

        private void OnBeforeCreateViewModel()
        {
            if (InvokeRequired)
            {
                Invoke(new MethodInvoker(OnBeforeCreateViewModelCore));
            }
            else
            {
                OnBeforeCreateViewModelCore();
            }
        }

        private void OnBeforeCreateViewModelCore()
        {
            // Runs before the view model exists, so each step here uses only language strings and
            // blank data.
            SetupTabs();
            SetupAnalysisRadiogroup();
            SetupComboboxes();
            SetupLabelsAndCaptionsFromStrings();
            SetupGrids();
        }

        private void SetupComboboxes()
        {
            // Blank data gives each editor a value before real data arrives from the view model.
            cboLongSymbols.SetupSymbols(m_blankSymbol, m_blankSymbol[0], cboLongSymbols_EditValueChanged);

            spnLookUpPrice.LookUpEdit.Properties.DataSource = m_blankDataString;
            spnLookUpPrice.LookUpEdit.EditValue = 0;

            spnCboRisk.Items.PopulateComboEditItems(m_blankDataString);
            // Selects index 0 and then clears the text, leaving the risk editor empty.
            spnCboRisk.ComboEdit.SelectedIndex = 0;
            spnCboRisk.ComboEdit.EditValue = String.Empty;
        }

        private void UpdateAnalysisRadioGroupDescription()
        {
            // Runs only when the group holds the eight items from SetupAnalysisRadiogroup;
            // otherwise the captions are left as they are.
            if (analysisRadioGroup.Properties.Items.Count == 8)
            {
                analysisRadioGroup.Properties.Items[0].Description = LanguageService.GetString("col.delta");
                analysisRadioGroup.Properties.Items[1].Description = LanguageService.GetString("col.gamma");
                analysisRadioGroup.Properties.Items[2].Description = LanguageService.GetString("label.usd.theta.titlecase");
                analysisRadioGroup.Properties.Items[3].Description = LanguageService.GetString("label.usd.vega.titlecase"); 
                analysisRadioGroup.Properties.Items[4].Description = LanguageService.GetString("label.usd.premium.titlecase");
                analysisRadioGroup.Properties.Items[5].Description = LanguageService.GetString("label.usd.intrinsic.titlecase");
                analysisRadioGroup.Properties.Items[6].Description = LanguageService.GetString("label.usd.profit.loss.titlecase");
                analysisRadioGroup.Properties.Items[7].Description = LanguageService.GetString("label.percent.ror.abbr.titlecase");
            }
        } 

        private void UpdateTabsCaption()
        {
            tabPageAnalysis.Text = LanguageService.GetString("label.analysis.titlecase");
            tabPageOptimize.Text = LanguageService.GetString("action.optimize.titlecase");
            tpageGraph.Text = LanguageService.GetString("label.graph.titlecase");
            tpageTable.Text = LanguageService.GetString("label.table.titlecase");
        }

        private void UpdateAnalysisGrid()
        {
            if (m_ViewModel != null && m_ViewModel.TableAnalysis != null && gridAnalysis != null)
            {
                // Tenors are updated in the view model before the grid reads its column captions
                // from the table.
                m_ViewModel.UpdateTableTenors();
                gridAnalysis.UpdateColumnCaptions(m_ViewModel.TableAnalysis);
            }
        }

        private void UpdateChartLabelsText()
        {
            // The view model recomputes the names first. The labels are set only when there is a
            // graph to take them from.
            m_ViewModel.UpdateChartLabelsText();
            if (m_ViewModel.AnalysisGraph != null)
            {
                SetupChartLabelsText();
            }
        }

        private void UpdateChartTitles()
        {
            // The X axis is titled with the localized underlying price; the Y axis has no title.
            analysisChart.UpdateChartTitle(analysisRadioGroup.Properties.Items[analysisRadioGroup.SelectedIndex].Description);
            (analysisChart.Diagram as XYDiagram).SetupAxesTitles(LanguageService.GetString("label.underlying.price.titlecase"), string.Empty);
        }

        private void UpdateStrategiesListBoxes()
        {
            if(m_ViewModel != null)
            {
                // The list data is rebuilt in the view model, then each list that is not null is
                // rebound.
                m_ViewModel.UpdateStrategiesListData();

                if (m_ViewModel.SelectedStrategies != null)
                {
                    SetupSelectedStrategies();
                }

                if (m_ViewModel.AvailableStrategies != null)
                {
                    SetupAvailableStrategies();
                }
            }
        }

        protected override void UpdateOnCultureChange()
        {
            // After the base update, every culture-dependent text is refreshed. UpdateChartData
            // comes last, and the chart is refreshed so its labels redraw in the new culture.
            base.UpdateOnCultureChange();

            SetupLabelsAndCaptionsFromStrings();

            SetupLast();
            SetupPrices();
            SetupRisks();
            UpdateStrategiesListBoxes();
            UpdateTabsCaption();
            UpdateAnalysisRadioGroupDescription();
            UpdateAnalysisGrid();
            UpdateChartLabelsText();
            UpdateChartData();

            analysisChart.Refresh();
        }

        #endregion On After/Before Load

        #region Dispose pattern

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            // The container is disposed only on explicit disposal; the base class handles the
            // rest.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            DevExpress.XtraCharts.SideBySideBarSeriesLabel sideBySideBarSeriesLabel1 = new DevExpress.XtraCharts.SideBySideBarSeriesLabel();
            this.grpSymbols = new DevExpress.XtraEditors.GroupControl();
            this.txtLast = new DevExpress.XtraEditors.TextEdit();
            this.lblLast = new DevExpress.XtraEditors.LabelControl();
            this.cboLongSymbols = new DevExpress.XtraEditors.LookUpEdit();
            this.lblSymbol = new DevExpress.XtraEditors.LabelControl();
            this.btnOK = new DevExpress.XtraEditors.SimpleButton();
            this.btnCancel = new DevExpress.XtraEditors.SimpleButton();
            this.tabControl = new DevExpress.XtraTab.XtraTabControl();
            this.tabPageOptimize = new DevExpress.XtraTab.XtraTabPage();
            this.grpResults = new DevExpress.XtraEditors.GroupControl();
            this.gridOptimizeTabOptimize = new EvtaTro.Tools.StrategyOptimizer.UI.DevEx.Controls.StrategyOptimizerGrid();
            this.grpStrategies = new DevExpress.XtraEditors.GroupControl();
            this.lstStratSelected = new DevExpress.XtraEditors.ListBoxControl();
            this.lblSelected = new DevExpress.XtraEditors.LabelControl();
            this.btnRemove = new DevExpress.XtraEditors.SimpleButton();
            this.btnAdd = new DevExpress.XtraEditors.SimpleButton();
            this.lstStratAvailable = new DevExpress.XtraEditors.ListBoxControl();
            this.chkGuide = new DevExpress.XtraEditors.CheckEdit();
            this.lblAvailable = new DevExpress.XtraEditors.LabelControl();
            this.grpRisk = new DevExpress.XtraEditors.GroupControl();
            this.spnCboRisk = new EvtaTro.Tools.Common.UI.DevEx.Controls.SpinComboEditControl();
            this.lblUSD = new DevExpress.XtraEditors.LabelControl();
            this.grpTarget = new DevExpress.XtraEditors.GroupControl();
            this.spnDtDate = new EvtaTro.Tools.Common.UI.DevEx.Controls.SpinDateEditControl();
            this.spnLookUpPrice = new EvtaTro.Tools.Common.UI.DevEx.Controls.SpinLookUpEditControl();
            this.lblDate = new DevExpress.XtraEditors.LabelControl();
            this.lblPrice = new DevExpress.XtraEditors.LabelControl();
            this.tabPageAnalysis = new DevExpress.XtraTab.XtraTabPage();
            this.gridOptimizeTabAnalysis = new EvtaTro.Tools.StrategyOptimizer.UI.DevEx.Controls.StrategyOptimizerGrid();
            this.chartLabel4 = new DevExpress.XtraEditors.LabelControl();
            this.chartLabel3 = new DevExpress.XtraEditors.LabelControl();
            this.chartLabel2 = new DevExpress.XtraEditors.LabelControl();
            this.chartLabel5 = new DevExpress.XtraEditors.LabelControl();
            this.chartLabel1 = new DevExpress.XtraEditors.LabelControl();
            this.analysisRadioGroup = new DevExpress.XtraEditors.RadioGroup();
            this.analysisTab = new DevExpress.XtraTab.XtraTabControl();
            this.tpageGraph = new DevExpress.XtraTab.XtraTabPage();
            this.analysisChart = new DevExpress.XtraCharts.ChartControl();
            this.tpageTable = new DevExpress.XtraTab.XtraTabPage();
            this.gridAnalysis = new EvtaTro.Tools.StrategyOptimizer.UI.DevEx.Controls.AnalysisGrid();
            this.btnGetLivePrices = new DevExpress.XtraEditors.SimpleButton();
            this.btnExecute = new DevExpress.XtraEditors.SimpleButton();
            this.waitingControl1 = new EvtaTro.Tools.Common.UI.DevEx.Controls.WaitingControl();
            ((System.ComponentModel.ISupportInitialize)(this.grpSymbols)).BeginInit();
            this.grpSymbols.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtLast.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboLongSymbols.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).BeginInit();
            this.tabControl.SuspendLayout();
            this.tabPageOptimize.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpResults)).BeginInit();
            this.grpResults.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpStrategies)).BeginInit();
            this.grpStrategies.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.lstStratSelected)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.lstStratAvailable)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkGuide.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpRisk)).BeginInit();
            this.grpRisk.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpTarget)).BeginInit();
            this.grpTarget.SuspendLayout();
            this.tabPageAnalysis.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.analysisRadioGroup.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.analysisTab)).BeginInit();
            this.analysisTab.SuspendLayout();
            this.tpageGraph.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.analysisChart)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(sideBySideBarSeriesLabel1)).BeginInit();
            this.tpageTable.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpSymbols
            // 
            this.grpSymbols.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.grpSymbols.Appearance.Options.UseBackColor = true;
            this.grpSymbols.AppearanceCaption.BackColor = System.Drawing.Color.Transparent;
            this.grpSymbols.AppearanceCaption.Options.UseBackColor = true;
            this.grpSymbols.Controls.Add(this.txtLast);
            this.grpSymbols.Controls.Add(this.lblLast);
            this.grpSymbols.Controls.Add(this.cboLongSymbols);
            this.grpSymbols.Controls.Add(this.lblSymbol);
            this.grpSymbols.Location = new System.Drawing.Point(3, 3);
            this.grpSymbols.Name = "grpSymbols";
            this.grpSymbols.ShowCaption = false;
            this.grpSymbols.Size = new System.Drawing.Size(309, 42);
            this.grpSymbols.TabIndex = 0;
            // 
            // txtLast
            // 
            this.txtLast.Location = new System.Drawing.Point(229, 8);
            this.txtLast.Name = "txtLast";
            this.txtLast.Properties.Appearance.BackColor = System.Drawing.Color.White;
            this.txtLast.Properties.Appearance.Options.UseBackColor = true;
            this.txtLast.Properties.ReadOnly = true;
            this.txtLast.Size = new System.Drawing.Size(75, 20);
            this.txtLast.TabIndex = 6;
            // 
            // lblLast
            // 
            this.lblLast.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblLast.Appearance.Options.UseBackColor = true;
            this.lblLast.Appearance.Options.UseTextOptions = true;
            this.lblLast.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblLast.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.lblLast.Location = new System.Drawing.Point(186, 8);
            this.lblLast.Name = "lblLast";
            this.lblLast.Size = new System.Drawing.Size(37, 20);
            this.lblLast.TabIndex = 5;
            this.lblLast.Text = "lblLast";
            // 
            // cboLongSymbols
            // 
            this.cboLongSymbols.Location = new System.Drawing.Point(70, 8);
            this.cboLongSymbols.Name = "cboLongSymbols";
            this.cboLongSymbols.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboLongSymbols.Size = new System.Drawing.Size(110, 20);
            this.cboLongSymbols.TabIndex = 4;
            this.cboLongSymbols.EditValueChanged += new System.EventHandler(this.cboLongSymbols_EditValueChanged);
            // 
            // lblSymbol
            // 
            this.lblSymbol.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblSymbol.Appearance.Options.UseBackColor = true;
            this.lblSymbol.Appearance.Options.UseTextOptions = true;
            this.lblSymbol.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblSymbol.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.lblSymbol.Location = new System.Drawing.Point(7, 8);
            this.lblSymbol.Name = "lblSymbol";
            this.lblSymbol.Size = new System.Drawing.Size(57, 20);
            this.lblSymbol.TabIndex = 3;
            this.lblSymbol.Text = "lblSymbol";
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(318, 8);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "btnOK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(399, 8);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "btnCancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // tabControl
            // 
            this.tabControl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControl.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.tabControl.Location = new System.Drawing.Point(2, 51);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedTabPage = this.tabPageOptimize;
            this.tabControl.Size = new System.Drawing.Size(1051, 505);
            this.tabControl.TabIndex = 3;
            this.tabControl.TabPages.AddRange(new DevExpress.XtraTab.XtraTabPage[] {
            this.tabPageOptimize,
            this.tabPageAnalysis});
            this.tabControl.SelectedPageChanging += new DevExpress.XtraTab.TabPageChangingEventHandler(this.tabControl_SelectedPageChanging);
            this.tabControl.SelectedPageChanged += new DevExpress.XtraTab.TabPageChangedEventHandler(this.tabControl_SelectedPageChanged);
            // 
            // tabPageOptimize
            // 
            this.tabPageOptimize.Controls.Add(this.grpResults);
            this.tabPageOptimize.Controls.Add(this.grpStrategies);
            this.tabPageOptimize.Controls.Add(this.grpRisk);
            this.tabPageOptimize.Controls.Add(this.grpTarget);
            this.tabPageOptimize.Name = "tabPageOptimize";
            this.tabPageOptimize.Size = new System.Drawing.Size(1044, 476);
            this.tabPageOptimize.Text = "tabPageOptimize";
            // 
            // grpResults
            // 
            this.grpResults.Controls.Add(this.gridOptimizeTabOptimize);
            this.grpResults.Location = new System.Drawing.Point(4, 172);
            this.grpResults.Name = "grpResults";
            this.grpResults.Size = new System.Drawing.Size(1021, 291);
            this.grpResults.TabIndex = 3;
            this.grpResults.Text = "grpResults";
            // 
            // gridOptimizeTabOptimize
            // 
            this.gridOptimizeTabOptimize.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridOptimizeTabOptimize.FocusedRowIndex = -2147483648;
            this.gridOptimizeTabOptimize.Location = new System.Drawing.Point(2, 22);
            this.gridOptimizeTabOptimize.Name = "gridOptimizeTabOptimize";
            this.gridOptimizeTabOptimize.Size = new System.Drawing.Size(852, 267);
            this.gridOptimizeTabOptimize.TabIndex = 0;
            // 
            // grpStrategies
            // 
            this.grpStrategies.AppearanceCaption.BackColor = System.Drawing.Color.Transparent;
            this.grpStrategies.AppearanceCaption.Options.UseBackColor = true;
            this.grpStrategies.Controls.Add(this.lstStratSelected);
            this.grpStrategies.Controls.Add(this.lblSelected);
            this.grpStrategies.Controls.Add(this.btnRemove);
            this.grpStrategies.Controls.Add(this.btnAdd);
            this.grpStrategies.Controls.Add(this.lstStratAvailable);
            this.grpStrategies.Controls.Add(this.chkGuide);
            this.grpStrategies.Controls.Add(this.lblAvailable);
            this.grpStrategies.Location = new System.Drawing.Point(196, 12);
            this.grpStrategies.Name = "grpStrategies";
            this.grpStrategies.Size = new System.Drawing.Size(829, 153);
            this.grpStrategies.TabIndex = 2;
            this.grpStrategies.Text = "grpStrategies";
            // 
            // lstStratSelected
            // 
            this.lstStratSelected.Location = new System.Drawing.Point(332, 43);
            this.lstStratSelected.Name = "lstStratSelected";
            this.lstStratSelected.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lstStratSelected.Size = new System.Drawing.Size(206, 104);
            this.lstStratSelected.TabIndex = 6;
            this.lstStratSelected.SelectedValueChanged += new System.EventHandler(this.lstStratSelected_SelectedValueChanged);
            // 
            // lblSelected
            // 
            this.lblSelected.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblSelected.Appearance.Options.UseBackColor = true;
            this.lblSelected.Appearance.Options.UseTextOptions = true;
            this.lblSelected.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near;
            this.lblSelected.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.lblSelected.Location = new System.Drawing.Point(332, 21);
            this.lblSelected.Name = "lblSelected";
            this.lblSelected.Size = new System.Drawing.Size(206, 20);
            this.lblSelected.TabIndex = 5;
            this.lblSelected.Text = "Selected";
            // 
            // btnRemove
            // 
            this.btnRemove.Location = new System.Drawing.Point(236, 94);
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.Size = new System.Drawing.Size(75, 23);
            this.btnRemove.TabIndex = 4;
            this.btnRemove.Text = "btnRemove";
            this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            // 
            // btnAdd
            // 
            this.btnAdd.Location = new System.Drawing.Point(236, 64);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(75, 23);
            this.btnAdd.TabIndex = 3;
            this.btnAdd.Text = "btnAdd";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // lstStratAvailable
            // 
            this.lstStratAvailable.HotTrackItems = true;
            this.lstStratAvailable.Location = new System.Drawing.Point(7, 43);
            this.lstStratAvailable.Name = "lstStratAvailable";
            this.lstStratAvailable.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lstStratAvailable.Size = new System.Drawing.Size(206, 104);
            this.lstStratAvailable.TabIndex = 2;
            this.lstStratAvailable.SelectedValueChanged += new System.EventHandler(this.lstStratAvailable_SelectedValueChanged);
            // 
            // chkGuide
            // 
            this.chkGuide.Location = new System.Drawing.Point(153, 22);
            this.chkGuide.Name = "chkGuide";
            this.chkGuide.Properties.Appearance.Options.UseTextOptions = true;
            this.chkGuide.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near;
            this.chkGuide.Properties.AppearanceDisabled.BackColor = System.Drawing.Color.Transparent;
            this.chkGuide.Properties.AppearanceDisabled.Options.UseBackColor = true;
            this.chkGuide.Properties.AutoWidth = true;
            this.chkGuide.Properties.Caption = "chkGuide";
            this.chkGuide.Size = new System.Drawing.Size(66, 19);
            this.chkGuide.TabIndex = 1;
            this.chkGuide.CheckedChanged += new System.EventHandler(this.chkGuide_CheckedChanged);
            // 
            // lblAvailable
            // 
            this.lblAvailable.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblAvailable.Appearance.Options.UseBackColor = true;
            this.lblAvailable.Appearance.Options.UseTextOptions = true;
            this.lblAvailable.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near;
            this.lblAvailable.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.lblAvailable.Location = new System.Drawing.Point(7, 21);
            this.lblAvailable.Name = "lblAvailable";
            this.lblAvailable.Size = new System.Drawing.Size(140, 20);
            this.lblAvailable.TabIndex = 0;
            this.lblAvailable.Text = "Available";
            // 
            // grpRisk
            // 
            this.grpRisk.Controls.Add(this.spnCboRisk);
            this.grpRisk.Controls.Add(this.lblUSD);
            this.grpRisk.Location = new System.Drawing.Point(6, 106);
            this.grpRisk.Name = "grpRisk";
            this.grpRisk.Size = new System.Drawing.Size(184, 59);
            this.grpRisk.TabIndex = 1;
            this.grpRisk.Text = "grpRisk";
            // 
            // spnCboRisk
            // 
            this.spnCboRisk.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.spnCboRisk.Appearance.Options.UseBackColor = true;
            this.spnCboRisk.Location = new System.Drawing.Point(46, 28);
            this.spnCboRisk.Name = "spnCboRisk";
            this.spnCboRisk.SelectedEditValue = null;
            this.spnCboRisk.Size = new System.Drawing.Size(128, 25);
            this.spnCboRisk.TabIndex = 1;
            // 
            // lblUSD
            // 
            this.lblUSD.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblUSD.Appearance.Options.UseBackColor = true;
            this.lblUSD.Appearance.Options.UseTextOptions = true;
            this.lblUSD.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblUSD.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.lblUSD.Location = new System.Drawing.Point(5, 33);
            this.lblUSD.Name = "lblUSD";
            this.lblUSD.Size = new System.Drawing.Size(39, 20);
            this.lblUSD.TabIndex = 0;
            this.lblUSD.Text = "lblUSD";
            // 
            // grpTarget
            // 
            this.grpTarget.Controls.Add(this.spnDtDate);
            this.grpTarget.Controls.Add(this.spnLookUpPrice);
            this.grpTarget.Controls.Add(this.lblDate);
            this.grpTarget.Controls.Add(this.lblPrice);
            this.grpTarget.Location = new System.Drawing.Point(6, 12);
            this.grpTarget.Name = "grpTarget";
            this.grpTarget.Size = new System.Drawing.Size(184, 87);
            this.grpTarget.TabIndex = 0;
            this.grpTarget.Text = "grpTarget";
            // 
            // spnDtDate
            // 
            this.spnDtDate.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.spnDtDate.Appearance.Options.UseBackColor = true;
            this.spnDtDate.Location = new System.Drawing.Point(46, 55);
            this.spnDtDate.Name = "spnDtDate";
            this.spnDtDate.Size = new System.Drawing.Size(128, 25);
            this.spnDtDate.TabIndex = 5;
            // 
            // spnLookUpPrice
            // 
            this.spnLookUpPrice.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.spnLookUpPrice.Appearance.Options.UseBackColor = true;
            this.spnLookUpPrice.Location = new System.Drawing.Point(46, 24);
            this.spnLookUpPrice.Name = "spnLookUpPrice";
            this.spnLookUpPrice.SelectedEditValue = null;
            this.spnLookUpPrice.Size = new System.Drawing.Size(128, 25);
            this.spnLookUpPrice.TabIndex = 4;
            // 
            // lblDate
            // 
            this.lblDate.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblDate.Appearance.Options.UseBackColor = true;
            this.lblDate.Appearance.Options.UseTextOptions = true;
            this.lblDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.lblDate.Location = new System.Drawing.Point(5, 60);
            this.lblDate.Name = "lblDate";
            this.lblDate.Size = new System.Drawing.Size(39, 20);
            this.lblDate.TabIndex = 1;
            this.lblDate.Text = "lblDate";
            // 
            // lblPrice
            // 
            this.lblPrice.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblPrice.Appearance.Options.UseBackColor = true;
            this.lblPrice.Appearance.Options.UseTextOptions = true;
            this.lblPrice.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblPrice.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.lblPrice.Location = new System.Drawing.Point(5, 25);
            this.lblPrice.Name = "lblPrice";
            this.lblPrice.Size = new System.Drawing.Size(39, 20);
            this.lblPrice.TabIndex = 0;
            this.lblPrice.Text = "lblPrice";
            // 
            // tabPageAnalysis
            // 
            this.tabPageAnalysis.Controls.Add(this.gridOptimizeTabAnalysis);
            this.tabPageAnalysis.Controls.Add(this.chartLabel4);
            this.tabPageAnalysis.Controls.Add(this.chartLabel3);
            this.tabPageAnalysis.Controls.Add(this.chartLabel2);
            this.tabPageAnalysis.Controls.Add(this.chartLabel5);
            this.tabPageAnalysis.Controls.Add(this.chartLabel1);
            this.tabPageAnalysis.Controls.Add(this.analysisRadioGroup);
            this.tabPageAnalysis.Controls.Add(this.analysisTab);
            this.tabPageAnalysis.Name = "tabPageAnalysis";
            this.tabPageAnalysis.Size = new System.Drawing.Size(1044, 476);
            this.tabPageAnalysis.Text = "tabPageAnalysis";
            // 
            // gridOptimizeTabAnalysis
            // 
            this.gridOptimizeTabAnalysis.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gridOptimizeTabAnalysis.FocusedRowIndex = -2147483648;
            this.gridOptimizeTabAnalysis.Location = new System.Drawing.Point(4, 4);
            this.gridOptimizeTabAnalysis.Name = "gridOptimizeTabAnalysis";
            this.gridOptimizeTabAnalysis.Size = new System.Drawing.Size(1032, 98);
            this.gridOptimizeTabAnalysis.TabIndex = 9;
            // 
            // chartLabel4
            // 
            this.chartLabel4.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.chartLabel4.Appearance.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(64)))), ((int)(((byte)(64)))), ((int)(((byte)(64)))));
            this.chartLabel4.Appearance.Options.UseBackColor = true;
            this.chartLabel4.Appearance.Options.UseForeColor = true;
            this.chartLabel4.Appearance.Options.UseTextOptions = true;
            this.chartLabel4.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.chartLabel4.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.chartLabel4.Location = new System.Drawing.Point(4, 369);
            this.chartLabel4.Name = "chartLabel4";
            this.chartLabel4.Size = new System.Drawing.Size(110, 20);
            this.chartLabel4.TabIndex = 8;
            this.chartLabel4.Text = "09-feb-09";
            // 
            // chartLabel3
            // 
            this.chartLabel3.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.chartLabel3.Appearance.ForeColor = System.Drawing.Color.Fuchsia;
            this.chartLabel3.Appearance.Options.UseBackColor = true;
            this.chartLabel3.Appearance.Options.UseForeColor = true;
            this.chartLabel3.Appearance.Options.UseTextOptions = true;
            this.chartLabel3.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.chartLabel3.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.chartLabel3.Location = new System.Drawing.Point(4, 343);
            this.chartLabel3.Name = "chartLabel3";
            this.chartLabel3.Size = new System.Drawing.Size(110, 20);
            this.chartLabel3.TabIndex = 7;
            this.chartLabel3.Text = "05-feb-09";
            // 
            // chartLabel2
            // 
            this.chartLabel2.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.chartLabel2.Appearance.ForeColor = System.Drawing.Color.Blue;
            this.chartLabel2.Appearance.Options.UseBackColor = true;
            this.chartLabel2.Appearance.Options.UseForeColor = true;
            this.chartLabel2.Appearance.Options.UseTextOptions = true;
            this.chartLabel2.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.chartLabel2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.chartLabel2.Location = new System.Drawing.Point(4, 317);
            this.chartLabel2.Name = "chartLabel2";
            this.chartLabel2.Size = new System.Drawing.Size(110, 20);
            this.chartLabel2.TabIndex = 6;
            this.chartLabel2.Text = "01-feb-09";
            // 
            // chartLabel5
            // 
            this.chartLabel5.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.chartLabel5.Appearance.ForeColor = System.Drawing.Color.Green;
            this.chartLabel5.Appearance.Options.UseBackColor = true;
            this.chartLabel5.Appearance.Options.UseForeColor = true;
            this.chartLabel5.Appearance.Options.UseTextOptions = true;
            this.chartLabel5.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.chartLabel5.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.chartLabel5.Location = new System.Drawing.Point(4, 395);
            this.chartLabel5.Name = "chartLabel5";
            this.chartLabel5.Size = new System.Drawing.Size(110, 20);
            this.chartLabel5.TabIndex = 5;
            this.chartLabel5.Text = "16-feb-09";
            // 
            // chartLabel1
            // 
            this.chartLabel1.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.chartLabel1.Appearance.ForeColor = System.Drawing.Color.Red;
            this.chartLabel1.Appearance.Options.UseBackColor = true;
            this.chartLabel1.Appearance.Options.UseForeColor = true;
            this.chartLabel1.Appearance.Options.UseTextOptions = true;
            this.chartLabel1.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.chartLabel1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.chartLabel1.Location = new System.Drawing.Point(4, 291);
            this.chartLabel1.Name = "chartLabel1";
            this.chartLabel1.Size = new System.Drawing.Size(110, 20);
            this.chartLabel1.TabIndex = 4;
            this.chartLabel1.Text = "27-jan-09";
            // 
            // analysisRadioGroup
            // 
            this.analysisRadioGroup.Location = new System.Drawing.Point(4, 107);
            this.analysisRadioGroup.Name = "analysisRadioGroup";
            this.analysisRadioGroup.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.analysisRadioGroup.Properties.Appearance.Options.UseBackColor = true;
            this.analysisRadioGroup.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.analysisRadioGroup.Size = new System.Drawing.Size(110, 178);
            this.analysisRadioGroup.TabIndex = 3;
            // 
            // analysisTab
            // 
            this.analysisTab.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.analysisTab.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.analysisTab.Appearance.Options.UseBackColor = true;
            this.analysisTab.AppearancePage.Header.BackColor = System.Drawing.Color.Transparent;
            this.analysisTab.AppearancePage.Header.Options.UseBackColor = true;
            this.analysisTab.AppearancePage.PageClient.BackColor = System.Drawing.Color.Transparent;
            this.analysisTab.AppearancePage.PageClient.Options.UseBackColor = true;
            this.analysisTab.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.analysisTab.Location = new System.Drawing.Point(120, 108);
            this.analysisTab.Name = "analysisTab";
            this.analysisTab.SelectedTabPage = this.tpageGraph;
            this.analysisTab.Size = new System.Drawing.Size(921, 354);
            this.analysisTab.TabIndex = 2;
            this.analysisTab.TabPages.AddRange(new DevExpress.XtraTab.XtraTabPage[] {
            this.tpageGraph,
            this.tpageTable});
            // 
            // tpageGraph
            // 
            this.tpageGraph.Controls.Add(this.analysisChart);
            this.tpageGraph.Name = "tpageGraph";
            this.tpageGraph.Size = new System.Drawing.Size(914, 325);
            this.tpageGraph.Text = "tpageGraph";
            // 
            // analysisChart
            // 
            this.analysisChart.Dock = System.Windows.Forms.DockStyle.Fill;
            this.analysisChart.Location = new System.Drawing.Point(0, 0);
            this.analysisChart.Name = "analysisChart";
            this.analysisChart.SeriesSerializable = new DevExpress.XtraCharts.Series[0];
            // 
            // 
            // 
            sideBySideBarSeriesLabel1.LineVisible = true;
            this.analysisChart.SeriesTemplate.Label = sideBySideBarSeriesLabel1;
            this.analysisChart.Size = new System.Drawing.Size(914, 325);
            this.analysisChart.TabIndex = 0;
            // 
            // tpageTable
            // 
            this.tpageTable.Controls.Add(this.gridAnalysis);
            this.tpageTable.Name = "tpageTable";
            this.tpageTable.Size = new System.Drawing.Size(914, 325);
            this.tpageTable.Text = "tpageTable";
            this.tpageTable.VisibleChanged += new System.EventHandler(this.tpageTable_VisibleChanged);
            // 
            // gridAnalysis
            // 
            this.gridAnalysis.Location = new System.Drawing.Point(0, 0);
            this.gridAnalysis.Name = "gridAnalysis";
            this.gridAnalysis.Size = new System.Drawing.Size(914, 325);
            this.gridAnalysis.TabIndex = 0;
            // 
            // btnGetLivePrices
            // 
            this.btnGetLivePrices.Location = new System.Drawing.Point(537, 8);
            this.btnGetLivePrices.Name = "btnGetLivePrices";
            this.btnGetLivePrices.Size = new System.Drawing.Size(111, 23);
            this.btnGetLivePrices.TabIndex = 5;
            this.btnGetLivePrices.Text = "btnGetLivePrices";
            this.btnGetLivePrices.Click += new System.EventHandler(this.btnGetLivePrices_Click);
            // 
            // btnExecute
            // 
            this.btnExecute.Location = new System.Drawing.Point(654, 8);
            this.btnExecute.Name = "btnExecute";
            this.btnExecute.Size = new System.Drawing.Size(111, 23);
            this.btnExecute.TabIndex = 4;
            this.btnExecute.Text = "btnExecute";
            this.btnExecute.Click += new System.EventHandler(this.btnExecute_Click);
            // 
            // waitingControl1
            // 
            this.waitingControl1.Location = new System.Drawing.Point(770, 12);
            this.waitingControl1.Name = "waitingControl1";
            this.waitingControl1.OwningForm = "StrategyOptimizer";
            this.waitingControl1.refreshRate = 300;
            this.waitingControl1.Size = new System.Drawing.Size(16, 16);
            this.waitingControl1.TabIndex = 17;
            this.waitingControl1.BackgroundImage = null;
            this.waitingControl1.Visible = false;
            // 
            // StrategyOptimizerUserControl
            // 
            this.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnGetLivePrices);
            this.Controls.Add(this.btnExecute);
            this.Controls.Add(this.waitingControl1);
            this.Controls.Add(this.tabControl);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.grpSymbols);
            this.Name = "StrategyOptimizerUserControl";
            this.Size = new System.Drawing.Size(1055, 560);
            this.Load += new System.EventHandler(this.StrategyOptimizerUserControl_Load);
            ((System.ComponentModel.ISupportInitialize)(this.grpSymbols)).EndInit();
            this.grpSymbols.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.txtLast.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboLongSymbols.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).EndInit();
            this.tabControl.ResumeLayout(false);
            this.tabPageOptimize.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grpResults)).EndInit();
            this.grpResults.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grpStrategies)).EndInit();
            this.grpStrategies.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.lstStratSelected)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.lstStratAvailable)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkGuide.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpRisk)).EndInit();
            this.grpRisk.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grpTarget)).EndInit();
            this.grpTarget.ResumeLayout(false);
            this.tabPageAnalysis.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.analysisRadioGroup.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.analysisTab)).EndInit();
            this.analysisTab.ResumeLayout(false);
            this.tpageGraph.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(sideBySideBarSeriesLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.analysisChart)).EndInit();
            this.tpageTable.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion Component Designer generated code 
        #endregion Dispose pattern

        #endregion Private Members
        private DevExpress.XtraEditors.GroupControl grpSymbols;
        private DevExpress.XtraEditors.LookUpEdit cboLongSymbols;
        private DevExpress.XtraEditors.LabelControl lblSymbol;
        private DevExpress.XtraEditors.TextEdit txtLast;
        private DevExpress.XtraEditors.LabelControl lblLast;
        private DevExpress.XtraEditors.SimpleButton btnOK;
        private DevExpress.XtraEditors.SimpleButton btnCancel;
        private DevExpress.XtraTab.XtraTabControl tabControl;
        private DevExpress.XtraTab.XtraTabPage tabPageOptimize;
        private DevExpress.XtraEditors.GroupControl grpResults;
        private DevExpress.XtraTab.XtraTabPage tabPageAnalysis;
        private DevExpress.XtraEditors.GroupControl grpTarget;
        private DevExpress.XtraEditors.LabelControl lblDate;
        private DevExpress.XtraEditors.LabelControl lblPrice;
        private DevExpress.XtraEditors.GroupControl grpRisk;
        /// <summary>
        /// The price, date and risk controls are composites whose inner LookUpEdit, DateEdit and
        /// ComboEdit carry the event hooks used in SubscribeToControlsEvents.
        /// </summary>
        private SpinLookUpEditControl spnLookUpPrice;
        private SpinDateEditControl spnDtDate;
        private DevExpress.XtraEditors.LabelControl lblUSD;
        private DevExpress.XtraEditors.GroupControl grpStrategies;
        private SpinComboEditControl spnCboRisk;
        private DevExpress.XtraEditors.CheckEdit chkGuide;
        private DevExpress.XtraEditors.LabelControl lblAvailable;
        private DevExpress.XtraEditors.SimpleButton btnAdd;
        private DevExpress.XtraEditors.ListBoxControl lstStratAvailable;
        private DevExpress.XtraEditors.ListBoxControl lstStratSelected;
        private DevExpress.XtraEditors.LabelControl lblSelected;
        private DevExpress.XtraEditors.SimpleButton btnRemove;
        private DevExpress.XtraTab.XtraTabControl analysisTab;
        private DevExpress.XtraEditors.SimpleButton btnExecute;
        private DevExpress.XtraTab.XtraTabPage tpageGraph;
        private DevExpress.XtraTab.XtraTabPage tpageTable;
        private DevExpress.XtraCharts.ChartControl analysisChart;
        private DevExpress.XtraEditors.RadioGroup analysisRadioGroup;
        private DevExpress.XtraEditors.LabelControl chartLabel4;
        private DevExpress.XtraEditors.LabelControl chartLabel3;
        private DevExpress.XtraEditors.LabelControl chartLabel2;
        private DevExpress.XtraEditors.LabelControl chartLabel5;
        private DevExpress.XtraEditors.LabelControl chartLabel1;
        private DevExpress.XtraEditors.SimpleButton btnGetLivePrices;
        /// <summary>
        /// gridOptimizeTabOptimize and gridOptimizeTabAnalysis both bind to TableOptimize, and
        /// gridAnalysis binds to TableAnalysis.
        /// </summary>
        private StrategyOptimizerGrid gridOptimizeTabOptimize;
        private StrategyOptimizerGrid gridOptimizeTabAnalysis;
        private AnalysisGrid gridAnalysis;
        private WaitingControl waitingControl1;
        /// <summary>
        /// Five slots, one for each graph series, filled by SetupChartLabels.
        /// </summary>
        private readonly LabelControl[] chartLabels = new LabelControl[5];
    }
}
