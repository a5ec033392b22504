/*
 * Base DevExpress user control for tool screens that holds the language, style and trader
 * services, a view model and a waiting animation for derived controls. Setting StyleService builds
 * a StyleHelper, applies styles, creates a style object of StyleType and then calls ResetStyle.
 * OnLoaded marks the control loaded, subscribes to culture changes and raises Loaded.
 * OnExecuteClick applies the culture, may ask for confirmation, then runs the view model's
 * ExecuteOrders with the control disabled and the wait animation running. Dispose releases the
 * view model and the culture subscription.
 */
using System;
using System.Text;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using EvtaTro.Tools.Common.UI.Controls;
using EvtaTro.Tools.Common.Interfaces;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.ViewModel;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    // EvtaTro Tools DevExpress Basic User Control
    public class EvtaTroToolsUserControl : XtraUserControl, IEvtaTroToolsUserControl
    {
        private IStyleService m_StyleService;
        private StyleHelper m_StyleHelper;
        /// <summary>
        /// Created by the StyleService setter from StyleType and null until then, so Style returns
        /// null before the service is set, and GetStyle throws when unboxing that null to a value
        /// type.
        /// </summary>
        private object m_Style;
        /// <summary>
        /// Set only through OnViewModelCreated and disposed together with this control.
        /// </summary>
        private ViewModelBase m_ViewModel;

        /// <summary>
        /// Volatile so a write from OnBeforeClose is seen by code reading it on other threads; this
        /// class only sets it.
        /// </summary>
        protected volatile bool isControlClosing;
        /// <summary>
        /// Each blank array holds one placeholder entry built from empty text, zero or minimum
        /// values, or the Unknown type.
        /// </summary>
        protected SymbolData[] m_blankSymbol;
        protected TenorData[] m_blankTenor;
        protected StrikeData[] m_blankStrike;
        protected TypeData[] m_blankType;
        protected String[] m_blankDataString;

        protected EvtaTroToolsUserControl(ILanguageService languageService)
        {
            LanguageService = languageService;
            m_blankSymbol = new SymbolData[] { new SymbolData("", 0) };
            m_blankDataString = new String[] { "" };
            m_blankTenor = new TenorData[] { new TenorData("", DateTime.MinValue) };
            m_blankStrike = new StrikeData[] { new StrikeData(0, 0) };
            // The type placeholder needs the language service, so it uses the constructor
            // argument, which is also stored in LanguageService.
            m_blankType = new TypeData[] { new TypeData(languageService, Types.Unknown) };
        }

        public bool IsLoaded { get; private set; }

        public event EventHandler Loaded;

        /// <summary>
        /// This property and the three below throw unless overridden; StyleType is read by the
        /// StyleService setter, and WaitControl is read by ShowWorking, HideWorking and
        /// ForceHideWorking.
        /// </summary>
        public virtual string MenuCommandText
        {
            get { throw new NotImplementedException(); }
        }

        public virtual string ConfigurationSectionName
        {
            get { throw new NotImplementedException(); }
        }

        public virtual Type StyleType
        {
            get { throw new NotImplementedException(); }
        }

        protected virtual WaitingControl WaitControl
        {
            get { throw new NotImplementedException(); }
        }
        
        protected virtual void ResetStyle()
        {
            // Default implementation does nothing
        }

        public virtual void Reload()
        {
            // Default implementation does nothing
        }

        protected override void OnLoad(EventArgs e)
        {
            // Localizer.Active is DevExpress's static localizer, so each load replaces it for
            // every editor in the process, not only this control's.
            base.OnLoad(e);

            // Initialise localise of text in DevExpress controls
            Localizer.Active = new EditorsLocalizer(LanguageService);
        }

        /// <summary>
        /// This class never calls OnLoaded itself, so IsLoaded and the Loaded event depend on a
        /// derived class calling it.
        /// </summary>
        protected virtual void OnLoaded()
        {
            IsLoaded = true;

            if (LanguageService != null)
            {
                // Removing before adding leaves exactly one subscription even if OnLoaded runs
                // more than once.
                LanguageService.CultureChanged -= m_LanguageService_CultureChanged;
                LanguageService.CultureChanged += m_LanguageService_CultureChanged;
            }

            // Raise the loaded event
            if (Loaded != null)
                Loaded(this, EventArgs.Empty);
        }

        public void HideContents()
        {
            // Invoke blocks until the UI thread has changed visibility, unlike ShowWorking and
            // HideWorking, which post with BeginInvoke and return at once.
            if (InvokeRequired)
            {
                Invoke(new Action<bool>(SetControlsVisibility), new object[] { false });
                return;
            }

            SetControlsVisibility(false);
        }

        public void ShowContents()
        {
            if (InvokeRequired)
            {
                Invoke(new Action<bool>(SetControlsVisibility), new object[] { true });
                return;
            }

            SetControlsVisibility(true);
        }

        public IEvtaTroTraderService EvtaTroTraderService { protected get; set; }

        public ILanguageService LanguageService { get; }

        private void m_LanguageService_CultureChanged(object sender, EventArgs e)
        {
            UpdateOnCultureChange();
        }

        public IStyleService StyleService
        {
            protected get
            {
                return m_StyleService;
            }
            set
            {
                m_StyleService = value;
                // The value must not be null, since CreateStyle is called on it. The order
                // matters: styles are applied, the style object is created from StyleType, and
                // only then does ResetStyle run, so overrides can read the new style.
                m_StyleHelper = new StyleHelper(m_StyleService);
                m_StyleHelper.ApplyStyles(this);

                // Create the corresponding style
                m_Style = m_StyleService.CreateStyle(StyleType);

                // Call overridden virtual method
                ResetStyle();
            }
        }

        public IStyle Style
        {
            get { return (IStyle)m_Style; }
        }
        
        public virtual void OnBeforeClose()
        {
            isControlClosing = true;
        }

        /// <summary>
        /// Must run before OnExecuteClick, which calls ExecuteOrders on the stored view model.
        /// </summary>
        protected void OnViewModelCreated(ViewModelBase viewModel)
        {
            if (viewModel == null)
                throw new ArgumentNullException("viewModel");

            // Save the view model
            m_ViewModel = viewModel;
        }

        protected void OnExecuteClick()
        {
            // Apply culture as the user control doesn't always get the culture validated event
            if (LanguageService != null)
                LanguageService.ApplyCulture();

            // The dialog appears only when the configuration value is true, because && skips
            // GetShowMessageResult otherwise; a No answer returns before any work starts.
            if (ConfigurationHelper.GetValue<bool>("showExecuteConfirmationMessage") && GetShowMessageResult() == DialogResult.No)
                return;

            // The finally block stops the animation and re-enables the control even if
            // ExecuteOrders throws; the exception still propagates.
            try
            {
                ShowWorking();
                m_ViewModel.ExecuteOrders();
            }
            finally
            {
                HideWorking();
            }
        }

        protected TStyle GetStyle<TStyle>()
        {
            return (TStyle)m_Style;
        }

        protected StyleHelper StyleHelper
        {
            get { return m_StyleHelper; }
        }

        protected void ShowWorking()
        {
            // StartAnimation marshals itself to the UI thread, so it runs before the thread check.
            // EnableControls is posted with BeginInvoke, so off the UI thread the control may
            // still be enabled when this returns.
            WaitControl.StartAnimation();

            if (InvokeRequired)
            {
                BeginInvoke(new Action<bool>(EnableControls), new object[] { false });
                return;
            }
            
            EnableControls(false);
        }

        protected void HideWorking()
        {
            WaitControl.StopAnimation();

            if (InvokeRequired)
            {
                BeginInvoke(new Action<bool>(EnableControls), new object[] { true });
                return;
            }

            EnableControls(true);
        }

        protected void ForceHideWorking()
        {
            // Disposing the wait control clears its running flag, so its animation thread leaves
            // the loop after the current sleep.
            WaitControl.Dispose();
        }

        protected static void ShowMessage(String message, String caption)
        {
            MessageBox.Show(message, caption, MessageBoxButtons.OK);
        }

        private DialogResult GetShowMessageResult()
        {
            return MessageBox.Show(LanguageService.GetString("tools.risk.message.executetext"), LanguageService.GetString("tools.risk.message.executecaption"), MessageBoxButtons.YesNo, MessageBoxIcon.Question);
        }

        private void SetControlsVisibility(bool visible)
        {
            // Only direct children change; the control itself stays visible.
            foreach (Control control in Controls)
                control.Visible = visible;
        }

        private void EnableControls(bool enable)
        {
            // Disabling the user control also blocks input to all of its child controls.
            Enabled = enable;
        }

        protected virtual void UpdateOnCultureChange()
        {
            // Default implementation does nothing
        }

        protected override void Dispose(bool disposing)
        {
            // Make sure we dispose the View Model as soon as this control is disposed
            if (disposing)
            {
                // This cleanup runs only on explicit disposal (disposing true), and removing the
                // culture handler stops the language service from calling back into this control.
                if (m_ViewModel != null)
                    m_ViewModel.Dispose();

                // Un-subscribe to the CultureChanged event
                if (LanguageService != null)
                    LanguageService.CultureChanged -= m_LanguageService_CultureChanged;
            }

            base.Dispose(disposing);
        }
    }
}
