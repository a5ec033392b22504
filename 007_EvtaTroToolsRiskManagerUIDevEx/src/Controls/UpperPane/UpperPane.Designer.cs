namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls.UpperPane
{
    partial class UpperPane
    {
        private System.ComponentModel.IContainer components = null;

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.accCustomers = new AccountSelectorControl();
            this.cboInstruments = new DevExpress.XtraEditors.LookUpEdit();
            this.cboRiskDataTypes = new DevExpress.XtraEditors.LookUpEdit();
            this.cboTenors = new DevExpress.XtraEditors.LookUpEdit();
            this.chkLast = new DevExpress.XtraEditors.CheckEdit();
            this.lblVolatility = new DevExpress.XtraEditors.LabelControl();
            this.spnVolatility = new DevExpress.XtraEditors.SpinEdit();
            this.cboTrades = new DevExpress.XtraEditors.LookUpEdit();
            this.spnDate = new EvtaTro.Tools.Common.UI.DevEx.Controls.SpinDateEditControl();
            this.chkPending = new DevExpress.XtraEditors.CheckEdit();
            ((System.ComponentModel.ISupportInitialize)(this.cboInstruments.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboRiskDataTypes.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboTenors.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkLast.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnVolatility.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboTrades.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkPending.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // accCustomers
            // 
            this.accCustomers.Location = new System.Drawing.Point(672, 2);
            this.accCustomers.Name = "accCustomers";
            this.accCustomers.Size = new System.Drawing.Size(232, 20);
            this.accCustomers.TabIndex = 5;
            // 
            // cboInstruments
            // 
            this.cboInstruments.Location = new System.Drawing.Point(566, 2);
            this.cboInstruments.Name = "cboInstruments";
            this.cboInstruments.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboInstruments.Size = new System.Drawing.Size(100, 20);
            this.cboInstruments.TabIndex = 4;
            // 
            // cboRiskDataTypes
            // 
            this.cboRiskDataTypes.Location = new System.Drawing.Point(401, 2);
            this.cboRiskDataTypes.Name = "cboRiskDataTypes";
            this.cboRiskDataTypes.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboRiskDataTypes.Size = new System.Drawing.Size(80, 20);
            this.cboRiskDataTypes.TabIndex = 7;
            this.cboRiskDataTypes.Visible = false;
            // 
            // cboTenors
            // 
            this.cboTenors.Location = new System.Drawing.Point(487, 2);
            this.cboTenors.Name = "cboTenors";
            this.cboTenors.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboTenors.Size = new System.Drawing.Size(73, 20);
            this.cboTenors.TabIndex = 3;
            // 
            // chkLast
            // 
            this.chkLast.Location = new System.Drawing.Point(257, 2);
            this.chkLast.Name = "chkLast";
            this.chkLast.Properties.Appearance.Options.UseBackColor = true;
            this.chkLast.Properties.Caption = "chkLast";
            this.chkLast.Size = new System.Drawing.Size(80, 19);
            this.chkLast.TabIndex = 2;
            // 
            // lblVolatility
            // 
            this.lblVolatility.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblVolatility.Appearance.Options.UseBackColor = true;
            this.lblVolatility.Appearance.Options.UseTextOptions = true;
            this.lblVolatility.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblVolatility.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None;
            this.lblVolatility.Location = new System.Drawing.Point(134, 3);
            this.lblVolatility.Name = "lblVolatility";
            this.lblVolatility.Size = new System.Drawing.Size(65, 20);
            this.lblVolatility.TabIndex = 1;
            this.lblVolatility.Text = "lblVolatility";
            // 
            // spnVolatility
            // 
            this.spnVolatility.EditValue = new decimal(new int[] {
            0,
            0,
            0,
            0});
            this.spnVolatility.Location = new System.Drawing.Point(205, 2);
            this.spnVolatility.Name = "spnVolatility";
            this.spnVolatility.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.spnVolatility.Size = new System.Drawing.Size(46, 20);
            this.spnVolatility.TabIndex = 0;
            // 
            // cboTrades
            // 
            this.cboTrades.Location = new System.Drawing.Point(343, 2);
            this.cboTrades.Name = "cboTrades";
            this.cboTrades.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboTrades.Size = new System.Drawing.Size(138, 20);
            this.cboTrades.TabIndex = 7;
            this.cboTrades.Visible = false;
            // 
            // spnDate
            // 
            this.spnDate.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.spnDate.Appearance.Options.UseBackColor = true;
            this.spnDate.Location = new System.Drawing.Point(0, -1);
            this.spnDate.Name = "spnDate";
            this.spnDate.Size = new System.Drawing.Size(128, 25);
            this.spnDate.TabIndex = 6;
            // 
            // chkPending
            // 
            this.chkPending.Location = new System.Drawing.Point(343, 2);
            this.chkPending.Name = "chkPending";
            this.chkPending.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.chkPending.Properties.Appearance.Options.UseBackColor = true;
            this.chkPending.Properties.Caption = "chkPending";
            this.chkPending.Size = new System.Drawing.Size(75, 19);
            this.chkPending.TabIndex = 8;
            // 
            // UpperPane
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
            this.Controls.Add(this.chkPending);
            this.Controls.Add(this.cboTrades);
            this.Controls.Add(this.spnDate);
            this.Controls.Add(this.accCustomers);
            this.Controls.Add(this.cboInstruments);
            this.Controls.Add(this.cboRiskDataTypes);
            this.Controls.Add(this.chkLast);
            this.Controls.Add(this.cboTenors);
            this.Controls.Add(this.spnVolatility);
            this.Controls.Add(this.lblVolatility);
            this.Name = "UpperPane";
            this.Size = new System.Drawing.Size(856, 27);
            ((System.ComponentModel.ISupportInitialize)(this.cboInstruments.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboRiskDataTypes.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboTenors.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkLast.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnVolatility.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboTrades.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkPending.Properties)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private AccountSelectorControl accCustomers;
        private DevExpress.XtraEditors.LookUpEdit cboInstruments;
        private DevExpress.XtraEditors.LookUpEdit cboRiskDataTypes;
        private DevExpress.XtraEditors.LookUpEdit cboTenors;
        private DevExpress.XtraEditors.CheckEdit chkLast;
        private DevExpress.XtraEditors.LabelControl lblVolatility;
        private DevExpress.XtraEditors.SpinEdit spnVolatility;
        private EvtaTro.Tools.Common.UI.DevEx.Controls.SpinDateEditControl spnDate;
        private DevExpress.XtraEditors.LookUpEdit cboTrades;
        private DevExpress.XtraEditors.CheckEdit chkPending;
    }
}
