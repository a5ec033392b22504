/*
 * Pairs a combo box with a narrow spin button whose up and down clicks step the combo's selected
 * index, clamped to the item list. The items and the combo are exposed directly, and the
 * DoubleFormat setter passes the format to a combo formatting helper.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Skins;
using DevExpress.Utils;
using DevExpress.Utils.Paint;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.ViewInfo;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    // Creates a Custom DevExpress SpinEdit
    public class SpinComboEditControl : XtraUserControl
    {
        /// <summary>
        /// Only stored and returned; nothing in this class reads it or links it to the combo.
        /// </summary>
        private object selectedEditValue;
        private IContainer components;
        private PTDevxComboBoxEdit cboEdit;
        private SpinEdit spinEdit;

        public SpinComboEditControl()
        {
            InitializeComponent();
        }

        public object SelectedEditValue
        {
            get { return selectedEditValue; }
            set { selectedEditValue = value; }
        }

        public ComboBoxEdit ComboEdit
        {
            get { return cboEdit; }
        }

        public Data.DoubleFormat DoubleFormat
        {
            set { cboEdit.SetComboEditFormat(value); }
        }

        public DevExpress.XtraEditors.Controls.ComboBoxItemCollection Items
        {
            get { return cboEdit.Properties.Items; }
        }

        public Int32 ItemCount
        {
            get 
            { 
                // Locks the items collection's SyncRoot while reading Count, so the read waits for
                // any other code holding that same lock.
                lock(((System.Collections.ICollection)cboEdit.Properties.Items).SyncRoot)
                {
                    return cboEdit.Properties.Items.Count;
                }
            }
        }

        private void spinEdit_Spin(object sender, SpinEventArgs e)
        {
            // With no selection (-1) nothing happens. Spinning up stops at the last item and
            // spinning down at the first: with three items, index 2 stays 2 on up and index 0
            // stays 0 on down.
            int index = cboEdit.SelectedIndex;

            if (index > -1)
            {
                if (e.IsSpinUp)
                {
                    if (index < cboEdit.Properties.Items.Count - 1)
                        ++cboEdit.SelectedIndex;
                }
                else
                {
                    if (index > 0)
                        --cboEdit.SelectedIndex;
                }
            }
        }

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
            this.cboEdit = new EvtaTro.Tools.Common.UI.DevEx.Controls.PTDevxComboBoxEdit();
            this.spinEdit = new DevExpress.XtraEditors.SpinEdit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spinEdit.Properties)).BeginInit();
            this.SuspendLayout();

            this.cboEdit.Location = new System.Drawing.Point(3, 3);
            this.cboEdit.Name = "cboEdit";
            this.cboEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { 
                new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboEdit.Size = new System.Drawing.Size(100, 20);
            this.cboEdit.Properties.ValidateOnEnterKey = true;
            this.cboEdit.TabIndex = 0;

            this.spinEdit.EditValue = new decimal(new int[] { 0, 0, 0, 0 });
            this.spinEdit.Location = new System.Drawing.Point(104, 3);
            this.spinEdit.Name = "spinEdit";
            this.spinEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new
                    DevExpress.XtraEditors.Controls.EditorButton()});
            this.spinEdit.Size = new System.Drawing.Size(20, 20);
            this.spinEdit.TabIndex = 1;
            this.spinEdit.Spin += new DevExpress.XtraEditors.Controls.SpinEventHandler(this.spinEdit_Spin);

            this.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.spinEdit);
            this.Controls.Add(this.cboEdit);
            this.Name = "SpinComboEditControl";
            this.Size = new System.Drawing.Size(128, 25);
            ((System.ComponentModel.ISupportInitialize)(this.cboEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.spinEdit.Properties)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
