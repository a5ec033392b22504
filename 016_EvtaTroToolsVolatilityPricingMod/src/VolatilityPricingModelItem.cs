/*
 * Shows one model item as three editors bound to a ModelItemViewModel: a strike lookup, a
 * read-only current value and an editable modified value. Assigning ViewModel fills the controls
 * and subscribes to PropertyChanged. Each later notification is moved onto the UI thread and
 * refreshes only the matching control. User edits flow back through OnStrikeSelected and
 * OnValueChanged. A culture change from the language service rebuilds all three editors, and
 * Dispose detaches both subscriptions.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.VolatilityPricingModel.View.ViewModel;
using DevExpress.XtraEditors;

namespace EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls
    {
    public partial class VolatilityPricingModelItem : XtraUserControl
        {
        /// <summary>
        /// Stays null until ViewModel is assigned; the handlers that react to service events check
        /// for null first.
        /// </summary>
        private ModelItemViewModel m_ViewModel;

        /// <summary>
        /// Guards BindToViewModel so control setup and the PropertyChanged subscription happen at
        /// most once per control.
        /// </summary>
        private bool m_BoundToViewModel;

        private ILanguageService m_LanguageService;

        #region Constructors

        public VolatilityPricingModelItem()
            {
            InitializeComponent();
            // txtCurrent only displays CurrentValue, so it is locked right after the designer
            // builds it.
            SetTxtCurrentReadOnly();
            }

        #endregion

        #region Public Properties

        public ModelItemViewModel ViewModel
            {
            get
                {
                return m_ViewModel;
                }

            set
                {
                m_ViewModel = value;
                // Binding starts on assignment; assigning null stores null and BindToViewModel
                // returns without doing anything.
                BindToViewModel();
                }
            }

        public ILanguageService LanguageService
            {
            set
                {
                m_LanguageService = value;

                if (m_LanguageService != null)
                    {
                    // Removing before adding keeps a single handler when the same service is
                    // assigned more than once; removing a handler that is not attached has no
                    // effect.
                    m_LanguageService.CultureChanged -= m_LanguageService_CultureChanged;

                    m_LanguageService.CultureChanged += m_LanguageService_CultureChanged;
                    }
                }
            }

        #endregion

        #region Private Methods

        private void BindToViewModel()
            {
            if (m_BoundToViewModel)
                {
                return;
                }

            if (m_ViewModel == null)
                {
                return;
                }

            // The controls are filled before subscribing, so every notification arrives after the
            // editors hold initial values.
            SetupControls();

            m_ViewModel.PropertyChanged += m_ViewModel_PropertyChanged;

            m_BoundToViewModel = true;
            }

        private void SetupControls()
            {
            SetupStrikesCombo();

            SetupCurrentTextEdit();

            SetupModifiedSpinEdit();
            }

        private void SetupModifiedSpinEdit()
            {
            // The value goes through FormatDouble with F3 and is parsed back to decimal, so the
            // spin edit holds the same rounded figure the text box shows.
            spnModified.Value = Convert.ToDecimal(EvtaTro.Tools.Common.UI.Helpers.FormatHelper.FormatDouble(m_ViewModel.ModifiedValue, DoubleFormat.F3));

            FormatHelper.SetSpinEditFormat(spnModified, DoubleFormat.F3);

            // Each spin step moves the value by 0.0025, e.g. 0.2 becomes 0.2025; only an upper
            // bound of 100 is set here.
            spnModified.Properties.Increment = Convert.ToDecimal(0.0025);

            spnModified.Properties.MaxValue = Convert.ToDecimal(100d);
            }

        private void SetupCurrentTextEdit()
            {
            txtCurrent.Text = EvtaTro.Tools.Common.UI.Helpers.FormatHelper.FormatDouble(m_ViewModel.CurrentValue, DoubleFormat.F3);
            }

        private void SetupStrikesCombo()
            {
            // The helper receives the strike list, the current selection and
            // cboStrike_EditValueChanged, which it uses for the user-selection callback.
            LookUpEditBindingHelper.SetupStrikesLookUpEdit(cboStrike, m_ViewModel.Strikes, m_ViewModel.SelectedStrike, cboStrike_EditValueChanged);

            SetupStrikesFormat();
            }

        private void SetupStrikesFormat()
            {
            FormatHelper.SetLookUpEditFormat(cboStrike, m_ViewModel.StrikeFormat);
            }

        private void SetTxtCurrentReadOnly()
            {
            TextBoxHelper.SetReadOnly(txtCurrent);
            }

        private void m_LanguageService_CultureChanged(object sender, EventArgs e)
            {
            // A culture change that arrives before any view model is assigned is ignored.
            if (m_ViewModel == null)
                {
                return;
                }

            SetupControls();
            }

        #region View Model Members

        private void m_ViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
            {
            // We need this line because the view model runs the calculations in a background thread.
            // Thus we'll get the event handler invoked in a different tread than the thread where the control
            // was created. WinForms requires us to switch to the right thread manually
            if (InvokeRequired)
                {
                // Invoke is synchronous: the background thread waits until the UI thread has
                // applied the change.
                Invoke(new OnViewModelPropertyChangedDelegate(OnViewModelPropertyChanged), e.PropertyName);
                return;
                }

            OnViewModelPropertyChanged(e.PropertyName);
            }

        private delegate void OnViewModelPropertyChangedDelegate(string propertyName);

        private void OnViewModelPropertyChanged(string propertyName)
            {
            // The font is replaced only when the boldness actually differs, so repeated
            // notifications do not create new Font objects.
            if (propertyName == "IsModifiedValueFontBold" && spnModified.Font.Bold != m_ViewModel.IsModifiedValueFontBold)
                {
                spnModified.Font = new Font(spnModified.Font, m_ViewModel.IsModifiedValueFontBold ? FontStyle.Bold : FontStyle.Regular);
                }

            if (propertyName == "SelectedStrike")
                {
                // The handler is detached during this programmatic update so that setting
                // EditValue does not report the strike back to OnStrikeSelected.
                cboStrike.EditValueChanged -= cboStrike_EditValueChanged;
                cboStrike.EditValue = m_ViewModel.SelectedStrike.Index;
                cboStrike.EditValueChanged += cboStrike_EditValueChanged;
                }

            if (propertyName == "Strikes")
                {
                // A new strike list needs a full rebuild, and that rebuild includes reapplying
                // StrikeFormat.
                SetupStrikesCombo();
                }

            if (propertyName == "StrikeFormat")
                {
                SetupStrikesFormat();
                }

            if (propertyName == "CurrentValue")
                {
                SetupCurrentTextEdit();
                }

            if (propertyName == "ModifiedValue")
                {
                spnModified.Value = Convert.ToDecimal(EvtaTro.Tools.Common.UI.Helpers.FormatHelper.FormatDouble(m_ViewModel.ModifiedValue, DoubleFormat.F3));
                }
            }

        #endregion

        #endregion

        #region Events Handlers

        #region User Controls Events

        private void cboStrike_EditValueChanged(object sender, EventArgs e)
            {
            // Converts the lookup's current selection to StrikeData and hands it to the view
            // model.
            m_ViewModel.OnStrikeSelected(LookUpEditBindingHelper.GetEditValue<StrikeData>(cboStrike));
            }

        private void spnModified_EditValueChanged(object sender, EventArgs e)
            {
            // The spin edit works in decimal, while the view model takes a double.
            m_ViewModel.OnValueChanged((Convert.ToDouble(spnModified.Value)));
            }

        #endregion

        #endregion

        #region Dispose Pattern

        protected override void Dispose(bool disposing)
            {
            // Unhooking from the language service and the view model stops their event lists from
            // keeping this disposed control reachable.
            if(disposing)
                {
                if(components != null)
                    {
                    components.Dispose();
                    }

                if(m_LanguageService != null)
                    {
                    m_LanguageService.CultureChanged -= m_LanguageService_CultureChanged;
                    }

                if(m_ViewModel != null)
                    {
                    m_ViewModel.PropertyChanged -= m_ViewModel_PropertyChanged;
                    }
                }
            
            // Base disposal runs whether disposing is true or false.
            base.Dispose(disposing);
            }

        #endregion
        }
    }
