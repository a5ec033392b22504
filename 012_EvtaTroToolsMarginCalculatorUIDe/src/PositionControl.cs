/*
 * A WinForms user control that edits one position of the margin calculator: buy/sell, quantity,
 * tenor, strike, option type and a read-only last value. Setup takes the position view model at
 * Index from ViewModel and fills every editor from it. User edits are passed to ViewModel's On…
 * methods together with Index, while the position's PropertyChanged events flow back into the
 * editors. When the code itself writes to an editor, it detaches that editor's change handler
 * first so the write is not echoed back to the view model. ViewModel and Index must be set before
 * Setup is called, and ApplyLayout needs Setup's buy/sell items to exist.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;

using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.MarginCalculator.View.ViewModel;

namespace EvtaTro.Tools.MarginCalculator.UI.DevEx
{
    /// <summary>
    /// One instance exists per position row, and Index ties it to its entry in
    /// ViewModel.PositionViewModels.
    /// </summary>
    internal class PositionControl : XtraUserControl
    {
        public PositionControl()
        {
            InitializeComponent();
        }

        #region Public Properties

        /// <summary>
        /// This is the position's slot in ViewModel.PositionViewModels, and it is passed with every
        /// callback so the view model knows which row changed.
        /// </summary>
        public int Index { get; set; }
        public MarginCalculatorViewModel ViewModel { get; set; }

        #endregion

        #region Public Methods

        /// <summary>
        /// This needs Setup to have run first. Items hidden by the layout are removed from the
        /// radio group and are not added back here.
        /// </summary>
        public void ApplyLayout(MarginCalculatorLayout layout)
        {
            ApplyLayoutToBuySell(layout);

            spnQty.Enabled =
                cboTenor.Enabled =
                    txtLast.Enabled =
                        cboType.Enabled = spnStrike.Enabled = layout.PositionControlOtherControlsEnabled;

            // The buy/sell radio group is left out here; its items are handled by
            // ApplyLayoutToBuySell.
            spnQty.Visible =
                cboTenor.Visible =
                    txtLast.Visible =
                        cboType.Visible = spnStrike.Visible = layout.PositionControlVisible;
        }

        /// <summary>
        /// This resets the editors to blank data and selects the first element of each array, so
        /// the tenor and type arrays must not be empty. Only the type editor's handler is detached
        /// here. The tenor handler is passed to the helper instead.
        /// </summary>
        public void Initialize(TenorData[] blankTenor, StrikeData[] blankStrike, TypeData[] blankType)
        {
            LookUpEditBindingHelper.SetupTenorsLookUpDateEdit(cboTenor, blankTenor, blankTenor[0], cboTenor_EditValueChanged);

            cboType.EditValueChanged -= cboType_EditValueChanged;
            cboType.Properties.DataSource = blankType;
            cboType.EditValue = blankType[0].Type;
            cboType.EditValueChanged += cboType_EditValueChanged;

            txtLast.Text = "";
        }

        /// <summary>
        /// SetupPositionViewModel must run first because every later step reads
        /// m_PositionViewModel. Any exception is logged and swallowed, and the steps after the
        /// failing one are skipped.
        /// </summary>
        public void Setup(ILanguageService languageService)
        {
            try
            {
                m_LanguageService = languageService;

                SetupPositionViewModel();
                SetupLast();
                SetupStrikes();
                SetupTenors();
                SetupTypes();
                SetupQuantity();
                SetupBuySell();
                SetupTenorFormatting();

                // Dispose removes this subscription again.
                if (m_LanguageService != null)
                    m_LanguageService.CultureChanged += LanguageService_CultureChanged;
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// The handler is detached so that a selection driven by the model is not sent back through
        /// OnBuySellSelected. If the item is not in the list, IndexOf gives -1 and nothing is
        /// selected.
        /// </summary>
        private void SetSelectedBuySell(RadioGroupItem selectedItem)
        {
            rgpBuySell.SelectedIndexChanged -= rgpBuySell_SelectedIndexChanged;
            rgpBuySell.SelectedIndex = rgpBuySell.Properties.Items.IndexOf(selectedItem);
            rgpBuySell.SelectedIndexChanged += rgpBuySell_SelectedIndexChanged;
        }

        private void SetupBuySell()
        {
            // Buy goes in as Items[0] and Sell as Items[1]. ApplyLayoutToBuySell and
            // UpdateSellBuyRadioGroupItmDescription rely on this order.
            rgpBuySell.Properties.Items.Add(new RadioGroupItem(BuySell.Buy, m_LanguageService.GetString("lbl.buy")));
            rgpBuySell.Properties.Items.Add(new RadioGroupItem(BuySell.Sell, m_LanguageService.GetString("lbl.sell")));
        }

        private void SetupPositionViewModel()
        {
            // Index must be a valid position in PositionViewModels.
            m_PositionViewModel = ViewModel.PositionViewModels[Index];

            m_PositionViewModel.PropertyChanged += m_PositionViewModel_PropertyChanged;
        }

        private void SetupStrikes()
        {
            // The handler is detached so that setting the range and the default value is not
            // reported to the view model as a user edit.
            spnStrike.EditValueChanged -= spnStrike_EditValueChanged;

            spnStrike.Properties.Increment = Convert.ToDecimal(m_PositionViewModel.StrikeProperties.StrikeIncrement);
            spnStrike.Properties.MinValue = m_PositionViewModel.StrikeProperties.MinStrike;
            spnStrike.Properties.MaxValue = m_PositionViewModel.StrikeProperties.MaxStrike;
            // The value is reset to StrikeProperties.DefaultValue on every call, so any earlier
            // strike entry is replaced whenever this runs.
            spnStrike.Value = Convert.ToDecimal(m_PositionViewModel.StrikeProperties.DefaultValue);

            FormatHelper.SetSpinEditFormat(spnStrike, m_PositionViewModel.StrikeProperties.Precision);

            spnStrike.EditValueChanged += spnStrike_EditValueChanged;
        }

        /// <summary>
        /// Unlike Initialize, this passes the position's current TenorEditMode so the control opens
        /// in the matching mode.
        /// </summary>
        public void SetupTenors()
        {
            LookUpEditBindingHelper.SetupTenorsLookUpDateEdit(cboTenor, m_PositionViewModel.Tenors,
                m_PositionViewModel.SelectedTenor, m_PositionViewModel.TenorEditMode, cboTenor_EditValueChanged);
        }

        private void SetupTypes()
        {
            cboType.EditValueChanged -= cboType_EditValueChanged;
            cboType.Properties.DataSource = null;
            cboType.Properties.DataSource = m_PositionViewModel.Types;
            cboType.Properties.DisplayMember = "Text";
            cboType.Properties.ValueMember = "Type";
            // EditValue holds the Type member because ValueMember is "Type". The list shows the
            // Text member.
            cboType.EditValue = m_PositionViewModel.SelectedType.Type;
            LookUpEditBindingHelper.FinishSetupLookUpEdit(cboType);
            cboType.EditValueChanged += cboType_EditValueChanged;
        }

        private void SetupSelectedType()
        {
            cboType.EditValueChanged -= cboType_EditValueChanged;
            cboType.EditValue = m_PositionViewModel.SelectedType.Type;
            cboType.EditValueChanged += cboType_EditValueChanged;
        }

        /// <summary>
        /// The caption goes to the inner lookup editor and the date goes to the inner date editor,
        /// so both stay in step whichever mode is active.
        /// </summary>
        private void SetupSelectedTenor()
        {
            TenorData tenorData = m_PositionViewModel.SelectedTenor;
            cboTenor.EditValueChanged -= cboTenor_EditValueChanged;
            cboTenor.LookUpEdit.EditValue = tenorData.Caption;
            cboTenor.DateEdit.EditValue = tenorData.Value;
            cboTenor.EditValueChanged += cboTenor_EditValueChanged;
        }

        private void SetupTenorFormatting()
        {
            FormatHelper.SetDateEditFormat(cboTenor.DateEdit,
                m_LanguageService.GetString("other.format.option.sheet.date.pattern"));
        }

        private void SetupQuantity()
        {
            spnQty.EditValueChanged -= spnQty_EditValueChanged;
            spnQty.EditValue = m_PositionViewModel.Quantity;
            // This replaces the designer's limit of 9999 with ViewModel.MaxOrderQuantity.
            spnQty.Properties.MaxValue = ViewModel.MaxOrderQuantity;
            spnQty.EditValueChanged += spnQty_EditValueChanged;
        }

        private void SetupLast()
        {
            // The value is formatted with the view model's DoubleFormat, so a culture change needs
            // this to run again.
            txtLast.Text = Common.UI.Helpers.FormatHelper.FormatDouble(m_PositionViewModel.Last, ViewModel.DoubleFormat);
        }

        private BuySell GetBuySell()
        {
            // This goes by the selected item's value, so it stays right after a layout has removed
            // an item. An index of -1 for no selection is read as Sell.
            int selectedIndex = rgpBuySell.SelectedIndex;
            return selectedIndex < 0 ? BuySell.Sell : (BuySell)rgpBuySell.Properties.Items[selectedIndex].Value;
        }

        /// <summary>
        /// Example with SellVisible false: the items are [Buy, Sell], Buy stays, Sell is removed,
        /// one item is left and Buy is selected. Example with BuyVisible false: Buy is removed, so
        /// the selected item is no longer in the list and the selection becomes -1.
        /// </summary>
        private void ApplyLayoutToBuySell(MarginCalculatorLayout layout)
        {
            if (rgpBuySell.Properties.Items.Count == 0)
                return;

            RadioGroupItem buyRadioGroupItem = rgpBuySell.Properties.Items[0];
            ApplyToRadioGroupItem(buyRadioGroupItem, layout.PositionControlRadioGroup.BuyEnabled,
                layout.PositionControlRadioGroup.BuyVisible);

            RadioGroupItem selectedRadioGroupItem = buyRadioGroupItem;

            // This check runs after Buy may have been removed, so the count reflects that removal.
            if (SellRadioGroupItemVisible)
            {
                RadioGroupItem sellRadioGroupItem = rgpBuySell.Properties.Items[1];
                ApplyToRadioGroupItem(sellRadioGroupItem, layout.PositionControlRadioGroup.SellEnabled,
                    layout.PositionControlRadioGroup.SellVisible);

                selectedRadioGroupItem = m_PositionViewModel.BuySell == BuySell.Buy
                    ? buyRadioGroupItem
                    : sellRadioGroupItem;
            }

            SetSelectedBuySell(selectedRadioGroupItem);
        }

        /// <summary>
        /// This is true only while both items are still in the radio group.
        /// </summary>
        private bool SellRadioGroupItemVisible
        {
            get { return rgpBuySell.Properties.Items.Count > 1; }
        }

        /// <summary>
        /// Enabled is set even on an item that is removed right afterwards. Hiding an item means
        /// removing it from Items.
        /// </summary>
        private void ApplyToRadioGroupItem(RadioGroupItem item, bool enabled, bool visible)
        {
            item.Enabled = enabled;
            if (!visible)
                rgpBuySell.Properties.Items.Remove(item);
        }

        private void UpdateSellBuyRadioGroupItmDescription()
        {
            // Descriptions are refreshed only while both items remain. After a layout removes one,
            // the remaining item keeps its earlier text.
            if (rgpBuySell.Properties.Items.Count == 2)
            {
                rgpBuySell.Properties.Items[0].Description = m_LanguageService.GetString("lbl.buy");
                rgpBuySell.Properties.Items[1].Description = m_LanguageService.GetString("lbl.sell");
            }
        }

        #region Control Event Handlers

        private void cboTenor_EditValueChanged(object sender, LookUpDateEventArgs e)
        {
            // In LookUp mode a TenorData is sent, and in Date mode the date editor's value is sent
            // as a DateTime. Any other mode is ignored.
            switch (e.EditMode)
            {
                case LookUpDateEditMode.LookUp:
                    ViewModel.OnTenorSelected(Index,
                        LookUpEditBindingHelper.GetEditValue<TenorData>(cboTenor.LookUpEdit));
                    break;
                case LookUpDateEditMode.Date:
                    ViewModel.OnTenorSelected(Index, Convert.ToDateTime(cboTenor.DateEdit.EditValue));
                    break;
            }
        }

        private void cboType_EditValueChanged(object sender, EventArgs e)
        {
            ViewModel.OnTypeSelected(Index, LookUpEditBindingHelper.GetEditValue<TypeData>(cboType));
        }

        private void spnStrike_EditValueChanged(object sender, EventArgs e)
        {
            // The spin editor's decimal value is converted to double for the view model.
            ViewModel.OnStrikeSelected(Index, Convert.ToDouble(spnStrike.EditValue));
        }

        private void rgpBuySell_SelectedIndexChanged(object sender, EventArgs e)
        {
            ViewModel.OnBuySellSelected(Index, GetBuySell());
        }

        private void spnQty_EditValueChanged(object sender, EventArgs e)
        {
            // IsFloatValue is false, so Value holds a whole number of units.
            ViewModel.OnQuantityChanged(Index, Convert.ToInt32(spnQty.Value));
        }

        #endregion

        #region Model Event Handlers

        private delegate void OnPropertyChangedDelegate(string propertyName);

        /// <summary>
        /// When the event is raised off the UI thread, Invoke runs the handler on the UI thread and
        /// waits for it to finish. Otherwise the handler is called directly.
        /// </summary>
        private void m_PositionViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (InvokeRequired)
            {
                Invoke(new OnPropertyChangedDelegate(OnPositionViewModelPropertyChanged), e.PropertyName);
                return;
            }

            OnPositionViewModelPropertyChanged(e.PropertyName);
        }

        /// <summary>
        /// After a Quantity, SelectedType or SelectedTenor change, the strike editor is rebuilt
        /// from StrikeProperties as well. Property names not listed here are ignored.
        /// </summary>
        private void OnPositionViewModelPropertyChanged(string propertyName)
        {
            switch (propertyName)
            {
                case "Strikes":
                    SetupStrikes();
                    break;
                case "Tenors":
                    SetupTenors();
                    break;
                case "Quantity":
                    SetupQuantity();
                    SetupStrikes();
                    break;
                case "SelectedType":
                    SetupSelectedType();
                    SetupStrikes();
                    break;
                case "SelectedTenor":
                    SetupSelectedTenor();
                    SetupStrikes();
                    break;
                case "BuySell":
                    // The item is found by its BuySell value rather than by its position, so this
                    // keeps working after a layout has removed an item.
                    RadioGroupItem radioGroupItm = rgpBuySell.Properties.Items.GetItemByValue(m_PositionViewModel.BuySell);
                    SetSelectedBuySell(radioGroupItm);
                    break;
                case "Last":
                    SetupLast();
                    break;
                case "TenorEditMode":
                    UpdateTenorEditMode();
                    break;
            }
        }

        /// <summary>
        /// The view model's tenors are searched for the entry that matches the current selection in
        /// the new mode. If none is found, the editor and the selection stay as they are.
        /// </summary>
        private void UpdateTenorEditMode()
        {
            var tenorEditMode = m_PositionViewModel.TenorEditMode;
            TenorData selectedTenor = m_PositionViewModel.Tenors.GetTenorData(tenorEditMode,
                m_PositionViewModel.SelectedTenor);
            if (selectedTenor != null)
            {
                LookUpEditBindingHelper.SetupTenorsLookUpDateEdit(cboTenor, m_PositionViewModel.Tenors, selectedTenor,
                    tenorEditMode, cboTenor_EditValueChanged);
                // The rebuilt selection is reported to the view model explicitly, because the
                // editor's handler is not called here.
                ViewModel.OnTenorSelected(Index, selectedTenor);
            }
        }

        #endregion

        /// <summary>
        /// UpdateTenorsLocalization runs before SetupTenors so that the rebuilt tenor editor shows
        /// the relocalized captions. SetupStrikes also resets the strike to its default value.
        /// </summary>
        private void LanguageService_CultureChanged(object sender, EventArgs e)
        {
            SetupTypes();
            SetupLast();
            SetupStrikes();
            ViewModel.UpdateTenorsLocalization(Index);
            SetupTenors();
            SetupTenorFormatting();
            UpdateSellBuyRadioGroupItmDescription();
        }

        #endregion

        #region Designer
        
        /// <summary>
        /// Unsubscribing from CultureChanged stops a longer-lived language service from keeping a
        /// disposed control referenced and calling back into it.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();

                if (m_LanguageService != null)
                    m_LanguageService.CultureChanged -= LanguageService_CultureChanged;
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.spnStrike = new DevExpress.XtraEditors.SpinEdit();
            this.spnQty = new DevExpress.XtraEditors.SpinEdit();
            this.rgpBuySell = new DevExpress.XtraEditors.RadioGroup();
            this.cboType = new DevExpress.XtraEditors.LookUpEdit();
            this.txtLast = new DevExpress.XtraEditors.TextEdit();
            this.cboTenor = new EvtaTro.Tools.Common.UI.DevEx.Controls.LookUpDateEditControl();
            ((System.ComponentModel.ISupportInitialize)(this.spnStrike.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnQty.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.rgpBuySell.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboType.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtLast.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // spnStrike
            // 
            this.spnStrike.Location = new System.Drawing.Point(337, 3);
            this.spnStrike.Name = "spnStrike";
            this.spnStrike.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.spnStrike.Size = new System.Drawing.Size(80, 20);
            this.spnStrike.TabIndex = 3;
            this.spnStrike.EditValueChanged += new System.EventHandler(this.spnStrike_EditValueChanged);
            // 
            // spnQty
            // 
            this.spnQty.EditValue = new decimal(new int[] {
            0,
            0,
            0,
            0});
            this.spnQty.Location = new System.Drawing.Point(130, 3);
            this.spnQty.Name = "spnQty";
            this.spnQty.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.spnQty.Properties.IsFloatValue = false;
            this.spnQty.Properties.Mask.EditMask = "N00";
            this.spnQty.Properties.MaxValue = new decimal(new int[] {
            9999,
            0,
            0,
            0});
            this.spnQty.Size = new System.Drawing.Size(61, 20);
            this.spnQty.TabIndex = 1;
            this.spnQty.EditValueChanged += new System.EventHandler(this.spnQty_EditValueChanged);
            // 
            // rgpBuySell
            // 
            this.rgpBuySell.AutoSizeInLayoutControl = true;
            this.rgpBuySell.Location = new System.Drawing.Point(3, 3);
            this.rgpBuySell.MaximumSize = new System.Drawing.Size(110, 30);
            this.rgpBuySell.MinimumSize = new System.Drawing.Size(110, 20);
            this.rgpBuySell.Name = "rgpBuySell";
            this.rgpBuySell.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.rgpBuySell.Properties.Appearance.Options.UseBackColor = true;
            this.rgpBuySell.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.rgpBuySell.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.rgpBuySell.Size = new System.Drawing.Size(110, 23);
            this.rgpBuySell.TabIndex = 0;
            this.rgpBuySell.SelectedIndexChanged += new System.EventHandler(this.rgpBuySell_SelectedIndexChanged);
            // 
            // cboType
            // 
            this.cboType.Location = new System.Drawing.Point(435, 3);
            this.cboType.Name = "cboType";
            this.cboType.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboType.Size = new System.Drawing.Size(65, 20);
            this.cboType.TabIndex = 4;
            // 
            // txtLast
            // 
            this.txtLast.EditValue = "0,0000";
            this.txtLast.Location = new System.Drawing.Point(518, 3);
            this.txtLast.Name = "txtLast";
            this.txtLast.Properties.AppearanceReadOnly.BackColor = System.Drawing.Color.White;
            this.txtLast.Properties.AppearanceReadOnly.BorderColor = System.Drawing.Color.Black;
            this.txtLast.Properties.AppearanceReadOnly.ForeColor = System.Drawing.Color.Black;
            this.txtLast.Properties.AppearanceReadOnly.Options.UseBackColor = true;
            this.txtLast.Properties.AppearanceReadOnly.Options.UseBorderColor = true;
            this.txtLast.Properties.AppearanceReadOnly.Options.UseForeColor = true;
            this.txtLast.Properties.AppearanceReadOnly.Options.UseTextOptions = true;
            this.txtLast.Properties.AppearanceReadOnly.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.txtLast.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            this.txtLast.Properties.ReadOnly = true;
            this.txtLast.Size = new System.Drawing.Size(65, 20);
            this.txtLast.TabIndex = 78;
            this.txtLast.TabStop = false;
            // 
            // cboTenor
            // 
            this.cboTenor.Location = new System.Drawing.Point(209, 0);
            this.cboTenor.Name = "cboTenor";
            this.cboTenor.EditorSize = new System.Drawing.Size(110, 20);
            this.cboTenor.TabIndex = 2;
            this.cboTenor.EditValueChanged += new System.EventHandler<EvtaTro.Tools.Common.UI.Data.LookUpDateEventArgs>(this.cboTenor_EditValueChanged);
            // 
            // PositionControl
            // 
            this.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.cboTenor);
            this.Controls.Add(this.txtLast);
            this.Controls.Add(this.cboType);
            this.Controls.Add(this.spnStrike);
            this.Controls.Add(this.spnQty);
            this.Controls.Add(this.rgpBuySell);
            this.Name = "PositionControl";
            this.Size = new System.Drawing.Size(588, 28);
            ((System.ComponentModel.ISupportInitialize)(this.spnStrike.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnQty.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.rgpBuySell.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboType.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtLast.Properties)).EndInit();
            this.ResumeLayout(false);

        }
        private System.ComponentModel.IContainer components;
        private SpinEdit spnStrike;
        private SpinEdit spnQty;
        private RadioGroup rgpBuySell;
        private LookUpEdit cboType;
        private TextEdit txtLast;
        private Common.UI.DevEx.Controls.LookUpDateEditControl cboTenor;

        #endregion

        #region Protected Fields

        /// <summary>
        /// This is set in SetupPositionViewModel and stays null until Setup has run.
        /// </summary>
        private PositionViewModel m_PositionViewModel;

        #endregion

        #region Private Fields

        private ILanguageService m_LanguageService;

        #endregion
    }
}
