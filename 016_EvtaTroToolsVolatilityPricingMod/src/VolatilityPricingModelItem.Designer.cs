namespace EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls
    {
    partial class VolatilityPricingModelItem
        {
        private System.ComponentModel.IContainer components = null;

        #region Component Designer generated code

        private void InitializeComponent()
            {
            this.cboStrike = new DevExpress.XtraEditors.LookUpEdit();
            this.spnModified = new DevExpress.XtraEditors.SpinEdit();
            this.txtCurrent = new DevExpress.XtraEditors.TextEdit();
            ((System.ComponentModel.ISupportInitialize)(this.cboStrike.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnModified.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtCurrent.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // cboStrike
            // 
            this.cboStrike.Location = new System.Drawing.Point(4, 4);
            this.cboStrike.Name = "cboStrike";
            this.cboStrike.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboStrike.Size = new System.Drawing.Size(90, 20);
            this.cboStrike.TabIndex = 0;
            // 
            // spnModified
            // 
            this.spnModified.EditValue = new decimal(new int[] {
            0,
            0,
            0,
            0});
            this.spnModified.Location = new System.Drawing.Point(160, 4);
            this.spnModified.Name = "spnModified";
            this.spnModified.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.spnModified.Size = new System.Drawing.Size(66, 20);
            this.spnModified.TabIndex = 2;
            this.spnModified.EditValueChanged += new System.EventHandler(this.spnModified_EditValueChanged);
            // 
            // txtCurrent
            // 
            this.txtCurrent.Location = new System.Drawing.Point(100, 4);
            this.txtCurrent.Name = "txtCurrent";
            this.txtCurrent.Size = new System.Drawing.Size(54, 20);
            this.txtCurrent.TabIndex = 1;
            this.txtCurrent.TabStop = false;
            // 
            // VolatilityPricingModelItem
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.txtCurrent);
            this.Controls.Add(this.spnModified);
            this.Controls.Add(this.cboStrike);
            this.Name = "VolatilityPricingModelItem";
            this.Size = new System.Drawing.Size(232, 29);
            ((System.ComponentModel.ISupportInitialize)(this.cboStrike.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnModified.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtCurrent.Properties)).EndInit();
            this.ResumeLayout(false);
            }

        #endregion

        private DevExpress.XtraEditors.LookUpEdit cboStrike;
        private DevExpress.XtraEditors.SpinEdit spnModified;
        private DevExpress.XtraEditors.TextEdit txtCurrent;
        }
    }
