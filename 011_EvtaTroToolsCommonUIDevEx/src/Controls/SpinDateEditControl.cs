/*
 * Adds a spin button to the inherited date editor that moves its date one day per click, keeping
 * only dates that the inherited ValidateDateTime accepts.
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
using EvtaTro.Tools.Common.Utils;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    // Creates a Custom DevExpress SpinDateEdit
    public class SpinDateEditControl : DateEditControl
    {
        private IContainer components;
        private SpinEdit spin;

        public SpinDateEditControl()
        {
            InitializeComponent();
        }

        private void spin_Spin(object sender, SpinEventArgs e)
        {
            // With empty text the date is not shifted but is still validated and assigned back
            // unchanged. AddDays crosses month and year ends, so stepping back from the first of a
            // month gives the previous month's last day.
            DateTime day = dtDate.DateTime;
            if (dtDate.Text != string.Empty)
            {
                day = e.IsSpinUp ? day.AddDays(1) : day.AddDays(-1);
            }

            if (ValidateDateTime(day))
                dtDate.DateTime = day;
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
            this.spin = new DevExpress.XtraEditors.SpinEdit();
            ((System.ComponentModel.ISupportInitialize)(this.spin.Properties)).BeginInit();
            this.SuspendLayout();

            this.spin.EditValue = new decimal(new int[] { 0, 0, 0, 0 });
            this.spin.Location = new System.Drawing.Point(104, 3);
            this.spin.Name = "spin";
            this.spin.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new
                    DevExpress.XtraEditors.Controls.EditorButton()});
            this.spin.Size = new System.Drawing.Size(20, 20);
            this.spin.TabIndex = 1;
            this.spin.Spin += new DevExpress.XtraEditors.Controls.SpinEventHandler(this.spin_Spin);

            this.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.spin);
            this.Name = "SpinDateEditControl";
            this.Size = new System.Drawing.Size(128, 25);
            ((System.ComponentModel.ISupportInitialize)(this.spin.Properties)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
