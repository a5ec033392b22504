using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.UI.Controls.Settings;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls.Settings
{
    /// <summary>
    /// Two editors share the same spot. Mode decides which is visible: the read-only text for
    /// Static, the spin editor for Value.
    /// </summary>
    internal class SettingsInput : UserControl
    {
        private SettingsInputMode m_Mode;

        /// <summary>
        /// Occurs when the text box contaiing a static value has been focused
        /// </summary>
        public event EventHandler InputFocused;

        /// <summary>
        /// Occurs when the numeric type of input has changed
        /// </summary>
        public event EventHandler<InputValueChangedEventArgs> InputValueChanged;
        
        public SettingsInput()
        {
            InitializeComponent();

            // Read-only, so the static value can only be shown. Focusing it raises InputFocused
            // instead.
            textEdit.Properties.ReadOnly = true;
            textEdit.GotFocus += textEdit_GotFocus;
            spinEdit.ValueChanged += spinEdit_ValueChanged;
        }

        /// <summary>
        /// Gets or sets the input mode for this control
        /// </summary>
        public SettingsInputMode Mode
        {
            get { return m_Mode; }
            set
            {
                m_Mode = value;
                UpdateMode();
            }
        }

        /// <summary>
        /// Gets or sets whether the controls font should appear bold
        /// </summary>
        public Boolean FontBold
        {
            set
            {
                FontStyle fontStyle = value ? FontStyle.Bold : FontStyle.Regular;
                // Only the spin editor's font changes; the static text keeps its font.
                spinEdit.Font = new Font(spinEdit.Font, fontStyle);
            }
        }

        /// <summary>
        /// Adds a databinding to the <see cref="SettingsInput"/> control
        /// </summary>
        /// <param name="dataSource">Data Source Object</param>
        /// <param name="member">Data Member to include</param>
        /// <param name="doubleFormat">The double format for the control</param>
        public void AddValueDataBinding(Object dataSource, String member, Data.DoubleFormat doubleFormat)
        {
            // Both editors bind the same member with updates set to Never, so edits never write
            // back to the source and changes travel through InputValueChanged. Call
            // ClearDataBindings before binding again, since a second binding to the same property
            // is rejected.
            spinEdit.DataBindings.Add("Value", dataSource, member, true, DataSourceUpdateMode.Never);
            textEdit.DataBindings.Add("Text", dataSource, member, true, DataSourceUpdateMode.Never);
            SetupFormatting(doubleFormat);
        }

        /// <summary>
        /// Clears all the controls databindings
        /// </summary>
        public void ClearDataBindings()
        {
            spinEdit.DataBindings.Clear();
            textEdit.DataBindings.Clear();
        }

        /// <summary>
        /// Sets the inputs double formatting
        /// </summary>
        /// <param name="format">Double Format</param>
        public void SetupFormatting(Data.DoubleFormat format)
        {
            spinEdit.SetSpinEditFormat(format);
            // Assumes the text binding already exists, so call this only after
            // AddValueDataBinding. An empty binding collection throws here.
            textEdit.DataBindings[0].FormatString = Common.UI.Helpers.FormatHelper.GetFormatString(format);
        }

        /// <summary>
        /// Sets focus towards the spin edit control
        /// </summary>
        public void SetFocus()
        {
            // Selects this control first. In Value mode focus then moves to the spin editor with
            // its text selected, so typing replaces the value.
            Select();
            Focus();

            if (Mode == SettingsInputMode.Value)
            {
                spinEdit.SelectAll();
                spinEdit.Focus();
            }
        }

        /// <summary>
        /// Sets the values of a spin control from a given
        /// <see cref="SpinHelper.SpinInfo"/> details
        /// </summary>
        public void SetupSpinEdit(SpinHelper.SpinInfo spinInfo)
        {
            // Each limit is applied only when its flag is set. Unset limits keep their current
            // values.
            if (spinInfo.MaxSet)
                spinEdit.Properties.MaxValue = Convert.ToDecimal(spinInfo.Max);

            if (spinInfo.MinSet)
                spinEdit.Properties.MinValue = Convert.ToDecimal(spinInfo.Min);

            if (spinInfo.IncrementSet)
                spinEdit.Properties.Increment = Convert.ToDecimal(spinInfo.Increment);
        }

        /// <summary>
        /// Updates the controls visual mode
        /// </summary>
        private void UpdateMode()
        {
            // A mode other than Static or Value hides both editors.
            textEdit.Visible = Mode == SettingsInputMode.Static;
            spinEdit.Visible = Mode == SettingsInputMode.Value;
        }

        private void textEdit_GotFocus(Object sender, EventArgs e)
        {
            // Do nothing if not in static mode
            if (Mode != SettingsInputMode.Static)
                return;

            // Notify controls that visual text value has been focused
            if (InputFocused != null)
                InputFocused(this, EventArgs.Empty);
        }

        private void spinEdit_ValueChanged(object sender, EventArgs e)
        {
            // Do nothing if not in value mode
            if (Mode != SettingsInputMode.Value)
                return;

            // Notify controls that the numeric value has changed
            if (InputValueChanged != null)
                InputValueChanged(this, new InputValueChangedEventArgs(Convert.ToDouble(spinEdit.Value)));
        }
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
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
            this.textEdit = new DevExpress.XtraEditors.TextEdit();
            this.spinEdit = new DevExpress.XtraEditors.SpinEdit();
            ((System.ComponentModel.ISupportInitialize)(this.textEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spinEdit.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // textEdit
            // 
            this.textEdit.Location = new System.Drawing.Point(0, 0);
            this.textEdit.Name = "textEdit";
            this.textEdit.Properties.AppearanceReadOnly.BackColor = System.Drawing.Color.White;
            this.textEdit.Properties.AppearanceReadOnly.Options.UseBackColor = true;
            this.textEdit.Size = new System.Drawing.Size(76, 20);
            this.textEdit.TabIndex = 0;
            // 
            // spinEdit
            // 
            this.spinEdit.EditValue = new decimal(new int[] {
            0,
            0,
            0,
            0});
            this.spinEdit.Location = new System.Drawing.Point(0, 0);
            this.spinEdit.Name = "spinEdit";
            this.spinEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.spinEdit.Size = new System.Drawing.Size(76, 20);
            this.spinEdit.TabIndex = 1;
            // 
            // SettingsInput
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.spinEdit);
            this.Controls.Add(this.textEdit);
            this.Name = "SettingsInput";
            this.Size = new System.Drawing.Size(76, 20);
            ((System.ComponentModel.ISupportInitialize)(this.textEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.spinEdit.Properties)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private IContainer components;

        private TextEdit textEdit;
        private SpinEdit spinEdit;
    }

    /// <summary>
    /// Event arguments for the <seealso cref="SettingsInput.InputValueChanged"/> event
    /// </summary>
    public class InputValueChangedEventArgs : EventArgs
    {
        private readonly double m_Value;

        /// <summary>
        /// Immutable, so handlers all see the same value.
        /// </summary>
        public InputValueChangedEventArgs(double value)
        {
            m_Value = value;
        }

        /// <summary>
        /// Gets the input value
        /// </summary>
        public Double Value
        {
            get { return m_Value; }
        }
    }
}
