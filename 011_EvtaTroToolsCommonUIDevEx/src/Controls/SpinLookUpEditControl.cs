/*
 * Pairs a lookup editor with a narrow spin button whose clicks move the lookup's ItemIndex through
 * its data source rows, clamped at both ends. The lookup editor is exposed directly, and the
 * DoubleFormat setter hands the format to a lookup formatting helper.
 */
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
    public class SpinLookUpEditControl : XtraUserControl
    {
        /// <summary>
        /// Only stored and returned; nothing in this class reads it.
        /// </summary>
        private object selectedEditValue;
        private IContainer components;
        private LookUpEdit lookUpEdit;
        private SpinEdit spinEdit;

        public SpinLookUpEditControl()
        {
            InitializeComponent();
        }

        public object SelectedEditValue
        {
            get { return selectedEditValue; }
            set { selectedEditValue = value; }
        }

        public LookUpEdit LookUpEdit
        {
            get { return lookUpEdit; }
        }

        public Data.DoubleFormat DoubleFormat
        {
            set { lookUpEdit.SetLookUpEditFormat(value); }
        }

        private void spinEdit_Spin(object sender, SpinEventArgs e)
        {
            // ItemIndex -1 (no row) is left alone. The upper bound is the data source row count,
            // so with five rows index 4 stays 4 on spin up, and index 0 stays 0 on spin down.
            if (lookUpEdit.ItemIndex > -1)
            {
                if (e.IsSpinUp)
                {
                    if (lookUpEdit.ItemIndex < lookUpEdit.Properties.GetDataSourceRowCount() - 1)
                        ++lookUpEdit.ItemIndex;
                }
                else if (lookUpEdit.ItemIndex > 0)
                    --lookUpEdit.ItemIndex;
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
            this.lookUpEdit = new DevExpress.XtraEditors.LookUpEdit();
            this.spinEdit = new DevExpress.XtraEditors.SpinEdit();
            ((System.ComponentModel.ISupportInitialize)(this.lookUpEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spinEdit.Properties)).BeginInit();
            this.SuspendLayout();

            this.lookUpEdit.Location = new System.Drawing.Point(3, 3);
            this.lookUpEdit.Name = "lookUpEdit";
            this.lookUpEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new
                DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.lookUpEdit.Size = new System.Drawing.Size(100, 20);
            this.lookUpEdit.TabIndex = 0;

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
            this.Controls.Add(this.lookUpEdit);
            this.Name = "SpinComboEditControl";
            this.Size = new System.Drawing.Size(128, 25);
            ((System.ComponentModel.ISupportInitialize)(this.lookUpEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.spinEdit.Properties)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
