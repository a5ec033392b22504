namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    partial class LookUpDateEditControl
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.cboDate = new DevExpress.XtraEditors.LookUpEdit();
            ((System.ComponentModel.ISupportInitialize)(this.cboDate.Properties)).BeginInit();
            // 
            // cboDate
            // 
            this.cboDate.Location = new System.Drawing.Point(3, 3);
            this.cboDate.Name = "cboDate";
            this.cboDate.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
                new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboDate.Size = new System.Drawing.Size(100, 20);
            this.cboDate.TabIndex = 0;
            this.cboDate.EditValueChanged += new System.EventHandler(this.cboDate_EditValueChanged);
            // 
            // LookUpDateEditControl
            // 
            this.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.cboDate);
            this.Name = "LookUpDateEditControl";
            this.Size = new System.Drawing.Size(128, 25);
            ((System.ComponentModel.ISupportInitialize)(this.cboDate.Properties)).EndInit();
            this.Load += new System.EventHandler(this.LookUpDateEditControl_Load);
            this.ResumeLayout(false);
        }

        private DevExpress.XtraEditors.LookUpEdit cboDate;
    }
}
