/*
 * A DevExpress user control shows a grouped panel of numeric inputs bound to the Settings object
 * of a SettingsViewModel. Assigning ViewModel runs a fixed setup sequence: it tags and wires the
 * inputs, creates the bindings, then applies mode, spin setup, labels and caption, and subscribes
 * to view-model and language events. User focus and value changes go from each input to the view
 * model, identified by the tag each control carries. View-model PropertyChanged and
 * SettingsInputChanged events come back to move focus, reformat, or bold an input, and culture
 * changes reload the texts and rebind every input.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.UI.Controls.Settings;
using System.Drawing;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls.Settings
{
    /// <summary>
    /// UserControl for use on the Curve Control
    /// </summary>
    public class SettingsUserControl : XtraUserControl, ISettingsUserControl
    {
        /// <summary>
        /// Current view model, null until ViewModel is first given a non-null value. Most members
        /// dereference it without checking, so they must run only after that assignment.
        /// </summary>
        private SettingsViewModel m_SettingsViewModel;
        /// <summary>
        /// Becomes true only after BindToSettings has created the first bindings. It gates value
        /// forwarding and formatting so that values pushed while bindings are built are not
        /// reported back to the view model.
        /// </summary>
        private bool m_BoundToSettings;
        /// <summary>
        /// Makes SetupInputControls run once, so tags and event handlers are never attached twice
        /// even when ViewModel is assigned repeatedly.
        /// </summary>
        private bool m_InputControlsSetUp;

        /// <summary>
        /// Inputs that receive handlers, mode and spin setup, and that GetInput searches.
        /// txtStrikeInc is included only if StrikeIncrementVisible was true at the first setup, and
        /// the array is never rebuilt afterwards.
        /// </summary>
        private SettingsInput[] m_Inputs;

        private System.ComponentModel.IContainer components;
        private GroupControl fraSettings;
        private LabelControl lblAtM;
        private SettingsInput txtUpperCurve;
        private SettingsInput txtLowerCurve;
        private SettingsInput txtForeign;
        private SettingsInput txtUpperSlope;
        private SettingsInput txtLowerSlope;
        private SettingsInput txtDomestic;
        private SettingsInput txtSpread;
        private SettingsInput txtStrikeInc;
        private SettingsInput txtAtM;
        private SettingsInput txtCrux;
        private LabelControl lblCrux;
        private LabelControl lblCurve;
        private LabelControl lblSlope;
        private LabelControl lblInterest;
        private LabelControl lblUpper;
        private LabelControl lblLower;
        private LabelControl lblForeign;
        private LabelControl lblDomestic;
        private LabelControl lblSpread;
        private LabelControl lblStrikeInc;

        public SettingsUserControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Null assignments are ignored and keep the previous model. Every non-null assignment,
        /// even of the same instance, reruns OnViewModelSet.
        /// </summary>
        public SettingsViewModel ViewModel 
        { 
            get
            {
                return m_SettingsViewModel;
            }
            set
            {
                if (value == null)
                {
                    return;
                }

                m_SettingsViewModel = value;
                
                OnViewModelSet();
            }
        }

        /// <summary>
        /// Reads and writes the caption text colour of the group box frame.
        /// </summary>
        public Color HeaderColor
        {
            get { return fraSettings.AppearanceCaption.ForeColor; }
            set { fraSettings.AppearanceCaption.ForeColor = value; }
        }

        /// <summary>
        /// Enables or disables only the crux input; the other inputs are unaffected.
        /// </summary>
        public bool EnableCrux
        {
            get { return txtCrux.Enabled; }
            set { txtCrux.Enabled = value; }
        }

        /// <summary>
        /// The sender's Tag holds the identifier assigned in SetupInputControls, so the view model
        /// learns which setting gained focus without knowing about the DevExpress control.
        /// </summary>
        private void input_Focused(object sender, EventArgs e)
        {
            var i = (SettingsInput)sender;
            m_SettingsViewModel.OnInputGotFocus((Tools.Common.UI.Controls.Settings.SettingsInput)i.Tag);
        }

        /// <summary>
        /// Changes are dropped until the bindings exist, so values the bindings write into the
        /// controls are not echoed back to the view model as user edits.
        /// </summary>
        private void i_InputValueChanged(object sender, InputValueChangedEventArgs e)
        {
            if (!m_BoundToSettings)
            {
                return;
            }

            var i = (SettingsInput)sender;

            m_SettingsViewModel.OnInputValueChanged((Tools.Common.UI.Controls.Settings.SettingsInput)i.Tag, e.Value);
        }

        /// <summary>
        /// Only two property names are handled. FocusedInput moves keyboard focus only in
        /// FocusedValues mode, and DoubleFormat reapplies the format to the spread and
        /// strike-increment inputs. Any other name is ignored.
        /// </summary>
        private void m_SettingsViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "FocusedInput")
            {
                if (m_SettingsViewModel.SettingsInputMode == SettingsInputMode.FocusedValues)
                {
                    SetFocus(m_SettingsViewModel.FocusedInput);
                }
            }

            if (e.PropertyName == "DoubleFormat")
            {
                SetupFormatting();
            }
        }

        /// <summary>
        /// Delegate type used to re-invoke the handler below on the thread that owns the control.
        /// </summary>
        private delegate void SettingsInputChanged(object sender, SettingsInputChangedEventArgs e);
        /// <summary>
        /// Does nothing before the window handle exists, because Invoke needs one. When raised off
        /// the UI thread it calls itself synchronously through Invoke and returns, so the font
        /// change always runs on the UI thread.
        /// </summary>
        private void m_SettingsViewModel_SettingsInputChanged(object sender, SettingsInputChangedEventArgs e)
        {
            if (IsHandleCreated)
            {
                if (InvokeRequired)
                {
                    Invoke(new SettingsInputChanged(m_SettingsViewModel_SettingsInputChanged), sender, e);
                    return;
                }

                var input = GetInput(e.Input);

                input.FontBold = e.FontBold;
            }
        }

        /// <summary>
        /// Only spread and, when shown, strike increment follow the view model's DoubleFormat. The
        /// other inputs keep the fixed percent formats given in their bindings.
        /// </summary>
        private void SetupFormatting()
        {
            if (!m_BoundToSettings)
            {
                return;
            }
            if(m_SettingsViewModel.StrikeIncrementVisible)
                txtStrikeInc.SetupFormatting(m_SettingsViewModel.DoubleFormat);

            txtSpread.SetupFormatting(m_SettingsViewModel.DoubleFormat);
        }

        /// <summary>
        /// The order matters. SetupInputControls fills m_Inputs and the tags that UpdateMode,
        /// ApplySpinHelper and GetInput rely on. BindToSettings sets m_BoundToSettings before any
        /// later step can raise value changes.
        /// </summary>
        private void OnViewModelSet()
        {
            SetupInputControls();

            BindToSettings();

            UpdateMode();

            ApplySpinHelper();

            SetupLabels();

            SetupCaption();

            m_SettingsViewModel.PropertyChanged += m_SettingsViewModel_PropertyChanged;

            if (m_SettingsViewModel != null)
            {
                // SettingsInputChanged is subscribed only when the mode is FocusedValues at the
                // moment the model is assigned.
                if (m_SettingsViewModel.SettingsInputMode == SettingsInputMode.FocusedValues)
                {
                    m_SettingsViewModel.SettingsInputChanged += m_SettingsViewModel_SettingsInputChanged;
                }

                if (m_SettingsViewModel.LanguageService != null)
                {
                    // Removing before adding keeps a single subscription when the same language
                    // service is seen on repeated assignments.
                    m_SettingsViewModel.LanguageService.CultureChanged -= LanguageService_CultureChanged;
                    m_SettingsViewModel.LanguageService.CultureChanged += LanguageService_CultureChanged;
                }
            }
        }

        /// <summary>
        /// After a culture change the labels and caption are reloaded, and every binding is
        /// recreated through UpdateSettings.
        /// </summary>
        private void LanguageService_CultureChanged(object sender, EventArgs e)
        {
            SetupLabels();

            SetupCaption();

            UpdateSettings();
        }

        /// <summary>
        /// Inputs missing from m_Inputs give null and are silently skipped.
        /// </summary>
        private void SetFocus(Tools.Common.UI.Controls.Settings.SettingsInput input)
        {
            var dxInput = GetInput(input);

            if (dxInput != null)
            {
                dxInput.SetFocus();
            }
        }

        /// <summary>
        /// Linear search by tag. SingleOrDefault returns null when no control carries the
        /// identifier and throws if two do. The tags assigned in SetupInputControls are all
        /// distinct.
        /// </summary>
        private SettingsInput GetInput(Tools.Common.UI.Controls.Settings.SettingsInput input)
        {
            return m_Inputs.Where(i => (Tools.Common.UI.Controls.Settings.SettingsInput)i.Tag == input).SingleOrDefault();
        }

        private void SetupInputControls()
        {
            if (m_InputControlsSetUp)
            {
                return;
            }

            // Each tag links a control to the identifier the view model, the spin helper and
            // GetInput use.
            txtAtM.Tag = Tools.Common.UI.Controls.Settings.SettingsInput.AtTheMoney;
            txtCrux.Tag = Tools.Common.UI.Controls.Settings.SettingsInput.Crux;
            txtLowerCurve.Tag = Tools.Common.UI.Controls.Settings.SettingsInput.CurveLower;
            txtUpperCurve.Tag = Tools.Common.UI.Controls.Settings.SettingsInput.CurveUpper;
            txtLowerSlope.Tag = Tools.Common.UI.Controls.Settings.SettingsInput.SlopeLower;
            txtUpperSlope.Tag = Tools.Common.UI.Controls.Settings.SettingsInput.SlopeUpper;
            txtDomestic.Tag = Tools.Common.UI.Controls.Settings.SettingsInput.DomesticInterest;
            txtForeign.Tag = Tools.Common.UI.Controls.Settings.SettingsInput.ForeignInterest;
            txtStrikeInc.Tag = Tools.Common.UI.Controls.Settings.SettingsInput.StrikeIncrement;
            txtSpread.Tag = Tools.Common.UI.Controls.Settings.SettingsInput.Spread;

            var inputs = new List<SettingsInput>();
            inputs.AddRange(new[] { txtAtM, txtCrux, txtLowerCurve, txtUpperCurve, txtLowerSlope, txtUpperSlope, txtDomestic, txtForeign, txtSpread });
            if (m_SettingsViewModel.StrikeIncrementVisible)
                inputs.Add(txtStrikeInc);
            m_Inputs = inputs.ToArray();

            foreach (SettingsInput input in m_Inputs)
            {
                input.InputFocused += input_Focused;
                input.InputValueChanged += i_InputValueChanged;
            }

            m_InputControlsSetUp = true;
        }

        private void BindToSettings()
        {
            // Bindings are created once; for later view models UpdateSettings rebinds to the
            // current model instead.
            if (m_BoundToSettings)
            {
                UpdateSettings();
                return;
            }

            if (m_SettingsViewModel == null)
            {
                return;
            }

            txtAtM.AddValueDataBinding(m_SettingsViewModel.Settings, "AtTheMoney", DoubleFormat.PercentTwoPlaces);
            txtCrux.AddValueDataBinding(m_SettingsViewModel.Settings, "Crux", DoubleFormat.PercentOnePlace);
            txtLowerCurve.AddValueDataBinding(m_SettingsViewModel.Settings, "CurveLower", DoubleFormat.PercentOnePlace);
            txtUpperCurve.AddValueDataBinding(m_SettingsViewModel.Settings, "CurveUpper", DoubleFormat.PercentOnePlace);
            txtLowerSlope.AddValueDataBinding(m_SettingsViewModel.Settings, "SlopeLower", DoubleFormat.PercentOnePlace);
            txtUpperSlope.AddValueDataBinding(m_SettingsViewModel.Settings, "SlopeUpper", DoubleFormat.PercentOnePlace);
            txtDomestic.AddValueDataBinding(m_SettingsViewModel.Settings, "DomesticInterest", DoubleFormat.PercentTwoPlaces);
            txtForeign.AddValueDataBinding(m_SettingsViewModel.Settings, "ForeignInterest", DoubleFormat.PercentTwoPlaces);
            // When strike increment is not visible, its input is neither bound nor shown. This
            // hiding happens only on the first binding pass.
            if (m_SettingsViewModel.StrikeIncrementVisible)
                txtStrikeInc.AddValueDataBinding(m_SettingsViewModel.Settings, "StrikeIncrement", m_SettingsViewModel.DoubleFormat);
            else
            {
                lblStrikeInc.Visible = false;
                txtStrikeInc.Visible = false;
            }
            txtSpread.AddValueDataBinding(m_SettingsViewModel.Settings, "Spread", m_SettingsViewModel.DoubleFormat);

            // Set only after every binding exists, which turns on value forwarding in
            // i_InputValueChanged and formatting in SetupFormatting.
            m_BoundToSettings = true;
        }

        /// <summary>
        /// Copies the view model's mode onto each listed input. An excluded strike-increment input
        /// keeps its designer mode.
        /// </summary>
        private void UpdateMode()
        {
            foreach (var input in m_Inputs)
            {
                input.Mode = m_SettingsViewModel.SettingsInputMode;
            }
        }

        private void ApplySpinHelper()
        {
            // With no spin helper, the inputs keep their current spin setup.
            if (m_SettingsViewModel.SpinHelper == null)
            {
                return;
            }

            foreach (SettingsInput input in m_Inputs)
            {
                // The value-changed handler is detached while the spin edit is configured, so
                // values it sets are not forwarded. The using block reattaches it even if
                // SetupSpinEdit throws.
                using (new SuppressEvents(input, i_InputValueChanged))
                {
                    var info = m_SettingsViewModel.SpinHelper[(Tools.Common.UI.Controls.Settings.SettingsInput)input.Tag];

                    input.SetupSpinEdit(info);
                }
            }
        }

        private void SetupLabels()
        {
            // Without a LanguageService the labels keep their current text.
            var language = m_SettingsViewModel.LanguageService;
            if (language == null)
            {
                return;
            }

            lblUpper.Text = language.GetString("tools.common.lbl.upper");
            lblStrikeInc.Text = language.GetString("tools.common.lbl.strikeinc");
            lblSpread.Text = language.GetString("tools.common.lbl.spread");
            lblSlope.Text = language.GetString("tools.common.lbl.slope");
            lblLower.Text = language.GetString("tools.common.lbl.lower");
            lblInterest.Text = language.GetString("tools.common.lbl.interest");
            lblForeign.Text = language.GetString("tools.common.lbl.foreign");
            lblDomestic.Text = language.GetString("tools.common.lbl.domestic");
            lblCurve.Text = language.GetString("tools.common.lbl.curve");
            lblCrux.Text = language.GetString("tools.common.lbl.crux");
            lblAtM.Text = language.GetString("tools.common.lbl.atmvol");
        }

        /// <summary>
        /// Replaces the designer placeholder caption with the view model's caption on every
        /// assignment and culture change.
        /// </summary>
        private void SetupCaption()
        {
            fraSettings.Text = m_SettingsViewModel.Caption;
        }

        /// <summary>
        /// Each binding is cleared before it is added, so every control keeps exactly one binding,
        /// pointing at the current view model's Settings. Strike increment is rebound only while it
        /// is visible.
        /// </summary>
        private void UpdateSettings()
        {
            if (m_SettingsViewModel != null)
            {
                txtAtM.ClearDataBindings();
                txtAtM.AddValueDataBinding(m_SettingsViewModel.Settings, "AtTheMoney", DoubleFormat.PercentTwoPlaces);
                txtCrux.ClearDataBindings();
                txtCrux.AddValueDataBinding(m_SettingsViewModel.Settings, "Crux", DoubleFormat.PercentOnePlace);
                txtLowerCurve.ClearDataBindings();
                txtLowerCurve.AddValueDataBinding(m_SettingsViewModel.Settings, "CurveLower", DoubleFormat.PercentOnePlace);
                txtUpperCurve.ClearDataBindings();
                txtUpperCurve.AddValueDataBinding(m_SettingsViewModel.Settings, "CurveUpper", DoubleFormat.PercentOnePlace);
                txtLowerSlope.ClearDataBindings();
                txtLowerSlope.AddValueDataBinding(m_SettingsViewModel.Settings, "SlopeLower", DoubleFormat.PercentOnePlace);
                txtUpperSlope.ClearDataBindings();
                txtUpperSlope.AddValueDataBinding(m_SettingsViewModel.Settings, "SlopeUpper", DoubleFormat.PercentOnePlace);
                txtDomestic.ClearDataBindings();
                txtDomestic.AddValueDataBinding(m_SettingsViewModel.Settings, "DomesticInterest", DoubleFormat.PercentTwoPlaces);
                txtForeign.ClearDataBindings();
                txtForeign.AddValueDataBinding(m_SettingsViewModel.Settings, "ForeignInterest", DoubleFormat.PercentTwoPlaces);
                if (m_SettingsViewModel.StrikeIncrementVisible)
                {
                    txtStrikeInc.ClearDataBindings();
                    txtStrikeInc.AddValueDataBinding(m_SettingsViewModel.Settings, "StrikeIncrement", m_SettingsViewModel.DoubleFormat);
                }
                txtSpread.ClearDataBindings();
                txtSpread.AddValueDataBinding(m_SettingsViewModel.Settings, "Spread", m_SettingsViewModel.DoubleFormat);
            }
        }

        /// <summary>
        /// Unsubscribing CultureChanged stops the language service from calling back into, and
        /// holding a reference to, a disposed control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }

                if (m_SettingsViewModel != null && m_SettingsViewModel.LanguageService != null)
                {
                    m_SettingsViewModel.LanguageService.CultureChanged -= LanguageService_CultureChanged;
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: a group box fills the 387 by 148 control and holds the labels and
        /// inputs at fixed positions. Every input starts in FocusedValues mode until UpdateMode
        /// runs, and the designer texts remain only until SetupLabels and SetupCaption replace
        /// them.
        /// </summary>
        private void InitializeComponent()
        {
            this.fraSettings = new GroupControl();
            this.lblCurve = new LabelControl();
            this.lblSlope = new LabelControl();
            this.lblInterest = new LabelControl();
            this.lblUpper = new LabelControl();
            this.lblLower = new LabelControl();
            this.lblForeign = new LabelControl();
            this.lblDomestic = new LabelControl();
            this.lblSpread = new LabelControl();
            this.lblStrikeInc = new LabelControl();
            this.lblAtM = new LabelControl();
            this.lblCrux = new LabelControl();
            this.txtUpperCurve = new SettingsInput();
            this.txtLowerCurve = new SettingsInput();
            this.txtForeign = new SettingsInput();
            this.txtUpperSlope = new SettingsInput();
            this.txtLowerSlope = new SettingsInput();
            this.txtDomestic = new SettingsInput();
            this.txtSpread = new SettingsInput();
            this.txtStrikeInc = new SettingsInput();
            this.txtAtM = new SettingsInput();
            this.txtCrux = new SettingsInput();
            ((System.ComponentModel.ISupportInitialize)(this.fraSettings)).BeginInit();
            this.fraSettings.SuspendLayout();
            this.SuspendLayout();
            // 
            // fraSettings
            // 
            this.fraSettings.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.fraSettings.Appearance.Options.UseBackColor = true;
            this.fraSettings.Controls.Add(this.lblCurve);
            this.fraSettings.Controls.Add(this.lblSlope);
            this.fraSettings.Controls.Add(this.lblInterest);
            this.fraSettings.Controls.Add(this.lblUpper);
            this.fraSettings.Controls.Add(this.lblLower);
            this.fraSettings.Controls.Add(this.lblForeign);
            this.fraSettings.Controls.Add(this.lblDomestic);
            this.fraSettings.Controls.Add(this.lblSpread);
            this.fraSettings.Controls.Add(this.lblStrikeInc);
            this.fraSettings.Controls.Add(this.lblAtM);
            this.fraSettings.Controls.Add(this.txtUpperCurve);
            this.fraSettings.Controls.Add(this.txtLowerCurve);
            this.fraSettings.Controls.Add(this.txtForeign);
            this.fraSettings.Controls.Add(this.txtUpperSlope);
            this.fraSettings.Controls.Add(this.txtLowerSlope);
            this.fraSettings.Controls.Add(this.txtDomestic);
            this.fraSettings.Controls.Add(this.txtSpread);
            this.fraSettings.Controls.Add(this.txtStrikeInc);
            this.fraSettings.Controls.Add(this.txtAtM);
            this.fraSettings.Controls.Add(this.txtCrux);
            this.fraSettings.Controls.Add(this.lblCrux);
            this.fraSettings.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fraSettings.Location = new System.Drawing.Point(0, 0);
            this.fraSettings.Name = "fraSettings";
            this.fraSettings.Size = new System.Drawing.Size(387, 148);
            this.fraSettings.TabIndex = 0;
            this.fraSettings.Text = "fraSettings";
            // 
            // lblCurve
            // 
            this.lblCurve.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblCurve.Appearance.Options.UseBackColor = true;
            this.lblCurve.AutoSizeMode = LabelAutoSizeMode.None;
            this.lblCurve.Location = new System.Drawing.Point(307, 71);
            this.lblCurve.Name = "lblCurve";
            this.lblCurve.Size = new System.Drawing.Size(75, 20);
            this.lblCurve.TabIndex = 20;
            this.lblCurve.Text = "Curve";
            // 
            // lblSlope
            // 
            this.lblSlope.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblSlope.Appearance.Options.UseBackColor = true;
            this.lblSlope.AutoSizeMode = LabelAutoSizeMode.None;
            this.lblSlope.Location = new System.Drawing.Point(224, 71);
            this.lblSlope.Name = "lblSlope";
            this.lblSlope.Size = new System.Drawing.Size(75, 20);
            this.lblSlope.TabIndex = 19;
            this.lblSlope.Text = "Slope";
            // 
            // lblInterest
            // 
            this.lblInterest.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblInterest.Appearance.Options.UseBackColor = true;
            this.lblInterest.Appearance.Options.UseTextOptions = true;
            this.lblInterest.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblInterest.AutoSizeMode = LabelAutoSizeMode.None;
            this.lblInterest.Location = new System.Drawing.Point(155, 41);
            this.lblInterest.Name = "lblInterest";
            this.lblInterest.Size = new System.Drawing.Size(63, 20);
            this.lblInterest.TabIndex = 18;
            this.lblInterest.Text = "Interest";
            // 
            // lblUpper
            // 
            this.lblUpper.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblUpper.Appearance.Options.UseBackColor = true;
            this.lblUpper.Appearance.Options.UseTextOptions = true;
            this.lblUpper.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblUpper.AutoSizeMode = LabelAutoSizeMode.None;
            this.lblUpper.Location = new System.Drawing.Point(157, 119);
            this.lblUpper.Name = "lblUpper";
            this.lblUpper.Size = new System.Drawing.Size(61, 20);
            this.lblUpper.TabIndex = 17;
            this.lblUpper.Text = "Upper";
            // 
            // lblLower
            // 
            this.lblLower.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblLower.Appearance.Options.UseBackColor = true;
            this.lblLower.Appearance.Options.UseTextOptions = true;
            this.lblLower.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblLower.AutoSizeMode = LabelAutoSizeMode.None;
            this.lblLower.Location = new System.Drawing.Point(155, 93);
            this.lblLower.Name = "lblLower";
            this.lblLower.Size = new System.Drawing.Size(63, 20);
            this.lblLower.TabIndex = 16;
            this.lblLower.Text = "Lower";
            // 
            // lblForeign
            // 
            this.lblForeign.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblForeign.Appearance.Options.UseBackColor = true;
            this.lblForeign.AutoSizeMode = LabelAutoSizeMode.None;
            this.lblForeign.Location = new System.Drawing.Point(307, 25);
            this.lblForeign.Name = "lblForeign";
            this.lblForeign.Size = new System.Drawing.Size(75, 15);
            this.lblForeign.TabIndex = 15;
            this.lblForeign.Text = "Foreign";
            // 
            // lblDomestic
            // 
            this.lblDomestic.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblDomestic.Appearance.Options.UseBackColor = true;
            this.lblDomestic.AutoSizeMode = LabelAutoSizeMode.None;
            this.lblDomestic.Location = new System.Drawing.Point(224, 25);
            this.lblDomestic.Name = "lblDomestic";
            this.lblDomestic.Size = new System.Drawing.Size(77, 15);
            this.lblDomestic.TabIndex = 14;
            this.lblDomestic.Text = "Domestic";
            // 
            // lblSpread
            // 
            this.lblSpread.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblSpread.Appearance.Options.UseBackColor = true;
            this.lblSpread.Appearance.Options.UseTextOptions = true;
            this.lblSpread.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblSpread.AutoSizeMode = LabelAutoSizeMode.None;
            this.lblSpread.Location = new System.Drawing.Point(7, 119);
            this.lblSpread.Name = "lblSpread";
            this.lblSpread.Size = new System.Drawing.Size(63, 20);
            this.lblSpread.TabIndex = 13;
            this.lblSpread.Text = "Spread";
            // 
            // lblStrikeInc
            // 
            this.lblStrikeInc.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblStrikeInc.Appearance.Options.UseBackColor = true;
            this.lblStrikeInc.Appearance.Options.UseTextOptions = true;
            this.lblStrikeInc.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblStrikeInc.AutoSizeMode = LabelAutoSizeMode.None;
            this.lblStrikeInc.Location = new System.Drawing.Point(5, 93);
            this.lblStrikeInc.Name = "lblStrikeInc";
            this.lblStrikeInc.Size = new System.Drawing.Size(65, 20);
            this.lblStrikeInc.TabIndex = 12;
            this.lblStrikeInc.Text = "Strike Inc";
            // 
            // lblAtM
            // 
            this.lblAtM.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblAtM.Appearance.Options.UseBackColor = true;
            this.lblAtM.Appearance.Options.UseTextOptions = true;
            this.lblAtM.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblAtM.AutoSizeMode = LabelAutoSizeMode.None;
            this.lblAtM.Location = new System.Drawing.Point(7, 67);
            this.lblAtM.Name = "lblAtM";
            this.lblAtM.Size = new System.Drawing.Size(63, 20);
            this.lblAtM.TabIndex = 11;
            this.lblAtM.Text = "AtM Vol";
            // 
            // lblCrux
            // 
            this.lblCrux.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblCrux.Appearance.Options.UseBackColor = true;
            this.lblCrux.Appearance.Options.UseTextOptions = true;
            this.lblCrux.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblCrux.AutoSizeMode = LabelAutoSizeMode.None;
            this.lblCrux.Location = new System.Drawing.Point(7, 41);
            this.lblCrux.Name = "lblCrux";
            this.lblCrux.Size = new System.Drawing.Size(63, 20);
            this.lblCrux.TabIndex = 0;
            this.lblCrux.Text = "Crux";
            // 
            // txtUpperCurve
            // 
            this.txtUpperCurve.Location = new System.Drawing.Point(307, 119);
            this.txtUpperCurve.Mode = SettingsInputMode.FocusedValues;
            this.txtUpperCurve.Name = "txtUpperCurve";
            this.txtUpperCurve.Size = new System.Drawing.Size(77, 20);
            this.txtUpperCurve.TabIndex = 17;
            // 
            // txtLowerCurve
            // 
            this.txtLowerCurve.Location = new System.Drawing.Point(307, 93);
            this.txtLowerCurve.Mode = SettingsInputMode.FocusedValues;
            this.txtLowerCurve.Name = "txtLowerCurve";
            this.txtLowerCurve.Size = new System.Drawing.Size(77, 20);
            this.txtLowerCurve.TabIndex = 15;
            // 
            // txtForeign
            // 
            this.txtForeign.Location = new System.Drawing.Point(307, 41);
            this.txtForeign.Mode = SettingsInputMode.FocusedValues;
            this.txtForeign.Name = "txtForeign";
            this.txtForeign.Size = new System.Drawing.Size(77, 20);
            this.txtForeign.TabIndex = 13;
            // 
            // txtUpperSlope
            // 
            this.txtUpperSlope.Location = new System.Drawing.Point(224, 119);
            this.txtUpperSlope.Mode = SettingsInputMode.FocusedValues;
            this.txtUpperSlope.Name = "txtUpperSlope";
            this.txtUpperSlope.Size = new System.Drawing.Size(77, 20);
            this.txtUpperSlope.TabIndex = 16;
            // 
            // txtLowerSlope
            // 
            this.txtLowerSlope.Location = new System.Drawing.Point(224, 93);
            this.txtLowerSlope.Mode = SettingsInputMode.FocusedValues;
            this.txtLowerSlope.Name = "txtLowerSlope";
            this.txtLowerSlope.Size = new System.Drawing.Size(77, 20);
            this.txtLowerSlope.TabIndex = 14;
            // 
            // txtDomestic
            // 
            this.txtDomestic.Location = new System.Drawing.Point(222, 41);
            this.txtDomestic.Mode = SettingsInputMode.FocusedValues;
            this.txtDomestic.Name = "txtDomestic";
            this.txtDomestic.Size = new System.Drawing.Size(77, 20);
            this.txtDomestic.TabIndex = 12;
            // 
            // txtSpread
            // 
            this.txtSpread.Location = new System.Drawing.Point(76, 119);
            this.txtSpread.Mode = SettingsInputMode.FocusedValues;
            this.txtSpread.Name = "txtSpread";
            this.txtSpread.Size = new System.Drawing.Size(82, 20);
            this.txtSpread.TabIndex = 11;
            // 
            // txtStrikeInc
            // 
            this.txtStrikeInc.Location = new System.Drawing.Point(76, 93);
            this.txtStrikeInc.Mode = SettingsInputMode.FocusedValues;
            this.txtStrikeInc.Name = "txtStrikeInc";
            this.txtStrikeInc.Size = new System.Drawing.Size(82, 20);
            this.txtStrikeInc.TabIndex = 10;
            // 
            // txtAtM
            // 
            this.txtAtM.Location = new System.Drawing.Point(76, 67);
            this.txtAtM.Mode = SettingsInputMode.FocusedValues;
            this.txtAtM.Name = "txtAtM";
            this.txtAtM.Size = new System.Drawing.Size(82, 20);
            this.txtAtM.TabIndex = 9;
            // 
            // txtCrux
            // 
            this.txtCrux.Location = new System.Drawing.Point(76, 41);
            this.txtCrux.Mode = SettingsInputMode.FocusedValues;
            this.txtCrux.Name = "txtCrux";
            this.txtCrux.Size = new System.Drawing.Size(82, 20);
            this.txtCrux.TabIndex = 8;
            // 
            // SettingsUserControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.fraSettings);
            this.Name = "SettingsUserControl";
            this.Size = new System.Drawing.Size(387, 148);
            ((System.ComponentModel.ISupportInitialize)(this.fraSettings)).EndInit();
            this.fraSettings.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Helper class to simplify setting values without raising events
        /// It is used with a using statement - http://msdn.microsoft.com/en-us/library/yh598w02.aspx
        /// </summary>
        private class SuppressEvents : IDisposable
        {
            /// <summary>
            /// Input whose value-changed handler is detached for the lifetime of this object.
            /// </summary>
            private readonly SettingsInput m_Input;
            private readonly EventHandler<InputValueChangedEventArgs> m_InputValueChanged;

            /// <summary>
            /// The handler is detached immediately on construction. Removing a handler that is not
            /// attached does nothing, but Dispose still adds it.
            /// </summary>
            public SuppressEvents(SettingsInput input, EventHandler<InputValueChangedEventArgs> inputValueChanged)
            {
                m_Input = input;
                m_InputValueChanged = inputValueChanged;

                input.InputValueChanged -= inputValueChanged;
            }

            /// <summary>
            /// Reattaches the handler. Each instance must be disposed exactly once, because a
            /// second call would attach the handler twice and every change would then be forwarded
            /// twice.
            /// </summary>
            public void Dispose()
            {
                m_Input.InputValueChanged += m_InputValueChanged;
            }
        }
    }
}
