namespace EvtaTro.Tools.VolatilityPricingModel.UI.DevEx
{
    partial class VolatilityPricingModelUserControl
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

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.pnlHeader = new DevExpress.XtraEditors.PanelControl();
            this.lblSymbol = new DevExpress.XtraEditors.LabelControl();
            this.cboLongSymbols = new DevExpress.XtraEditors.LookUpEdit();
            this.lblTenor = new DevExpress.XtraEditors.LabelControl();
            this.cboTenor = new DevExpress.XtraEditors.LookUpEdit();
            this.lblUnderlying = new DevExpress.XtraEditors.LabelControl();
            this.txtUnderlying = new DevExpress.XtraEditors.TextEdit();
            this.lblDays = new DevExpress.XtraEditors.LabelControl();
            this.txtDays = new DevExpress.XtraEditors.TextEdit();
            this.waitingControl1 = new EvtaTro.Tools.Common.UI.DevEx.Controls.WaitingControl();
            this.btnGetLivePrices = new DevExpress.XtraEditors.SimpleButton();
            this.btnReset = new DevExpress.XtraEditors.SimpleButton();
            this.pnlSettings = new DevExpress.XtraEditors.PanelControl();
            this.settingsCurrent = new EvtaTro.Tools.Common.UI.DevEx.Controls.Settings.SettingsUserControl();
            this.settingsModified = new EvtaTro.Tools.Common.UI.DevEx.Controls.Settings.SettingsUserControl();
            this.tabControl = new DevExpress.XtraTab.XtraTabControl();
            this.tabPagePremium = new DevExpress.XtraTab.XtraTabPage();
            this.grpPremiumModified = new DevExpress.XtraEditors.GroupControl();
            this.gridPremiumModified = new EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls.VolatilityPricingPremiumGrid();
            this.grpPremiumCurrent = new DevExpress.XtraEditors.GroupControl();
            this.gridPremiumCurrent = new EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls.VolatilityPricingPremiumGrid();
            this.tabPageChange = new DevExpress.XtraTab.XtraTabPage();
            this.grpChangeModified = new DevExpress.XtraEditors.GroupControl();
            this.gridChangeModified = new EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls.VolatilityPricingPremiumGrid();
            this.grpChangeCurrent = new DevExpress.XtraEditors.GroupControl();
            this.gridChangeCurrent = new EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls.VolatilityPricingPremiumGrid();
            this.tabPageSkew = new DevExpress.XtraTab.XtraTabPage();
            this.chtSkew = new DevExpress.XtraCharts.ChartControl();
            this.tabPagePremiumChart20 = new DevExpress.XtraTab.XtraTabPage();
            this.chtPremium20 = new DevExpress.XtraCharts.ChartControl();
            this.tabPagePremiumChart80 = new DevExpress.XtraTab.XtraTabPage();
            this.chtPremium80 = new DevExpress.XtraCharts.ChartControl();
            this.tabPageModel = new DevExpress.XtraTab.XtraTabPage();
            this.chtModel = new DevExpress.XtraCharts.ChartControl();
            this.pnlModel = new DevExpress.XtraEditors.PanelControl();
            this.rgpModelMode = new DevExpress.XtraEditors.RadioGroup();
            this.lblModelStrike = new DevExpress.XtraEditors.LabelControl();
            this.lblModelCurrent = new DevExpress.XtraEditors.LabelControl();
            this.lblModelModified = new DevExpress.XtraEditors.LabelControl();
            this.btnModel = new DevExpress.XtraEditors.SimpleButton();
            ((System.ComponentModel.ISupportInitialize)(this.pnlHeader)).BeginInit();
            this.pnlHeader.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboLongSymbols.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboTenor.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtUnderlying.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtDays.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pnlSettings)).BeginInit();
            this.pnlSettings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).BeginInit();
            this.tabControl.SuspendLayout();
            this.tabPagePremium.SuspendLayout();
            this.tabPageChange.SuspendLayout();
            this.tabPageSkew.SuspendLayout();
            this.tabPagePremiumChart20.SuspendLayout();
            this.tabPagePremiumChart80.SuspendLayout();
            this.tabPageModel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.chtSkew)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chtPremium20)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chtPremium80)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chtModel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pnlModel)).BeginInit();
            this.pnlModel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.rgpModelMode.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlHeader
            // 
            this.pnlHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.pnlHeader.Controls.Add(this.lblSymbol);
            this.pnlHeader.Controls.Add(this.cboLongSymbols);
            this.pnlHeader.Controls.Add(this.lblTenor);
            this.pnlHeader.Controls.Add(this.cboTenor);
            this.pnlHeader.Controls.Add(this.lblUnderlying);
            this.pnlHeader.Controls.Add(this.txtUnderlying);
            this.pnlHeader.Controls.Add(this.lblDays);
            this.pnlHeader.Controls.Add(this.txtDays);
            this.pnlHeader.Controls.Add(this.waitingControl1);
            this.pnlHeader.Controls.Add(this.btnGetLivePrices);
            this.pnlHeader.Controls.Add(this.btnReset);
            this.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlHeader.Location = new System.Drawing.Point(0, 0);
            this.pnlHeader.Name = "pnlHeader";
            this.pnlHeader.Size = new System.Drawing.Size(800, 40);
            this.pnlHeader.TabIndex = 0;
            // 
            // lblSymbol
            // 
            this.lblSymbol.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblSymbol.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None;
            this.lblSymbol.Location = new System.Drawing.Point(3, 13);
            this.lblSymbol.Name = "lblSymbol";
            this.lblSymbol.Size = new System.Drawing.Size(52, 20);
            this.lblSymbol.Text = "lblSymbol";
            // 
            // cboLongSymbols
            // 
            this.cboLongSymbols.Location = new System.Drawing.Point(60, 10);
            this.cboLongSymbols.Name = "cboLongSymbols";
            this.cboLongSymbols.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboLongSymbols.Size = new System.Drawing.Size(100, 20);
            this.cboLongSymbols.TabIndex = 0;
            // 
            // lblTenor
            // 
            this.lblTenor.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblTenor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None;
            this.lblTenor.Location = new System.Drawing.Point(165, 13);
            this.lblTenor.Name = "lblTenor";
            this.lblTenor.Size = new System.Drawing.Size(50, 20);
            this.lblTenor.Text = "lblTenor";
            // 
            // cboTenor
            // 
            this.cboTenor.Location = new System.Drawing.Point(220, 10);
            this.cboTenor.Name = "cboTenor";
            this.cboTenor.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboTenor.Size = new System.Drawing.Size(80, 20);
            this.cboTenor.TabIndex = 1;
            // 
            // lblUnderlying
            // 
            this.lblUnderlying.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblUnderlying.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None;
            this.lblUnderlying.Location = new System.Drawing.Point(305, 13);
            this.lblUnderlying.Name = "lblUnderlying";
            this.lblUnderlying.Size = new System.Drawing.Size(70, 20);
            this.lblUnderlying.Text = "lblUnderlying";
            // 
            // txtUnderlying
            // 
            this.txtUnderlying.Location = new System.Drawing.Point(380, 10);
            this.txtUnderlying.Name = "txtUnderlying";
            this.txtUnderlying.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.txtUnderlying.Size = new System.Drawing.Size(70, 20);
            this.txtUnderlying.TabStop = false;
            // 
            // lblDays
            // 
            this.lblDays.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblDays.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None;
            this.lblDays.Location = new System.Drawing.Point(455, 13);
            this.lblDays.Name = "lblDays";
            this.lblDays.Size = new System.Drawing.Size(75, 20);
            this.lblDays.Text = "lblDays";
            // 
            // txtDays
            // 
            this.txtDays.Location = new System.Drawing.Point(535, 10);
            this.txtDays.Name = "txtDays";
            this.txtDays.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.txtDays.Size = new System.Drawing.Size(40, 20);
            this.txtDays.TabStop = false;
            // 
            // waitingControl1
            // 
            this.waitingControl1.Location = new System.Drawing.Point(580, 12);
            this.waitingControl1.Name = "waitingControl1";
            this.waitingControl1.OwningForm = "VolatilityPricingModel";
            this.waitingControl1.refreshRate = 300;
            this.waitingControl1.Size = new System.Drawing.Size(16, 16);
            this.waitingControl1.BackgroundImage = null;
            this.waitingControl1.Visible = false;
            // 
            // btnGetLivePrices
            // 
            this.btnGetLivePrices.Location = new System.Drawing.Point(600, 8);
            this.btnGetLivePrices.Name = "btnGetLivePrices";
            this.btnGetLivePrices.Size = new System.Drawing.Size(111, 23);
            this.btnGetLivePrices.TabIndex = 2;
            this.btnGetLivePrices.Text = "Get Live Prices";
            this.btnGetLivePrices.Click += new System.EventHandler(this.btnGetLivePrices_Click);
            // 
            // btnReset
            // 
            this.btnReset.Location = new System.Drawing.Point(716, 8);
            this.btnReset.Name = "btnReset";
            this.btnReset.Size = new System.Drawing.Size(80, 23);
            this.btnReset.TabIndex = 3;
            this.btnReset.Text = "Reset";
            this.btnReset.Click += new System.EventHandler(this.btnReset_Click);
            // 
            // pnlSettings
            // 
            this.pnlSettings.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.pnlSettings.Controls.Add(this.settingsCurrent);
            this.pnlSettings.Controls.Add(this.settingsModified);
            this.pnlSettings.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSettings.Location = new System.Drawing.Point(0, 40);
            this.pnlSettings.Name = "pnlSettings";
            this.pnlSettings.Size = new System.Drawing.Size(800, 150);
            this.pnlSettings.TabIndex = 1;
            // 
            // settingsCurrent
            // 
            this.settingsCurrent.Location = new System.Drawing.Point(6, 0);
            this.settingsCurrent.Name = "settingsCurrent";
            this.settingsCurrent.TabIndex = 0;
            // 
            // settingsModified
            // 
            this.settingsModified.Location = new System.Drawing.Point(405, 0);
            this.settingsModified.Name = "settingsModified";
            this.settingsModified.TabIndex = 1;
            // 
            // tabControl
            // 
            this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl.Location = new System.Drawing.Point(0, 190);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedTabPage = this.tabPagePremium;
            this.tabControl.Size = new System.Drawing.Size(800, 400);
            this.tabControl.TabIndex = 2;
            this.tabControl.TabPages.AddRange(new DevExpress.XtraTab.XtraTabPage[] {
            this.tabPagePremium,
            this.tabPageChange,
            this.tabPageSkew,
            this.tabPagePremiumChart20,
            this.tabPagePremiumChart80,
            this.tabPageModel});
            this.tabControl.SelectedPageChanged += new DevExpress.XtraTab.TabPageChangedEventHandler(this.tabControl_SelectedPageChanged);
            // 
            // tabPagePremium
            // 
            this.tabPagePremium.Controls.Add(this.grpPremiumModified);
            this.tabPagePremium.Controls.Add(this.grpPremiumCurrent);
            this.tabPagePremium.Name = "tabPagePremium";
            this.tabPagePremium.Tag = EvtaTro.Tools.VolatilityPricingModel.View.Data.VolatilityPricingModelTab.Premium;
            this.tabPagePremium.Text = "Premium";
            // 
            // grpPremiumCurrent
            // 
            this.grpPremiumCurrent.Controls.Add(this.gridPremiumCurrent);
            this.grpPremiumCurrent.Dock = System.Windows.Forms.DockStyle.Left;
            this.grpPremiumCurrent.Name = "grpPremiumCurrent";
            this.grpPremiumCurrent.Size = new System.Drawing.Size(397, 370);
            this.grpPremiumCurrent.Text = "Current";
            // 
            // gridPremiumCurrent
            // 
            this.gridPremiumCurrent.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridPremiumCurrent.Name = "gridPremiumCurrent";
            // 
            // grpPremiumModified
            // 
            this.grpPremiumModified.Controls.Add(this.gridPremiumModified);
            this.grpPremiumModified.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grpPremiumModified.Name = "grpPremiumModified";
            this.grpPremiumModified.Text = "Modified";
            // 
            // gridPremiumModified
            // 
            this.gridPremiumModified.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridPremiumModified.Name = "gridPremiumModified";
            // 
            // tabPageChange
            // 
            this.tabPageChange.Controls.Add(this.grpChangeModified);
            this.tabPageChange.Controls.Add(this.grpChangeCurrent);
            this.tabPageChange.Name = "tabPageChange";
            this.tabPageChange.Tag = EvtaTro.Tools.VolatilityPricingModel.View.Data.VolatilityPricingModelTab.Change;
            this.tabPageChange.Text = "Change";
            // 
            // grpChangeCurrent
            // 
            this.grpChangeCurrent.Controls.Add(this.gridChangeCurrent);
            this.grpChangeCurrent.Dock = System.Windows.Forms.DockStyle.Left;
            this.grpChangeCurrent.Name = "grpChangeCurrent";
            this.grpChangeCurrent.Size = new System.Drawing.Size(330, 370);
            this.grpChangeCurrent.Text = "Current";
            // 
            // gridChangeCurrent
            // 
            this.gridChangeCurrent.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridChangeCurrent.Mode = EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls.VolatilityPricingPremiumGridMode.ChangeTabCurrent;
            this.gridChangeCurrent.Name = "gridChangeCurrent";
            // 
            // grpChangeModified
            // 
            this.grpChangeModified.Controls.Add(this.gridChangeModified);
            this.grpChangeModified.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grpChangeModified.Name = "grpChangeModified";
            this.grpChangeModified.Text = "Modified";
            // 
            // gridChangeModified
            // 
            this.gridChangeModified.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridChangeModified.Mode = EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls.VolatilityPricingPremiumGridMode.ChangeTabModified;
            this.gridChangeModified.Name = "gridChangeModified";
            // 
            // tabPageSkew
            // 
            this.tabPageSkew.Controls.Add(this.chtSkew);
            this.tabPageSkew.Name = "tabPageSkew";
            this.tabPageSkew.Tag = EvtaTro.Tools.VolatilityPricingModel.View.Data.VolatilityPricingModelTab.Skew;
            this.tabPageSkew.Text = "Skew";
            // 
            // chtSkew
            // 
            this.chtSkew.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chtSkew.Name = "chtSkew";
            // 
            // tabPagePremiumChart20
            // 
            this.tabPagePremiumChart20.Controls.Add(this.chtPremium20);
            this.tabPagePremiumChart20.Name = "tabPagePremiumChart20";
            this.tabPagePremiumChart20.Tag = EvtaTro.Tools.VolatilityPricingModel.View.Data.VolatilityPricingModelTab.PremiumChart20;
            this.tabPagePremiumChart20.Text = "Premium Chart 20";
            // 
            // chtPremium20
            // 
            this.chtPremium20.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chtPremium20.Name = "chtPremium20";
            // 
            // tabPagePremiumChart80
            // 
            this.tabPagePremiumChart80.Controls.Add(this.chtPremium80);
            this.tabPagePremiumChart80.Name = "tabPagePremiumChart80";
            this.tabPagePremiumChart80.Tag = EvtaTro.Tools.VolatilityPricingModel.View.Data.VolatilityPricingModelTab.PremiumChart80;
            this.tabPagePremiumChart80.Text = "Premium Chart 80";
            // 
            // chtPremium80
            // 
            this.chtPremium80.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chtPremium80.Name = "chtPremium80";
            // 
            // tabPageModel
            // 
            this.tabPageModel.Controls.Add(this.chtModel);
            this.tabPageModel.Controls.Add(this.pnlModel);
            this.tabPageModel.Name = "tabPageModel";
            this.tabPageModel.Tag = EvtaTro.Tools.VolatilityPricingModel.View.Data.VolatilityPricingModelTab.Model;
            this.tabPageModel.Text = "Model";
            // 
            // chtModel
            // 
            this.chtModel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chtModel.Name = "chtModel";
            // 
            // pnlModel
            // 
            this.pnlModel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.pnlModel.Controls.Add(this.rgpModelMode);
            this.pnlModel.Controls.Add(this.lblModelStrike);
            this.pnlModel.Controls.Add(this.lblModelCurrent);
            this.pnlModel.Controls.Add(this.lblModelModified);
            this.pnlModel.Controls.Add(this.btnModel);
            this.pnlModel.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlModel.Name = "pnlModel";
            this.pnlModel.Size = new System.Drawing.Size(240, 370);
            // 
            // rgpModelMode
            // 
            this.rgpModelMode.Location = new System.Drawing.Point(4, 6);
            this.rgpModelMode.Name = "rgpModelMode";
            this.rgpModelMode.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.rgpModelMode.Properties.Columns = 3;
            this.rgpModelMode.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] {
            new DevExpress.XtraEditors.Controls.RadioGroupItem(EvtaTro.Tools.VolatilityPricingModel.Model.Data.VolatilityPricingModelMode.Volatility, "Volatility"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(EvtaTro.Tools.VolatilityPricingModel.Model.Data.VolatilityPricingModelMode.Calls, "Calls"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(EvtaTro.Tools.VolatilityPricingModel.Model.Data.VolatilityPricingModelMode.Puts, "Puts")});
            this.rgpModelMode.Size = new System.Drawing.Size(232, 26);
            this.rgpModelMode.TabIndex = 0;
            // 
            // lblModelStrike
            // 
            this.lblModelStrike.Location = new System.Drawing.Point(8, 40);
            this.lblModelStrike.Name = "lblModelStrike";
            this.lblModelStrike.Text = "Strike";
            // 
            // lblModelCurrent
            // 
            this.lblModelCurrent.Location = new System.Drawing.Point(104, 40);
            this.lblModelCurrent.Name = "lblModelCurrent";
            this.lblModelCurrent.Text = "Current";
            // 
            // lblModelModified
            // 
            this.lblModelModified.Location = new System.Drawing.Point(164, 40);
            this.lblModelModified.Name = "lblModelModified";
            this.lblModelModified.Text = "Modified";
            // 
            // btnModel
            // 
            this.btnModel.Location = new System.Drawing.Point(8, 215);
            this.btnModel.Name = "btnModel";
            this.btnModel.Size = new System.Drawing.Size(111, 23);
            this.btnModel.TabIndex = 6;
            this.btnModel.Text = "Model";
            this.btnModel.Click += new System.EventHandler(this.btnModel_Click);
            // 
            // VolatilityPricingModelUserControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tabControl);
            this.Controls.Add(this.pnlSettings);
            this.Controls.Add(this.pnlHeader);
            this.Name = "VolatilityPricingModelUserControl";
            this.Size = new System.Drawing.Size(800, 590);
            this.Load += new System.EventHandler(this.VolatilityPricingModelUserControl_Load);
            ((System.ComponentModel.ISupportInitialize)(this.pnlHeader)).EndInit();
            this.pnlHeader.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.cboLongSymbols.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboTenor.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtUnderlying.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtDays.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pnlSettings)).EndInit();
            this.pnlSettings.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.chtSkew)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chtPremium20)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chtPremium80)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chtModel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.rgpModelMode.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pnlModel)).EndInit();
            this.pnlModel.ResumeLayout(false);
            this.tabPagePremium.ResumeLayout(false);
            this.tabPageChange.ResumeLayout(false);
            this.tabPageSkew.ResumeLayout(false);
            this.tabPagePremiumChart20.ResumeLayout(false);
            this.tabPagePremiumChart80.ResumeLayout(false);
            this.tabPageModel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).EndInit();
            this.tabControl.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        private DevExpress.XtraEditors.PanelControl pnlHeader;
        private DevExpress.XtraEditors.LabelControl lblSymbol;
        private DevExpress.XtraEditors.LookUpEdit cboLongSymbols;
        private DevExpress.XtraEditors.LabelControl lblTenor;
        private DevExpress.XtraEditors.LookUpEdit cboTenor;
        private DevExpress.XtraEditors.LabelControl lblUnderlying;
        private DevExpress.XtraEditors.TextEdit txtUnderlying;
        private DevExpress.XtraEditors.LabelControl lblDays;
        private DevExpress.XtraEditors.TextEdit txtDays;
        private EvtaTro.Tools.Common.UI.DevEx.Controls.WaitingControl waitingControl1;
        private DevExpress.XtraEditors.SimpleButton btnGetLivePrices;
        private DevExpress.XtraEditors.SimpleButton btnReset;
        private DevExpress.XtraEditors.PanelControl pnlSettings;
        private EvtaTro.Tools.Common.UI.DevEx.Controls.Settings.SettingsUserControl settingsCurrent;
        private EvtaTro.Tools.Common.UI.DevEx.Controls.Settings.SettingsUserControl settingsModified;
        private DevExpress.XtraTab.XtraTabControl tabControl;
        private DevExpress.XtraTab.XtraTabPage tabPagePremium;
        private DevExpress.XtraEditors.GroupControl grpPremiumCurrent;
        private EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls.VolatilityPricingPremiumGrid gridPremiumCurrent;
        private DevExpress.XtraEditors.GroupControl grpPremiumModified;
        private EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls.VolatilityPricingPremiumGrid gridPremiumModified;
        private DevExpress.XtraTab.XtraTabPage tabPageChange;
        private DevExpress.XtraEditors.GroupControl grpChangeCurrent;
        private EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls.VolatilityPricingPremiumGrid gridChangeCurrent;
        private DevExpress.XtraEditors.GroupControl grpChangeModified;
        private EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls.VolatilityPricingPremiumGrid gridChangeModified;
        private DevExpress.XtraTab.XtraTabPage tabPageSkew;
        private DevExpress.XtraCharts.ChartControl chtSkew;
        private DevExpress.XtraTab.XtraTabPage tabPagePremiumChart20;
        private DevExpress.XtraCharts.ChartControl chtPremium20;
        private DevExpress.XtraTab.XtraTabPage tabPagePremiumChart80;
        private DevExpress.XtraCharts.ChartControl chtPremium80;
        private DevExpress.XtraTab.XtraTabPage tabPageModel;
        private DevExpress.XtraCharts.ChartControl chtModel;
        private DevExpress.XtraEditors.PanelControl pnlModel;
        private DevExpress.XtraEditors.RadioGroup rgpModelMode;
        private DevExpress.XtraEditors.LabelControl lblModelStrike;
        private DevExpress.XtraEditors.LabelControl lblModelCurrent;
        private DevExpress.XtraEditors.LabelControl lblModelModified;
        private DevExpress.XtraEditors.SimpleButton btnModel;
    }
}
