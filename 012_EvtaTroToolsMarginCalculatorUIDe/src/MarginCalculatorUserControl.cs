/*
 * Hosts a margin calculator panel. A symbol lookup, a buy/sell choice, quantity, last price and
 * four position rows feed a MarginCalculatorViewModel, and the computed margin is shown in a
 * read-only box. Control events pass user input to the view model's On... methods. The view
 * model's PropertyChanged notifications come back through OnViewModelPropertyChanged, marshalled
 * to the UI thread, and refresh the matching controls. Setup runs on load: it binds blank data,
 * creates and sets up the view model, binds its data and layout, then subscribes to its changes.
 * Before writing a control value itself, the code detaches that control's change handler, so the
 * value isn't echoed back into the view model.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.MarginCalculator.View;
using EvtaTro.Tools.MarginCalculator.View.ViewModel;
using FormatHelper = EvtaTro.Tools.Common.UI.Helpers.FormatHelper;

namespace EvtaTro.Tools.MarginCalculator.UI.DevEx
{
    /// <summary>
    /// Panel that binds the margin calculator controls to one view model created in Setup; most
    /// members assume that view model exists, so they are only safe after load.
    /// </summary>
    public class MarginCalculatorUserControl : EvtaTroToolsUserControl
    {
        /// <summary>
        /// Null until CreateViewModel runs during Setup; ResetModelStyle checks for this because it
        /// can be called earlier.
        /// </summary>
        private MarginCalculatorViewModel m_ViewModel;
        /// <summary>
        /// Wraps the view model's number format and raises FormatString changes that reformat
        /// spnLast; created in Setup right after the view model, since it takes the view model as
        /// its source.
        /// </summary>
        private DoubleFormatHelper m_DoubleFormatHelper;
        /// <summary>
        /// Holds the four position rows in creation order, so list position i matches each row's
        /// Index; ApplyToPositionControls walks the same four entries.
        /// </summary>
        private readonly IList<PositionControl> m_PositionControls = new List<PositionControl>();

        private const bool FORCE_MARGIN_CALCULATOR_EXECUTE_ENABLED = false;

        public MarginCalculatorUserControl(ILanguageService languageService)
            : base(languageService)
        {
            // Must run first, because the loop below adds rows to grpPosInput, which is only
            // created here.
            InitializeComponent();

            // Rows are spaced 30 pixels apart below this base: the first lands at y=96, then 126,
            // 156 and 186.
            var yCoordinates = 66;

            for (var index = 0; index < 4; ++index)
            {
                yCoordinates += 30;

                var positionControl = new PositionControl {Location = new System.Drawing.Point(64, yCoordinates)};
                grpPosInput.Controls.Add(positionControl);

                positionControl.Index = index;
                m_PositionControls.Add(positionControl);
            }
        }

        public override string MenuCommandText
        {
            get { return LanguageService.GetString("label.margin.calculator.titlecase"); }
        }

        public override string ConfigurationSectionName
        {
            get { return "marginCalculator"; }
        }

        public override Type StyleType
        {
            get { return typeof (MarginCalculatorStyle); }
        }

        protected override void ResetStyle()
        {
            ResetModelStyle();
        }

        /// <summary>
        /// Re-selects the current symbol, so the view model reloads that symbol's data.
        /// </summary>
        public override void Reload()
        {
            m_ViewModel.OnSymbolSelected(m_ViewModel.SelectedSymbol);
        }

        protected override WaitingControl WaitControl
        {
            get { return waitingControl1; }
        }

        private void MarginCalculatorUserControl_Load(object sender, EventArgs e)
        {
            // Setup is run through AsyncHelper, and any exception it lets out goes to
            // OnUnhandledException.
            new AsyncHelper(new MethodInvoker(Setup), OnUnhandledException).Execute();
        }

        /// <summary>
        /// Errors are logged and shown in a message box, but are dropped silently once the control
        /// is closing, so no dialog appears during shutdown.
        /// </summary>
        private void OnUnhandledException(Exception ex)
        {
            if (!isControlClosing)
            {
                ExceptionHelper.ProcessUnhandledException(ex);
                MessageBox.Show(ex.Message);
            }
        }

        private void spnQty_EditValueChanged(object sender, EventArgs e)
        {
            m_ViewModel.OnQuantityChanged(quantity: Convert.ToInt32(spnQty.Value));
        }

        private void rgpBuySell_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Any index below zero, or an item whose value isn't Buy, is reported as Sell. For
            // example, index -1 with nothing selected sends Sell.
            m_ViewModel.OnBuySellSelected(buySell: rgpBuySell.SelectedIndex >= 0 && Equals(rgpBuySell.Properties.Items[rgpBuySell.SelectedIndex].Value, BuySell.Buy) ? BuySell.Buy : BuySell.Sell);
        }

        private void rgpBuySell_EnabledChanged(object sender, EventArgs e)
        {
            //This only happens when the Sell/Buy radio button is disabled; this is done when the quantity is 0 or less. Thus the rgp control will lose focus 
            //and if sell is already selected will not select 'Buy' when quanity is fixed to a positive number. OnBuySellSelected is also called and will try to set
            //quantity to 0. This is why we Suspend the SelectedIndexChanged from firing and reset the value back to the correct Sell/Buy value when the button is re-enabled
            if (!rgpBuySell.Enabled)
            {
                rgpBuySell.SelectedIndexChanged -= rgpBuySell_SelectedIndexChanged;
                // With the handler detached, clearing the selection reaches the view model neither
                // as a Buy nor as a Sell.
                rgpBuySell.SelectedIndex = -1;
                rgpBuySell.SelectedIndexChanged += rgpBuySell_SelectedIndexChanged;
                return;
            }

            // On re-enabling, the selection is restored from the view model's BuySell rather than
            // from what the radio group last showed.
            SetSelectedBuySell();
        }

        private void spnLast_EditValueChanged(object sender, EventArgs e)
        {
            m_ViewModel.OnHeaderLastChanged(last: Convert.ToDouble(spnLast.Value));
        }

        private void btnGetLivePrices_Click(object sender, EventArgs e)
        {
            // Fetching live prices runs through AsyncHelper, so its failures go to
            // OnUnhandledException like Setup's.
            new AsyncHelper(m_ViewModel.OnGetLivePricesClick, OnUnhandledException).Execute();
        }

        private void cboLongSymbols_EditValueChanged(object sender, EventArgs e)
        {
            // Symbol changes are handled on the calling thread; the finally block hides the
            // working indicator even when OnSymbolSelected throws.
            try
            {
                ShowWorking();
                m_ViewModel.OnSymbolSelected(cboLongSymbols.GetEditValue<Common.UI.Data.SymbolData>());
            }
            finally
            {
                HideWorking();
            }
        }

        private void btnExecute_Click(object sender, EventArgs e)
        {
            new AsyncHelper(OnExecuteClick, OnUnhandledException).Execute();
        }

        private void btnClear_Click(object sender, EventArgs e)
        {
            m_ViewModel.OnClearClick();
        }

        private void m_ViewModel_HideWorkingScreen(object sender, EventArgs e)
        {
            HideWorking();
        }

        private void m_ViewModel_ShowMessage(object sender, Common.UI.Data.ShowMessageEventArgs e)
        {
            ShowMessage(e.Message, e.Caption);
        }

        private void m_ViewModel_ShowWorkingScreen(object sender, EventArgs e)
        {
            ShowWorking();
        }

        /// <summary>
        /// View model notifications may come from another thread; Invoke hands them to the UI
        /// thread before any control is touched.
        /// </summary>
        private void m_ViewModel_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (InvokeRequired)
            {
                Invoke(new Action<string>(OnViewModelPropertyChanged), e.PropertyName);
                return;
            }

            OnViewModelPropertyChanged(e.PropertyName);
        }

        private void m_DoubleFormatHelper_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (InvokeRequired)
            {
                Invoke(new Action<string>(OnDoubleFormatHelperPropertyChanged), e.PropertyName);
                return;
            }

            OnDoubleFormatHelperPropertyChanged(e.PropertyName);
        }

        /// <summary>
        /// Order matters here. Blank bindings come first, the format helper needs the view model,
        /// view model Setup must finish before its data is bound, and PropertyChanged is subscribed
        /// last. So changes raised before subscribing are not mirrored, and OnAfterCreateViewModel
        /// reads current values directly instead.
        /// </summary>
        private void Setup()
        {
            // In design mode no view model is built, so the designer shows the bare controls.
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
                m_ViewModel.Setup();
                OnAfterCreateViewModel();
                SubscribeToModelEvents();
                OnLoaded();
            }
            catch (Exception ex)
            {
                // Failures during setup are logged and shown through OnUnhandledException.
                // The panel can still stay on its blank data.
                LoggingService.Instance.Log(ex);
                OnUnhandledException(ex);
            }
            finally
            {
                HideWorking();
            }
        }

        #region Any PRE CVM code.

        /// <summary>
        /// Like OnBeforeCreateViewModel, this marshals the work to the UI thread when Setup is
        /// running elsewhere.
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

        private void OnAfterCreateViewModelCore()
        {
            // Each row gets the shared view model before its Setup call, which needs the language
            // service.
            foreach (var positionControl in m_PositionControls) 
            {
                positionControl.ViewModel = m_ViewModel;
                positionControl.Setup(LanguageService);
            }

            SetupLast();
            // SetupBuySell must add the Buy and Sell items before ApplyLayout runs, since
            // ApplyLayout reads them by index 0 and 1.
            SetupBuySell();
            ApplyLayout(m_ViewModel.Layout);
            SetupSymbols();
            SetupFormatting();
            SetupMarginBorderColor();
            // Enables Execute from the view model's current ExecuteEnabled; later changes arrive
            // through the ExecuteEnabled notification.
            SetExecuteEnabled();
        }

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
        /// Captions and blank combo data are set before the view model exists, so the panel has
        /// text and valid lookup values while loading.
        /// </summary>
        private void OnBeforeCreateViewModelCore()
        {
            SetupStringsForCaptions();
            SetupComboboxes();
        }

        /// <remarks>
        ///     These must bind the initial selected model data item.
        /// </remarks>
        private void SetupComboboxes()
        {
            LookUpEditBindingHelper.SetupSymbols(cboLongSymbols, m_blankSymbol, m_blankSymbol[0], cboLongSymbols_EditValueChanged);
            foreach (var positionControl in m_PositionControls)
            {
                positionControl.Initialize(m_blankTenor, m_blankStrike, m_blankType);
            }
        }

        /// <summary>
        /// Detaching the handler keeps this model-driven selection from calling OnBuySellSelected
        /// again and looping back into the view model.
        /// </summary>
        private void SetSelectedBuySell()
        {
            rgpBuySell.SelectedIndexChanged -= rgpBuySell_SelectedIndexChanged;
            rgpBuySell.SelectedIndex = rgpBuySell.Properties.Items.GetItemIndexByValue(m_ViewModel.BuySell);
            rgpBuySell.SelectedIndexChanged += rgpBuySell_SelectedIndexChanged;
        }

        private void CreateViewModel()
        {
            // Event subscriptions for the working screen and messages are made right after
            // construction, so they are active during m_ViewModel.Setup; PropertyChanged is
            // subscribed later, in SubscribeToModelEvents.
            m_ViewModel = new MarginCalculatorViewModel(EvtaTroTraderService, LanguageService, StyleService);
            ShowContents();
            m_ViewModel.ShowWorkingScreen += m_ViewModel_ShowWorkingScreen;
            m_ViewModel.HideWorkingScreen += m_ViewModel_HideWorkingScreen;
            m_ViewModel.ShowMessage += m_ViewModel_ShowMessage;
            OnViewModelCreated(m_ViewModel);
        }

        private void SetupLastIncrement()
        {
            // The view model's double increment is cast to decimal for the spin editor.
            spnLast.Properties.Increment = (decimal)m_ViewModel.LastIncrement;
        }

        private void SetExecuteEnabled()
        {
            btnExecute.Enabled = m_ViewModel.ExecuteEnabled;
        }

        /// <summary>
        /// Both the value and the maximum come from the view model. The handler is detached so this
        /// update isn't sent back as a user quantity change.
        /// </summary>
        private void UpdateQuantity()
        {
            spnQty.EditValueChanged -= spnQty_EditValueChanged;
            spnQty.Value = m_ViewModel.Quantity;
            spnQty.Properties.MaxValue = m_ViewModel.MaxOrderQuantity;
            spnQty.EditValueChanged += spnQty_EditValueChanged;
        }

        private void SubscribeToModelEvents()
        {
            m_ViewModel.PropertyChanged += m_ViewModel_PropertyChanged;
            m_DoubleFormatHelper.PropertyChanged += m_DoubleFormatHelper_PropertyChanged;
        }

        private void ApplyLayout(MarginCalculatorLayout layout)
        {
            // Relies on SetupBuySell having added Buy at index 0 and Sell at 1. SetupBuySell must
            // therefore run before the first ApplyLayout. Items removed by an earlier layout are
            // restored here first.
            if (rgpBuySell.Properties.Items.Count != 2)
            {
                rgpBuySell.SelectedIndexChanged -= rgpBuySell_SelectedIndexChanged;
                rgpBuySell.Properties.Items.Clear();
                SetupBuySell();
                rgpBuySell.SelectedIndexChanged += rgpBuySell_SelectedIndexChanged;
            }

            var buy = rgpBuySell.Properties.Items[0];
            var sell = rgpBuySell.Properties.Items[1];

            buy.Enabled = layout.CommonRadioGroup.BuyEnabled;
            sell.Enabled = layout.CommonRadioGroup.SellEnabled;

            if (!layout.CommonRadioGroup.BuyVisible)
            {
                rgpBuySell.Properties.Items.Remove(buy);
            }

            if (!layout.CommonRadioGroup.SellVisible)
            {
                rgpBuySell.Properties.Items.Remove(sell);
            }

            // The item to select is chosen before visibility is applied to the selection. If that
            // item was removed above, IndexOf gives -1 and nothing is selected.
            var isBuySelected = m_ViewModel.BuySell == BuySell.Buy;

            var isSelected = isBuySelected ? buy : sell;
            rgpBuySell.SelectedIndexChanged -= rgpBuySell_SelectedIndexChanged;
            rgpBuySell.SelectedIndex = rgpBuySell.Properties.Items.IndexOf(isSelected);
            rgpBuySell.SelectedIndexChanged += rgpBuySell_SelectedIndexChanged;

            rgpBuySell.Enabled = layout.CommonRadioGroup.Enabled;
            spnQty.Enabled = layout.QuantityEnabled;
            spnLast.Enabled = layout.LastEnabled;
            spnLast.Visible = layout.LastVisible;

            var labelsVisible = layout.LabelsVisible;
            // One flag drives all four column labels at once.
            lblTenor.Visible = lblStrike.Visible = lblType.Visible = lblLast.Visible = labelsVisible;

            ApplyToPositionControls(layout);
        }

        private void ApplyToPositionControls(MarginCalculatorLayout layout)
        {
            // The count of four matches the rows created in the constructor.
            for (var i = 0; i < 4; ++i)
            {
                if (layout.PositionControlVisible)
                {
                    m_PositionControls[i].ApplyLayout(layout);
                }
                else
                {
                    // The height is read while the row is still in the group: once removed, the row
                    // rescales to the default font, which differs from a styled window font.
                    var positionControl = m_PositionControls[i];
                    grpPosInput.Size = new System.Drawing.Size(grpPosInput.Width, grpPosInput.Height - positionControl.Height);
                    grpPosInput.Controls.Remove(positionControl);
                }
            }

            // Forces a repaint after rows are laid out or removed, so the resized group is drawn
            // at once.
            grpPosInput.Refresh();
        }

        /// <summary>
        /// Every caption comes from LanguageService keys, so calling this again after a culture
        /// change re-translates all of them.
        /// </summary>
        private void SetupStringsForCaptions()
        {
            lblLast.Text = LanguageService.GetString("lbl.last");
            lblTenor.Text = LanguageService.GetString("lbl.expiry");
            lblQty.Text = LanguageService.GetString("col.quantity");
            lblStrike.Text = LanguageService.GetString("lbl.strike");
            lblType.Text = LanguageService.GetString("col.type");

            lblSymbol.Text = LanguageService.GetString("lbl.symbol.titlecase");
            grpPosInput.Text = LanguageService.GetString("label.position.input.titlecase");
            btnExecute.Text = LanguageService.GetString("action.execute.titlecase");
            btnGetLivePrices.Text = LanguageService.GetString("action.get.live.prices.titlecase");
            btnClear.Text = LanguageService.GetString("action.clear.titlecase");
        }

        /// <summary>
        /// Adds Buy at index 0 and Sell at 1, the order ApplyLayout and
        /// UpdateSellBuyRadioGroupItmDescription rely on.
        /// </summary>
        private void SetupBuySell()
        {
            rgpBuySell.Properties.Items.Add(new RadioGroupItem(BuySell.Buy, LanguageService.GetString("lbl.buy")));
            rgpBuySell.Properties.Items.Add(new RadioGroupItem(BuySell.Sell, LanguageService.GetString("lbl.sell")));
        }

        private void SetupLast()
        {
            // Last is formatted with the view model's DoubleFormat and parsed back to decimal, so
            // the spin editor holds the value as displayed, not the raw double.
            spnLast.Value = Convert.ToDecimal(FormatHelper.FormatDouble(m_ViewModel.Last, m_ViewModel.DoubleFormat));
        }

        private void SetupFormatting()
        {
            // Applies the helper's current format string to the last-price editor; it is rerun
            // when FormatString changes and on culture changes.
            spnLast.SetSpinEditFormat(m_DoubleFormatHelper.Format);
        }

        private void SetupSymbols()
        {
            // Rebinds the lookup from the blank placeholder data to the view model's symbols and
            // current selection.
            LookUpEditBindingHelper.SetupSymbols(cboLongSymbols, m_ViewModel.Symbols, m_ViewModel.SelectedSymbol, cboLongSymbols_EditValueChanged);
        }

        private void SetupMarginBorderColor()
        {
            // Both border colours come from the view model's style and are converted to Windows
            // Forms colours.
            marginBorder1.BackColor = m_ViewModel.MarginBorderColor1.ToCLRColor();
            marginBorder2.BackColor = m_ViewModel.MarginBorderColor2.ToCLRColor();
        }

        #endregion
        #region Slots.

        private void ResetModelStyle()
        {
            //This call is initiated from the designer before the model is created and causes the control to then break as it is called before model creation.
            //The BLL style for the model is being set in the model constructor CreateViewModel()
            if (m_ViewModel == null)
            {
                return;
            }

            m_ViewModel.ResetStyle(StyleService);
        }

        /// <summary>
        /// Only the property names listed here update the panel; notifications for any other name
        /// are ignored.
        /// </summary>
        private void OnViewModelPropertyChanged(string propertyName)
        {
            switch (propertyName)
            {
                case "Layout":
                    ApplyLayout(m_ViewModel.Layout);
                    break;
                case "Quantity":
                    UpdateQuantity();
                    break;
                case "BuySell":
                    SetSelectedBuySell();
                    break;
                case "ExecuteEnabled":
                    SetExecuteEnabled();
                    break;
                case "LastIncrement":
                    SetupLastIncrement();
                    break;
                case "Last":
                    SetupLast();
                    break;
                case "Margin":
                    // The margin display always uses the thousand-separator format, independent of
                    // DoubleFormat.
                    memMargin.Text = FormatHelper.FormatDouble(m_ViewModel.Margin, Common.UI.Data.DoubleFormat.ThousandSeparator);
                    break;
            }
        }

        private void OnDoubleFormatHelperPropertyChanged(string propertyName)
        {
            if (propertyName == "FormatString")
            {
                SetupFormatting();
            }
        }

        #endregion
        #region Implement CultureChange support.

        /// <summary>
        /// Translates the descriptions only when both items are present. If a layout has removed
        /// one, the indices would no longer match Buy and Sell, so nothing is changed.
        /// </summary>
        private void UpdateSellBuyRadioGroupItmDescription()
        {
            if (rgpBuySell.Properties.Items.Count == 2)
            {
                rgpBuySell.Properties.Items[0].Description = LanguageService.GetString("lbl.buy");
                rgpBuySell.Properties.Items[1].Description = LanguageService.GetString("lbl.sell");
            }
        }
        /// <summary>
        /// Reformats before reloading Last, so the refreshed value uses the new culture's format,
        /// then refreshes captions and the radio descriptions.
        /// </summary>
        protected override void UpdateOnCultureChange()
        {
            base.UpdateOnCultureChange();
            SetupFormatting();
            SetupLast();
            SetupStringsForCaptions();
            UpdateSellBuyRadioGroupItmDescription();
        }

        #endregion
        #region Dispose pattern.

        /// <summary>
        /// The working indicator is force-hidden on close, so a pending Setup or fetch doesn't
        /// leave it showing.
        /// </summary>
        public override void OnBeforeClose()
        {
            base.OnBeforeClose();
            ForceHideWorking();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        #endregion
        #region Component Designer generated code

        private System.ComponentModel.IContainer components;
        private RadioGroup rgpBuySell;
        private GroupControl grpPosInput;
        private LookUpEdit cboLongSymbols;
        private LabelControl lblSymbol;
        private SpinEdit spnQty;
        private LabelControl lblLast;
        private LabelControl lblType;
        private LabelControl lblStrike;
        private LabelControl lblTenor;
        private LabelControl lblQty;
        private SpinEdit spnLast;
        private MemoEdit marginBorder1;
        private MemoEdit marginBorder2;
        private MemoEdit memMargin;
        private SimpleButton btnGetLivePrices;
        private SimpleButton btnExecute;
        private SimpleButton btnClear;
        private WaitingControl waitingControl1;

        /// <summary>
        /// Builds the controls and wires their event handlers. Every caption set here is a
        /// placeholder that SetupStringsForCaptions replaces with translated text.
        /// </summary>
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(MarginCalculatorUserControl));
            rgpBuySell = new RadioGroup();
            grpPosInput = new GroupControl();
            spnLast = new SpinEdit();
            spnQty = new SpinEdit();
            lblLast = new LabelControl();
            lblType = new LabelControl();
            lblStrike = new LabelControl();
            lblTenor = new LabelControl();
            lblQty = new LabelControl();
            cboLongSymbols = new LookUpEdit();
            lblSymbol = new LabelControl();
            marginBorder1 = new MemoEdit();
            marginBorder2 = new MemoEdit();
            memMargin = new MemoEdit();
            btnGetLivePrices = new SimpleButton();
            btnExecute = new SimpleButton();
            btnClear = new SimpleButton();
            waitingControl1 = new WaitingControl();
            ((System.ComponentModel.ISupportInitialize)(rgpBuySell.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(grpPosInput)).BeginInit();
            grpPosInput.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(spnLast.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(spnQty.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(cboLongSymbols.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(marginBorder1.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(marginBorder2.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(memMargin.Properties)).BeginInit();
            SuspendLayout();
            // 
            // rgpBuySell
            // 
            rgpBuySell.AutoSizeInLayoutControl = true;
            rgpBuySell.Location = new System.Drawing.Point(67, 69);
            rgpBuySell.MaximumSize = new System.Drawing.Size(110, 50);
            rgpBuySell.MinimumSize = new System.Drawing.Size(110, 20);
            rgpBuySell.Name = "rgpBuySell";
            rgpBuySell.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            rgpBuySell.Properties.Appearance.Options.UseBackColor = true;
            rgpBuySell.Properties.BorderStyle = BorderStyles.NoBorder;
            rgpBuySell.RightToLeft = RightToLeft.No;
            rgpBuySell.Size = new System.Drawing.Size(110, 23);
            rgpBuySell.TabIndex = 2;
            rgpBuySell.EnabledChanged += rgpBuySell_EnabledChanged;
            rgpBuySell.SelectedIndexChanged += rgpBuySell_SelectedIndexChanged;
            // 
            // grpPosInput
            // 
            grpPosInput.Appearance.BackColor = System.Drawing.Color.Transparent;
            grpPosInput.Appearance.Options.UseBackColor = true;
            grpPosInput.Controls.Add(spnLast);
            grpPosInput.Controls.Add(spnQty);
            grpPosInput.Controls.Add(lblLast);
            grpPosInput.Controls.Add(lblType);
            grpPosInput.Controls.Add(lblStrike);
            grpPosInput.Controls.Add(lblTenor);
            grpPosInput.Controls.Add(lblQty);
            grpPosInput.Controls.Add(cboLongSymbols);
            grpPosInput.Controls.Add(lblSymbol);
            grpPosInput.Controls.Add(rgpBuySell);
            grpPosInput.Location = new System.Drawing.Point(3, 95);
            grpPosInput.Name = "grpPosInput";
            grpPosInput.Size = new System.Drawing.Size(665, 228);
            grpPosInput.TabIndex = 0;
            grpPosInput.Text = "Position Input";
            // 
            // spnLast
            // 
            spnLast.EditValue = new decimal(new int[] {0, 0, 0, 0});
            spnLast.Location = new System.Drawing.Point(581, 66);
            spnLast.Name = "spnLast";
            spnLast.Properties.Buttons.AddRange(new EditorButton[] {new EditorButton()});
            spnLast.Properties.Increment = new decimal(new int[] {1, 0, 0, 262144});
            spnLast.Properties.MaxValue = new decimal(new int[] {99999, 0, 0, 0});
            spnLast.Size = new System.Drawing.Size(65, 20);
            spnLast.TabIndex = 5;
            spnLast.EditValueChanged += spnLast_EditValueChanged;
            // 
            // spnQty
            // 
            spnQty.EditValue = new decimal(new int[] {0, 0, 0, 0});
            spnQty.Location = new System.Drawing.Point(193, 66);
            spnQty.Name = "spnQty";
            spnQty.Properties.Buttons.AddRange(new EditorButton[] {new EditorButton()});
            spnQty.Properties.IsFloatValue = false;
            spnQty.Properties.Mask.EditMask = "N00";
            spnQty.Properties.MaxValue = new decimal(new int[] {9999, 0, 0, 0});
            spnQty.Size = new System.Drawing.Size(61, 20);
            spnQty.TabIndex = 3;
            spnQty.EditValueChanged += spnQty_EditValueChanged;
            // 
            // lblLast
            // 
            lblLast.Appearance.BackColor = System.Drawing.Color.Transparent;
            lblLast.Appearance.Options.UseBackColor = true;
            lblLast.Appearance.Options.UseTextOptions = true;
            lblLast.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            lblLast.AutoEllipsis = true;
            lblLast.AutoSizeMode = LabelAutoSizeMode.None;
            lblLast.Location = new System.Drawing.Point(578, 33);
            lblLast.Name = "lblLast";
            lblLast.Size = new System.Drawing.Size(79, 20);
            lblLast.TabIndex = 7;
            lblLast.Text = "lblLast";
            // 
            // lblType
            // 
            lblType.Appearance.BackColor = System.Drawing.Color.Transparent;
            lblType.Appearance.Options.UseBackColor = true;
            lblType.Appearance.Options.UseTextOptions = true;
            lblType.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            lblType.AutoEllipsis = true;
            lblType.AutoSizeMode = LabelAutoSizeMode.None;
            lblType.Location = new System.Drawing.Point(485, 33);
            lblType.Name = "lblType";
            lblType.Size = new System.Drawing.Size(87, 20);
            lblType.TabIndex = 6;
            lblType.Text = "lblType";
            // 
            // lblStrike
            // 
            lblStrike.Appearance.BackColor = System.Drawing.Color.Transparent;
            lblStrike.Appearance.Options.UseBackColor = true;
            lblStrike.Appearance.Options.UseTextOptions = true;
            lblStrike.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            lblStrike.AutoEllipsis = true;
            lblStrike.AutoSizeMode = LabelAutoSizeMode.None;
            lblStrike.Location = new System.Drawing.Point(399, 33);
            lblStrike.Name = "lblStrike";
            lblStrike.Size = new System.Drawing.Size(80, 20);
            lblStrike.TabIndex = 5;
            lblStrike.Text = "lblStrike";
            // 
            // lblTenor
            // 
            lblTenor.Appearance.BackColor = System.Drawing.Color.Transparent;
            lblTenor.Appearance.Options.UseBackColor = true;
            lblTenor.Appearance.Options.UseTextOptions = true;
            lblTenor.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            lblTenor.AutoEllipsis = true;
            lblTenor.AutoSizeMode = LabelAutoSizeMode.None;
            lblTenor.Location = new System.Drawing.Point(266, 33);
            lblTenor.Name = "lblTenor";
            lblTenor.Size = new System.Drawing.Size(127, 20);
            lblTenor.TabIndex = 4;
            lblTenor.Text = "lblTenor";
            // 
            // lblQty
            // 
            lblQty.Appearance.BackColor = System.Drawing.Color.Transparent;
            lblQty.Appearance.Options.UseBackColor = true;
            lblQty.Appearance.Options.UseTextOptions = true;
            lblQty.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            lblQty.AutoEllipsis = true;
            lblQty.AutoSizeMode = LabelAutoSizeMode.None;
            lblQty.Location = new System.Drawing.Point(180, 33);
            lblQty.Name = "lblQty";
            lblQty.Size = new System.Drawing.Size(80, 20);
            lblQty.TabIndex = 3;
            lblQty.Text = "lblQty";
            // 
            // cboLongSymbols
            // 
            cboLongSymbols.Location = new System.Drawing.Point(64, 30);
            cboLongSymbols.Name = "cboLongSymbols";
            cboLongSymbols.Properties.Buttons.AddRange(new EditorButton[] {new EditorButton(ButtonPredefines.Combo)});
            cboLongSymbols.Size = new System.Drawing.Size(110, 20);
            cboLongSymbols.TabIndex = 0;
            cboLongSymbols.EditValueChanged += cboLongSymbols_EditValueChanged;
            // 
            // lblSymbol
            // 
            lblSymbol.Appearance.BackColor = System.Drawing.Color.Transparent;
            lblSymbol.Appearance.Options.UseBackColor = true;
            lblSymbol.Appearance.Options.UseTextOptions = true;
            lblSymbol.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            lblSymbol.AutoEllipsis = true;
            lblSymbol.AutoSizeMode = LabelAutoSizeMode.None;
            lblSymbol.Location = new System.Drawing.Point(6, 30);
            lblSymbol.Name = "lblSymbol";
            lblSymbol.Size = new System.Drawing.Size(52, 20);
            lblSymbol.TabIndex = 0;
            lblSymbol.Text = "lblSymbol";
            // 
            // marginBorder1
            // 
            marginBorder1.Enabled = false;
            marginBorder1.Location = new System.Drawing.Point(282, 15);
            marginBorder1.Name = "marginBorder1";
            marginBorder1.Properties.BorderStyle = BorderStyles.Flat;
            marginBorder1.Properties.ScrollBars = ScrollBars.None;
            marginBorder1.Size = new System.Drawing.Size(378, 74);
            marginBorder1.TabIndex = 2;
            marginBorder1.TabStop = false;
            // 
            // marginBorder2
            // 
            marginBorder2.Enabled = false;
            marginBorder2.Location = new System.Drawing.Point(292, 26);
            marginBorder2.Name = "marginBorder2";
            marginBorder2.Properties.Appearance.BackColor = System.Drawing.SystemColors.ButtonShadow;
            marginBorder2.Properties.Appearance.Options.UseBackColor = true;
            marginBorder2.Properties.BorderStyle = BorderStyles.Flat;
            marginBorder2.Properties.ScrollBars = ScrollBars.None;
            marginBorder2.Size = new System.Drawing.Size(360, 55);
            marginBorder2.TabIndex = 3;
            marginBorder2.TabStop = false;
            // 
            // memMargin
            // 
            memMargin.EditValue = "0";
            memMargin.Location = new System.Drawing.Point(304, 34);
            memMargin.Name = "memMargin";
            memMargin.Properties.AppearanceReadOnly.BackColor = System.Drawing.Color.White;
            memMargin.Properties.AppearanceReadOnly.Font = new System.Drawing.Font("Tahoma", 18F);
            memMargin.Properties.AppearanceReadOnly.Options.UseBackColor = true;
            memMargin.Properties.AppearanceReadOnly.Options.UseFont = true;
            memMargin.Properties.AppearanceReadOnly.Options.UseTextOptions = true;
            memMargin.Properties.AppearanceReadOnly.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            memMargin.Properties.AppearanceDisabled.Font = new System.Drawing.Font("Tahoma", 18F);
            memMargin.Properties.AppearanceDisabled.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            memMargin.Properties.BorderStyle = BorderStyles.Style3D;
            memMargin.Properties.ReadOnly = true;
            memMargin.Properties.ScrollBars = ScrollBars.None;
            memMargin.Size = new System.Drawing.Size(336, 37);
            memMargin.TabIndex = 4;
            memMargin.TabStop = false;
            // 
            // btnGetLivePrices
            // 
            btnGetLivePrices.Location = new System.Drawing.Point(9, 18);
            btnGetLivePrices.Name = "btnGetLivePrices";
            btnGetLivePrices.Size = new System.Drawing.Size(111, 23);
            btnGetLivePrices.TabIndex = 1;
            btnGetLivePrices.Text = "btnGetLivePrices";
            btnGetLivePrices.Click += btnGetLivePrices_Click;
            // 
            // btnExecute
            // 
            btnExecute.Location = new System.Drawing.Point(126, 18);
            btnExecute.Name = "btnExecute";
            btnExecute.Size = new System.Drawing.Size(111, 23);
            btnExecute.TabIndex = 2;
            btnExecute.Text = "btnExecute";
            btnExecute.Click += btnExecute_Click;
            // 
            // btnClear
            // 
            btnClear.Location = new System.Drawing.Point(9, 48);
            btnClear.Name = "btnClear";
            btnClear.Size = new System.Drawing.Size(111, 23);
            btnClear.TabIndex = 3;
            btnClear.Text = "btnClear";
            btnClear.Click += btnClear_Click;
            // 
            // waitingControl1
            // 
            waitingControl1.Location = new System.Drawing.Point(126, 22);
            waitingControl1.Name = "waitingControl1";
            waitingControl1.OwningForm = "MarginCalculator";
            waitingControl1.refreshRate = 300;
            waitingControl1.Size = new System.Drawing.Size(16, 16);
            waitingControl1.TabIndex = 17;
            waitingControl1.BackgroundImage = null;
            waitingControl1.Visible = false;
            // 
            // MarginCalculatorUserControl
            // 
            Appearance.BackColor = System.Drawing.Color.Transparent;
            Appearance.Options.UseBackColor = true;
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
            BackgroundImageLayout = ImageLayout.None;
            Controls.Add(btnClear);
            Controls.Add(btnGetLivePrices);
            Controls.Add(btnExecute);
            Controls.Add(waitingControl1);
            Controls.Add(memMargin);
            Controls.Add(marginBorder2);
            Controls.Add(marginBorder1);
            Controls.Add(grpPosInput);
            Name = "MarginCalculatorUserControl";
            Size = new System.Drawing.Size(682, 336);
            Load += MarginCalculatorUserControl_Load;
            ((System.ComponentModel.ISupportInitialize)(rgpBuySell.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(grpPosInput)).EndInit();
            grpPosInput.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(spnLast.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(spnQty.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(cboLongSymbols.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(marginBorder1.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(marginBorder2.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(memMargin.Properties)).EndInit();
            ResumeLayout(false);
        }

        #endregion
    }
}
