/*
 * Hosts a strip of filter editors (date, volatility, instruments, tenors, trades, risk data types,
 * offices and customers) and republishes any user change as a FilterChanged event that carries the
 * full current HeaderFilter. Callers first fill the lists through the Load methods, which keep the
 * arrays so that a later culture change can rewrite each item's DisplayText in place and rebind
 * the editor. Every editor's change handler funnels into OnFilterChanged, which stays silent while
 * m_UpdatesSuspended is set. LoadDate, LoadVolatility and SynchronizeWith set that flag, so values
 * pushed in from code, or copied from another pane, do not raise the event again.
 */
using System;
using System.Windows.Forms;

using DevExpress.XtraEditors.Controls;

using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.RiskManager.Model.Data;
using EvtaTro.Tools.RiskManager.View.Data;

namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls.UpperPane
{
    public partial class UpperPane : UserControl
    {
        /// <summary>
        /// Drives the visibility of cboTrades through the AllowTradesSelection setter; the
        /// constructor sets it to false, hiding the combo.
        /// </summary>
        private bool m_AllowTradesSelection;
        /// <summary>
        /// Drives the visibility of cboRiskDataTypes through the AllowRiskDataTypeSelection setter;
        /// the constructor sets it to false.
        /// </summary>
        private bool m_AllowRiskDataTypesSelection;

        /// <summary>
        /// While true, OnFilterChanged returns early and FilterChanged is not raised. This is a
        /// plain bool, not a counter, so suspensions do not nest: the first ResumeUpdates turns
        /// events back on even if an outer caller had also suspended.
        /// </summary>
        private bool m_UpdatesSuspended;

        /// <summary>
        /// Each array is the list last passed to its Load method. The Update methods mutate the
        /// same item objects in place on a culture change, so the instances the caller holds see
        /// the new DisplayText too.
        /// </summary>
        private InstrumentData[] instruments;
        private CustomerData[] customers;
        private OfficeData[] offices;
        private TradeData[] trades;
        private RiskDataTypeData[] riskDataTypes;
        private TenorData[] tenors;
        private double volatility;

        /// <summary>
        /// Set by SetLocalization. It is null until then, and every caption and list update is
        /// skipped while it is null.
        /// </summary>
        private ILanguageService m_LanguageService;

        /// <summary>
        /// Raised for each user edit, with the component that changed and a snapshot of every
        /// editor's value built by GetCurrentFilter.
        /// </summary>
        public event EventHandler<FilterChangedEventArgs> FilterChanged;

        /// <summary>
        /// The setter applies the value to the combo at once, so the flag and cboTrades.Visible
        /// cannot drift apart.
        /// </summary>
        public bool AllowTradesSelection
        {
            get
            {
                return m_AllowTradesSelection;
            }
            set
            {
                m_AllowTradesSelection = value;
                OnAllowTradesSelectionUpdated();
            }
        }

        /// <summary>
        /// Same pattern as AllowTradesSelection, but for cboRiskDataTypes.Visible.
        /// </summary>
        public bool AllowRiskDataTypeSelection
        {
            get
            {
                return m_AllowRiskDataTypesSelection;
            }
            set
            {
                m_AllowRiskDataTypesSelection = value;
                OnAllowRiskDataTypeSelectionUpdated();
            }
        }

        /// <summary>
        /// Write-only pass-through to the date control. It does nothing while spnDate is null.
        /// </summary>
        public bool AllowOldDatesToBeSelected
        {
            set
            {
                if (spnDate != null)
                {
                    spnDate.AllowOldDatesToBeSelected = value;
                }
            }
        }

        private void OnAllowTradesSelectionUpdated()
        {
            cboTrades.Visible = m_AllowTradesSelection;
        }

        private void OnAllowRiskDataTypeSelectionUpdated()
        {
            cboRiskDataTypes.Visible = m_AllowRiskDataTypesSelection;
        }

        /// <summary>
        /// InitializeComponent must run first, because every later step touches the
        /// designer-created editors.
        /// </summary>
        public UpperPane()
        {
            InitializeComponent();
            
            // Both check boxes start hidden. No code here shows them again, although their values
            // are still synchronized and chkLast is still read into the filter.
            chkPending.Visible = false;
            chkLast.Visible = false; 

            // The spin range is set before the handlers are attached, so this setup cannot reach
            // OnFilterChanged.
            SetupVolatilitySpin();

            // Going through the properties, rather than the fields, also hides cboTrades and
            // cboRiskDataTypes.
            AllowTradesSelection = false;
            AllowRiskDataTypeSelection = false;

            // From here on, every editor change routes to OnFilterChanged.
            SubscribeToEvents();

            // The pane starts disabled until the owner calls EnableControls(true). This disables
            // only the combos, the volatility spin and the date control; the account selector and
            // the check boxes stay as they are.
            EnableControls(false);
        }

        #region Load methods

        /// <summary>
        /// Stores the list for later relabelling, then hands the list, the initial selection and
        /// the change handler to the binding helper. Unlike LoadDate, it does not suspend updates.
        /// </summary>
        public void LoadTrades(TradeData[] trades, TradeData selectedTrade)
        {
            this.trades = trades;
            cboTrades.SetupLookUpEdit(trades, selectedTrade, cboTrades_EditValueChanged);
        }

        public void LoadInstruments(InstrumentData[] instruments, InstrumentData selectedInstrument)
        {
            this.instruments = instruments;
            cboInstruments.SetupLookUpEdit(instruments, selectedInstrument, cboInstruments_EditValueChanged);
        }

        public void LoadRiskDataTypes(RiskDataTypeData[] riskDataTypes, RiskDataTypeData selectedRiskDataType)
        {
            this.riskDataTypes = riskDataTypes;
            cboRiskDataTypes.SetupLookUpEdit(riskDataTypes, selectedRiskDataType, cboRiskDataTypes_EditValueChanged);
        }

        /// <summary>
        /// Offices and customers both live in the AccountSelectorControl, so they are loaded
        /// through its own setup methods, each with the matching change handler.
        /// </summary>
        public void LoadOffices(OfficeData[] offices, OfficeData selectedOffice)
        {
            this.offices = offices;
            accCustomers.SetupOffices(offices, selectedOffice, cboOffices_EditValueChanged);
        }

        public void LoadCustomers(CustomerData[] customers, CustomerData selectedCustomer)
        {
            this.customers = customers;
            accCustomers.SetupCustomers(customers, selectedCustomer, cboCustomers_EditValueChanged);
        }

        public void LoadTenors(TenorData[] tenors, TenorData selectedTenor)
        {
            this.tenors = tenors;
            cboTenors.SetupLookUpEdit(tenors, selectedTenor, cboTenors_EditValueChanged);
        }

        /// <summary>
        /// The date is written while updates are suspended, so the caller's own value does not come
        /// back to it as a FilterChanged event. The finally block clears the flag even if the
        /// assignment throws.
        /// </summary>
        public void LoadDate(DateTime dateTime)
        {
            try
            {
                SuspendUpdates();

                spnDate.DateEdit.DateTime = dateTime;
            }
            finally
            {
                ResumeUpdates();
            }
        }

        /// <summary>
        /// Stores the value and shows it in the spin. Convert.ToDecimal throws OverflowException
        /// for NaN, infinity or values beyond decimal range; the finally block still resumes
        /// updates.
        /// </summary>
        public void LoadVolatility(double volatility)
        {
            try
            {
                SuspendUpdates();
                this.volatility = volatility;
                spnVolatility.Value = Convert.ToDecimal(volatility);
            }
            finally
            {
                ResumeUpdates();
            }
        }

        #endregion

        #region Localization

        /// <summary>
        /// Stores the service, subscribes to CultureChanged and applies captions at once. List
        /// texts are not relabelled here; that happens only on a later culture change. Each call
        /// adds another subscription, and Dispose removes only the one for the service stored last.
        /// </summary>
        public void SetLocalization(ILanguageService languageService)
        {
            m_LanguageService = languageService;

            if (m_LanguageService != null)
            {
                m_LanguageService.CultureChanged += languageService_CultureChanged;
                UpdateCaptions();
            }
        }

        /// <summary>
        /// Runs when the culture changes. The spin and its children are repainted so the number is
        /// redrawn under the new culture. Captions and every list are then relabelled; each Update
        /// method skips its list if it was never loaded.
        /// </summary>
        private void languageService_CultureChanged(object sender, EventArgs e)
        {
            spnVolatility.Invalidate(true);
            UpdateCaptions();
            UpdateInstruments();
            UpdateOffices();
            UpdateCustomers();
            UpdateTrades();
            UpdateRiskDataTypes();
            UpdateTenors();
        }

        /// <summary>
        /// Resource keys are looked up through the language service. There is no fallback when the
        /// service is null, so the designer placeholder texts stay.
        /// </summary>
        private void UpdateCaptions()
        {
            if (m_LanguageService != null)
            {
                lblVolatility.Text = m_LanguageService.GetString("label.volatility.plus.minus.titlecase");
                chkLast.Properties.Caption = m_LanguageService.GetString("lbl.last");
                chkPending.Properties.Caption = m_LanguageService.GetString("lbl.pending");
            }
        }

        /// <summary>
        /// Maps each instrument enum value to its localized text. Values not listed in the switch
        /// keep their current DisplayText.
        /// </summary>
        private void UpdateInstruments()
        {
            if ((m_LanguageService != null) && (instruments != null))
            {
                foreach (InstrumentData instrumentData in instruments)
                {
                    switch (instrumentData.Value)
                    {
                        case Instrument.All:
                            {
                                instrumentData.DisplayText = m_LanguageService.GetString("label.all.trades.uppercase.titlecase");
                                break;
                            }
                        case Instrument.Calls:
                            {
                                instrumentData.DisplayText = m_LanguageService.GetString("lbl.calls");
                                break;
                            }
                        case Instrument.Cash:
                            {
                                instrumentData.DisplayText = m_LanguageService.GetString("lbl.cash");
                                break;
                            }
                        case Instrument.CashAndCalls:
                            {
                                instrumentData.DisplayText = m_LanguageService.GetString("label.cash.plus.calls.titlecase");
                                break;
                            }
                        case Instrument.CashAndPuts:
                            {
                                instrumentData.DisplayText = m_LanguageService.GetString("label.cash.plus.puts.titlecase");
                                break;
                            }
                        case Instrument.Options:
                            {
                                instrumentData.DisplayText = m_LanguageService.GetString("title.options");
                                break;
                            }
                        case Instrument.Puts:
                            {
                                instrumentData.DisplayText = m_LanguageService.GetString("lbl.puts");
                                break;
                            }
                    }
                }

                // The combo is rebound with the same selection so it shows the new texts. If
                // nothing is selected, the items are relabelled but the combo is not set up again.
                if (cboInstruments != null)
                {
                    InstrumentData instrumentData = cboInstruments.GetEditValue<InstrumentData>();

                    if (instrumentData != null)
                    {
                        cboInstruments.SetupLookUpEdit(instruments, instrumentData, cboInstruments_EditValueChanged);
                    }
                }
            }
        }

        /// <summary>
        /// Entries with value -99 or -1 get localized texts from their keys. Every other customer
        /// shows its numeric value, for example 1042 becomes "1042".
        /// </summary>
        private void UpdateCustomers()
        {
            if ((m_LanguageService != null) && (customers != null))
            {
                foreach (CustomerData customerData in customers)
                {
                    switch (customerData.Value)
                    {
                        case -99:
                            {
                                customerData.DisplayText = m_LanguageService.GetString("title.customer.with.dots");
                                break;
                            }
                        case -1:
                            {
                                customerData.DisplayText = m_LanguageService.GetString("label.all.customers.uppercase.titlecase");
                                break;
                            }
                        default:
                            {
                                customerData.DisplayText = customerData.Value.ToString();
                                break;
                            }
                    }
                }

                // Rebinds only when a customer is currently selected, keeping that selection.
                if (accCustomers != null)
                {
                    CustomerData customerData = accCustomers.GetCustomerEditValue();
                    
                    if (customerData != null)
                    {
                        accCustomers.SetupCustomers(customers, customerData, cboCustomers_EditValueChanged);
                    }
                }
            }
        }

        /// <summary>
        /// Same scheme as UpdateCustomers, except that demo offices get a localized suffix after a
        /// space: a demo office 1234 shows "1234 " followed by the "lbl.demo.account.suffix" text.
        /// </summary>
        private void UpdateOffices()
        {
            if ((m_LanguageService != null) && (offices != null))
            {
                foreach (OfficeData officeData in offices)
                {
                    switch (officeData.Value)
                    {
                        case -99:
                            {
                                officeData.DisplayText = m_LanguageService.GetString("title.office.with.dots");
                                break;
                            }
                        case -1:
                            {
                                officeData.DisplayText = m_LanguageService.GetString("lbl.all");
                                break;
                            }
                        default:
                            {
                                if (officeData.IsDemo)
                                {
                                    officeData.DisplayText = officeData.Value + " " + m_LanguageService.GetString("lbl.demo.account.suffix");
                                }
                                else
                                {
                                    officeData.DisplayText = officeData.Value.ToString();
                                }
                                break;
                            }
                    }
                }

                // Rebinds offices only when one is selected, keeping the current office.
                if (accCustomers != null)
                {
                    OfficeData officeData = accCustomers.GetOfficeEditValue();

                    if (officeData != null)
                    {
                        accCustomers.SetupOffices(offices, officeData, cboOffices_EditValueChanged);
                    }
                }
            }
        }

        /// <summary>
        /// Maps each Trade enum value to its localized text. Unlisted values keep their text, and
        /// the combo is rebound only when a trade is selected.
        /// </summary>
        private void UpdateTrades()
        {
            if ((m_LanguageService != null) && (trades != null))
            {
                foreach (TradeData tradeData in trades)
                {
                    switch (tradeData.Value)
                    {
                        case Trade.Actual:
                            {
                                tradeData.DisplayText = m_LanguageService.GetString("label.actual.titlecase");
                                break;
                            }
                        case Trade.ActualAndSimulated:
                            {
                                tradeData.DisplayText = m_LanguageService.GetString("label.actual.and.simulated.titlecase");
                                break;
                            }
                        case Trade.Combined:
                            {
                                tradeData.DisplayText = m_LanguageService.GetString("label.combined.titlecase");
                                break;
                            }
                        case Trade.CombinedActual:
                            {
                                tradeData.DisplayText = m_LanguageService.GetString("label.combined.and.actual.titlecase");
                                break;
                            }
                        case Trade.CombinedActualSimulated:
                            {
                                tradeData.DisplayText = m_LanguageService.GetString("label.combined.actual.and.simulated.titlecase");
                                break;
                            }
                        case Trade.CombinedSimulated:
                            {
                                tradeData.DisplayText = m_LanguageService.GetString("label.combined.and.simulated.titlecase");
                                break;
                            }
                        case Trade.Simulated:
                            {
                                tradeData.DisplayText = m_LanguageService.GetString("label.simulated.titlecase");
                                break;
                            }
                    }
                }

                if (cboTrades != null)
                {
                    TradeData tradeData = cboTrades.GetEditValue<TradeData>();

                    if (tradeData != null)
                    {
                        cboTrades.SetupLookUpEdit(trades, tradeData, cboTrades_EditValueChanged);
                    }
                }
            }
        }

        /// <summary>
        /// Relabels the three RiskDataType values, then rebinds the combo if it has a selection.
        /// </summary>
        private void UpdateRiskDataTypes()
        {
            if ((m_LanguageService != null) && (riskDataTypes != null))
            {
                foreach (RiskDataTypeData riskDataTypeData in riskDataTypes)
                {
                    switch (riskDataTypeData.Value)
                    {
                        case RiskDataType.Both:
                            {
                                riskDataTypeData.DisplayText = m_LanguageService.GetString("label.combined.full.titlecase");
                                break;
                            }
                        case RiskDataType.Actual:
                            {
                                riskDataTypeData.DisplayText = m_LanguageService.GetString("label.actual.titlecase");
                                break;
                            }
                        case RiskDataType.Simulated:
                            {
                                riskDataTypeData.DisplayText = m_LanguageService.GetString("label.simulated.titlecase");
                                break;
                            }
                    }
                }

                if (cboRiskDataTypes != null)
                {
                    RiskDataTypeData riskDataTypeData = cboRiskDataTypes.GetEditValue<RiskDataTypeData>();

                    if (riskDataTypeData != null)
                    {
                        cboRiskDataTypes.SetupLookUpEdit(riskDataTypes, riskDataTypeData, cboRiskDataTypes_EditValueChanged);
                    }
                }
            }
        }

        /// <summary>
        /// Only entries whose IsRealTenor is false get the localized "all tenors" text. Real tenors
        /// keep whatever DisplayText they were loaded with.
        /// </summary>
        private void UpdateTenors()
        {
            if ((m_LanguageService != null) && (tenors != null))
            {
                for (short i = 0; i < tenors.Length; i++)
                {
                    if (!tenors[i].IsRealTenor)
                    {
                        tenors[i].DisplayText = m_LanguageService.GetString("label.all.tenors.uppercase.titlecase");
                    }
                }

                if (cboTenors != null)
                {
                    TenorData tenorData = cboTenors.GetEditValue<TenorData>();

                    if (tenorData != null)
                    {
                        cboTenors.SetupLookUpEdit(tenors, tenorData, cboTenors_EditValueChanged);
                    }
                }
            }
        }

        #endregion

        #region DropDownControlVisibility

        /// <summary>
        /// Both visibility calls forward to the shared AccountSelectorControl, which holds the
        /// office and customer drop-downs.
        /// </summary>
        public void SetComboCustomersVisible(bool visible)
        {
            accCustomers.CustomerDropDownVisible = visible;
        }

        public void SetComboOfficesVisible(bool visible)
        {
            accCustomers.OfficeDropDownVisible = visible;
        }

        #endregion

        /// <summary>
        /// Copies the value of just the one component that changed in another pane into this pane,
        /// so that linked panes stay in step. Updates are suspended around the copy, so the
        /// assignment does not raise this pane's FilterChanged; otherwise two panes wired to each
        /// other would echo changes back and forth. Private editors of the other instance are
        /// reachable because both are UpperPane. Component values not listed in the switch copy
        /// nothing but still suspend and resume.
        /// </summary>
        public void SynchronizeWith(UpperPane upperPane, HeaderFilterComponent changedComponent)
        {
            SuspendUpdates();

            switch (changedComponent)
            {
                case HeaderFilterComponent.Customer:
                    {
                        accCustomers.CustomerEditValue = upperPane.accCustomers.CustomerEditValue;
                        break;
                    }
                case HeaderFilterComponent.Office:
                    {
                        accCustomers.OfficeEditValue = upperPane.accCustomers.OfficeEditValue;
                        break;
                    }
                case HeaderFilterComponent.Date:
                    {
                        spnDate.DateEdit.EditValue = upperPane.spnDate.DateEdit.EditValue;
                        break;
                    }
                case HeaderFilterComponent.Instrument:
                    {
                        this.cboInstruments.EditValue = upperPane.cboInstruments.EditValue;
                        break;
                    }
                case HeaderFilterComponent.Last:
                    {
                        this.chkLast.EditValue = upperPane.chkLast.EditValue;
                        break;
                    }
                case HeaderFilterComponent.Tenor:
                    {
                        this.cboTenors.EditValue = upperPane.cboTenors.EditValue;
                        break;
                    }
                case HeaderFilterComponent.Trade:
                    {
                        this.cboTrades.EditValue = upperPane.cboTrades.EditValue;
                        break;
                    }
                case HeaderFilterComponent.Volatility:
                    {
                        this.spnVolatility.EditValue = upperPane.spnVolatility.EditValue;
                        break;
                    }
                case HeaderFilterComponent.Pending:
                    {
                        this.chkPending.EditValue = upperPane.chkPending.EditValue;
                        break;
                    }
                case HeaderFilterComponent.RiskDataType:
                    {
                        this.cboRiskDataTypes.EditValue = upperPane.cboRiskDataTypes.EditValue;
                        break;
                    }
            }

            ResumeUpdates();
        }

        /// <summary>
        /// Central sink for every editor change. It exits while updates are suspended. Otherwise it
        /// snapshots the handler into a local, so an unsubscribe between the null check and the
        /// call cannot leave a null delegate to invoke, and then raises the event.
        /// </summary>
        private void OnFilterChanged(HeaderFilterComponent control)
        {
            if (this.m_UpdatesSuspended)
            {
                return;
            }

            EventHandler<FilterChangedEventArgs> handler = FilterChanged;
            if (handler != null)
            {
                handler(this, new FilterChangedEventArgs(control, this.GetCurrentFilter()));
            }
        }

        /// <summary>
        /// Builds a new filter from the live editor values on every call. Volatility goes from
        /// decimal back to double, so 1.25 in the spin becomes 1.25.
        /// </summary>
        private HeaderFilter GetCurrentFilter()
        {
            return new HeaderFilter
                       {
                           Customer = accCustomers.GetCustomerEditValue(), 
                           Office = accCustomers.GetOfficeEditValue(),
                           Instrument = cboInstruments.GetEditValue<InstrumentData>(),
                           Trade = cboTrades.GetEditValue<TradeData>(),
                           RiskDataType = cboRiskDataTypes.GetEditValue<RiskDataTypeData>(),
                           Tenor = cboTenors.GetEditValue<TenorData>(),
                           IsLastChecked = chkLast.Checked,
                           Date = spnDate.DateTime,
                           Volatility = Convert.ToDouble(spnVolatility.Value),
                           IsPendingChecked = false
                           
                       };
        }

        #region Event handlers

        /// <summary>
        /// Office and customer handlers are attached inside the account selector, which owns those
        /// editors. The date handler is attached to the inner DateEdit of the spin-date control.
        /// </summary>
        private void SubscribeToEvents()
        {
            accCustomers.SubscribeToEditorEvents(cboOffices_EditValueChanged, cboCustomers_EditValueChanged);
            cboInstruments.EditValueChanged += cboInstruments_EditValueChanged;
            cboTrades.EditValueChanged += cboTrades_EditValueChanged;
            cboRiskDataTypes.EditValueChanged += cboRiskDataTypes_EditValueChanged;
            cboTenors.EditValueChanged += cboTenors_EditValueChanged;
            chkLast.EditValueChanged += chkLast_EditValueChanged;
            spnDate.DateEdit.EditValueChanged += DateEdit_EditValueChanged;
            spnVolatility.EditValueChanged += spnVolatility_EditValueChanged;
            chkPending.EditValueChanged += chkPending_CheckedChanged;
        }

        /// <summary>
        /// Volatility runs from -100 to 100, and each spin step changes it by 0.25, so three clicks
        /// up from 0 give 0.75.
        /// </summary>
        private void SetupVolatilitySpin()
        {
            spnVolatility.Properties.MinValue = -100;
            spnVolatility.Properties.MaxValue = 100;
            spnVolatility.Properties.Increment = (decimal) 0.25;
        }

        /// <summary>
        /// Each handler below only tags its change with the matching HeaderFilterComponent and
        /// defers to OnFilterChanged.
        /// </summary>
        private void spnVolatility_EditValueChanged(object sender, EventArgs e)
        {
            OnFilterChanged(HeaderFilterComponent.Volatility);
        }

        private void DateEdit_EditValueChanged(object sender, EventArgs e)
        {
            OnFilterChanged(HeaderFilterComponent.Date);
        }

        private void chkLast_EditValueChanged(object sender, EventArgs e)
        {
            OnFilterChanged(HeaderFilterComponent.Last);
        }

        private void chkPending_CheckedChanged(object sender, EventArgs e)
        {
            OnFilterChanged(HeaderFilterComponent.Pending);
        }

        private void cboTenors_EditValueChanged(object sender, EventArgs e)
        {
            OnFilterChanged(HeaderFilterComponent.Tenor);
        }

        private void cboTrades_EditValueChanged(object sender, EventArgs e)
        {
            OnFilterChanged(HeaderFilterComponent.Trade);
        }

        private void cboInstruments_EditValueChanged(object sender, EventArgs e)
        {
            OnFilterChanged(HeaderFilterComponent.Instrument);
        }

        private void cboRiskDataTypes_EditValueChanged(object sender, EventArgs e)
        {
            OnFilterChanged(HeaderFilterComponent.RiskDataType);
        }

        private void cboCustomers_EditValueChanged(object sender, EventArgs e)
        {
            OnFilterChanged(HeaderFilterComponent.Customer);

        }

        private void cboOffices_EditValueChanged(object sender, EventArgs e)
        {
            OnFilterChanged(HeaderFilterComponent.Office);
        }

        #endregion

        /// <summary>
        /// Only LoadDate, LoadVolatility and SynchronizeWith call this pair.
        /// </summary>
        private void SuspendUpdates()
        {
            m_UpdatesSuspended = true;
        }

        private void ResumeUpdates()
        {
            m_UpdatesSuspended = false;
        }

        /// <summary>
        /// Write-only; hands the service to the date control, or does nothing while spnDate is
        /// null.
        /// </summary>
        public IEvtaTroTraderService EvtaTroTraderService
        {
            set
            {
                if (spnDate != null)
                {
                    spnDate.EvtaTroTraderService = value;
                }
            }
        }

        /// <summary>
        /// The account selector and the two check boxes are not touched here, so they keep their
        /// own enabled state.
        /// </summary>
        public void EnableControls(bool enable)
        {
            cboInstruments.Enabled = enable;
            
            cboTenors.Enabled = enable;
            cboTrades.Enabled = enable;
            cboRiskDataTypes.Enabled = enable;

            spnVolatility.Enabled = enable;
            spnDate.Enabled = enable;
        }

        /// <summary>
        /// Besides disposing the designer components, this unhooks CultureChanged so the language
        /// service no longer holds a reference to this pane and no longer calls into it after
        /// disposal.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }

                if (m_LanguageService != null)
                {
                    m_LanguageService.CultureChanged -= languageService_CultureChanged;
                }
            }
            base.Dispose(disposing);
        }
    }
}
