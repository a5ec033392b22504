namespace EvtaTro.Tools.RiskManager.UI.DevEx
{
    using EvtaTro.Tools.Common.UI.DevEx.Controls;
    using EvtaTro.Tools.Common.UI.DevEx.Controls.Settings;
    using EvtaTro.Tools.RiskManager.UI.DevEx.Controls;
    using EvtaTro.Tools.RiskManager.UI.DevEx.Controls.UpperPane;

    partial class RiskManagerUserControl
    {
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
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
            DevExpress.XtraCharts.SideBySideBarSeriesLabel sideBySideBarSeriesLabel1 = new DevExpress.XtraCharts.SideBySideBarSeriesLabel();
            this.pnlMain = new DevExpress.XtraEditors.PanelControl();
            this.tabControl = new DevExpress.XtraTab.XtraTabControl();
            this.tabPagePositions = new DevExpress.XtraTab.XtraTabPage();
            this.lblMessPositions = new DevExpress.XtraEditors.LabelControl();
            this.positionGridsContainer = new DevExpress.XtraEditors.SplitContainerControl();
            this.gridActualPositions = new EvtaTro.Tools.RiskManager.UI.DevEx.Controls.RiskManagerGrid();
            this.gridSimulatedPositions = new EvtaTro.Tools.RiskManager.UI.DevEx.Controls.EditableRiskManagerGrid();
            this.upperPanePositions = new EvtaTro.Tools.RiskManager.UI.DevEx.Controls.UpperPane.UpperPane();
            this.tabPageRiskTable = new DevExpress.XtraTab.XtraTabPage();
            this.lblMessRiskTable = new DevExpress.XtraEditors.LabelControl();
            this.gridRisk = new DevExpress.XtraGrid.GridControl();
            this.gridViewRisk = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.colUnderlying = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colDelta = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colRequiredMargin = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colGamma = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colTheta = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colVega = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colPremium = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colIntrinsic = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colProfitLoss = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colIncPremium = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colIncPL = new DevExpress.XtraGrid.Columns.GridColumn();
            this.upperPaneRiskTable = new UpperPane();
            this.tabPageRiskGraph = new DevExpress.XtraTab.XtraTabPage();
            this.lblMessRiskGraph = new DevExpress.XtraEditors.LabelControl();
            this.chtRisk = new DevExpress.XtraCharts.ChartControl();
            this.pnlGraphLeft = new DevExpress.XtraEditors.PanelControl();
            this.pnlLegend = new DevExpress.XtraEditors.PanelControl();
            this.lblDate = new DevExpress.XtraEditors.LabelControl();
            this.lblToday = new DevExpress.XtraEditors.LabelControl();
            this.lcDashedLine = new EvtaTro.Tools.RiskManager.UI.DevEx.Controls.LineControl();
            this.lcSolidLine = new EvtaTro.Tools.RiskManager.UI.DevEx.Controls.LineControl();
            this.lblCombinedLegend = new DevExpress.XtraEditors.LabelControl();
            this.lblSimulatedLegend = new DevExpress.XtraEditors.LabelControl();
            this.lblActualLegend = new DevExpress.XtraEditors.LabelControl();
            this.radGraphTypes = new DevExpress.XtraEditors.RadioGroup();
            this.upperPaneRiskGraph = new UpperPane();
            this.tabPagePricing = new DevExpress.XtraTab.XtraTabPage();
            this.lblMessPricing = new DevExpress.XtraEditors.LabelControl();
            this.grpModifiedPosition = new DevExpress.XtraEditors.GroupControl();
            this.gridModifiedPosition = new EvtaTro.Tools.RiskManager.UI.DevEx.Controls.RiskManagerGrid();
            this.grpCurrentPosition = new DevExpress.XtraEditors.GroupControl();
            this.gridCurrentPosition = new EvtaTro.Tools.RiskManager.UI.DevEx.Controls.RiskManagerGrid();
            this.settingsModified = new SettingsUserControl();
            this.settingsCurrent = new SettingsUserControl();
            this.upperPanePricing = new UpperPane();
            this.pnlUpper = new DevExpress.XtraEditors.PanelControl();
            this.btnGetLivePrices = new DevExpress.XtraEditors.SimpleButton();
            this.btnExecute = new DevExpress.XtraEditors.SimpleButton();
            this.rgpDealerCustomer = new DevExpress.XtraEditors.RadioGroup();
            this.grpSymbol = new DevExpress.XtraEditors.GroupControl();
            this.btnSigma = new DevExpress.XtraEditors.SimpleButton();
            this.txtLast = new DevExpress.XtraEditors.TextEdit();
            this.lblLast = new DevExpress.XtraEditors.LabelControl();
            this.cboSymbol = new DevExpress.XtraEditors.LookUpEdit();
            this.lblSymbol = new DevExpress.XtraEditors.LabelControl();
            this.btnRefresh = new DevExpress.XtraEditors.SimpleButton();
            this.waitingControl1 = new EvtaTro.Tools.Common.UI.DevEx.Controls.WaitingControl();
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).BeginInit();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).BeginInit();
            this.tabControl.SuspendLayout();
            this.tabPagePositions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.positionGridsContainer)).BeginInit();
            this.positionGridsContainer.SuspendLayout();
            this.tabPageRiskTable.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridRisk)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridViewRisk)).BeginInit();
            this.tabPageRiskGraph.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.chtRisk)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(sideBySideBarSeriesLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pnlGraphLeft)).BeginInit();
            this.pnlGraphLeft.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pnlLegend)).BeginInit();
            this.pnlLegend.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.radGraphTypes.Properties)).BeginInit();
            this.tabPagePricing.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpModifiedPosition)).BeginInit();
            this.grpModifiedPosition.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpCurrentPosition)).BeginInit();
            this.grpCurrentPosition.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pnlUpper)).BeginInit();
            this.pnlUpper.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.rgpDealerCustomer.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpSymbol)).BeginInit();
            this.grpSymbol.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtLast.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboSymbol.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.pnlMain.Appearance.Options.UseBackColor = true;
            this.pnlMain.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.pnlMain.Controls.Add(this.tabControl);
            this.pnlMain.Controls.Add(this.pnlUpper);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(997, 518);
            this.pnlMain.TabIndex = 1;
            // 
            // tabControl
            // 
            this.tabControl.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.tabControl.Appearance.Options.UseBackColor = true;
            this.tabControl.AppearancePage.Header.BackColor = System.Drawing.Color.Transparent;
            this.tabControl.AppearancePage.Header.Options.UseBackColor = true;
            this.tabControl.AppearancePage.HeaderActive.BackColor = System.Drawing.Color.Transparent;
            this.tabControl.AppearancePage.HeaderActive.Options.UseBackColor = true;
            this.tabControl.AppearancePage.HeaderDisabled.BackColor = System.Drawing.Color.Transparent;
            this.tabControl.AppearancePage.HeaderDisabled.Options.UseBackColor = true;
            this.tabControl.AppearancePage.HeaderHotTracked.BackColor = System.Drawing.Color.Transparent;
            this.tabControl.AppearancePage.HeaderHotTracked.Options.UseBackColor = true;
            this.tabControl.AppearancePage.PageClient.BackColor = System.Drawing.Color.Transparent;
            this.tabControl.AppearancePage.PageClient.Options.UseBackColor = true;
            this.tabControl.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl.Location = new System.Drawing.Point(0, 64);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedTabPage = this.tabPagePositions;
            this.tabControl.Size = new System.Drawing.Size(997, 454);
            this.tabControl.TabIndex = 5;
            this.tabControl.TabPages.AddRange(new DevExpress.XtraTab.XtraTabPage[] {
            this.tabPagePositions,
            this.tabPageRiskTable,
            this.tabPageRiskGraph,
            this.tabPagePricing});
            this.tabControl.SelectedPageChanged += new DevExpress.XtraTab.TabPageChangedEventHandler(this.tabControl_SelectedPageChanged);
            // 
            // tabPagePositions
            // 
            this.tabPagePositions.Controls.Add(this.lblMessPositions);
            this.tabPagePositions.Controls.Add(this.positionGridsContainer);
            this.tabPagePositions.Controls.Add(this.upperPanePositions);
            this.tabPagePositions.Name = "tabPagePositions";
            this.tabPagePositions.Size = new System.Drawing.Size(990, 425);
            this.tabPagePositions.Text = "tabPagePositions";
            // 
            // lblMessPositions
            // 
            this.lblMessPositions.Appearance.Options.UseTextOptions = true;
            this.lblMessPositions.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblMessPositions.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblMessPositions.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblMessPositions.Location = new System.Drawing.Point(0, 27);
            this.lblMessPositions.Name = "lblMessPositions";
            this.lblMessPositions.Size = new System.Drawing.Size(990, 398);
            this.lblMessPositions.TabIndex = 2;
            this.lblMessPositions.Text = "lblMessPositions";
            this.lblMessPositions.Visible = false;
            // 
            // positionGridsContainer
            // 
            this.positionGridsContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.positionGridsContainer.Horizontal = false;
            this.positionGridsContainer.Location = new System.Drawing.Point(0, 27);
            this.positionGridsContainer.Name = "positionGridsContainer";
            // 
            // positionGridsContainer.Panel1
            // 
            this.positionGridsContainer.Panel1.Controls.Add(this.gridActualPositions);
            this.positionGridsContainer.Panel1.Text = "actualPositions";
            // 
            // positionGridsContainer.Panel2
            // 
            this.positionGridsContainer.Panel2.Controls.Add(this.gridSimulatedPositions);
            this.positionGridsContainer.Panel2.Text = "simulatedPositions";
            this.positionGridsContainer.Size = new System.Drawing.Size(990, 398);
            this.positionGridsContainer.SplitterPosition = 198;
            this.positionGridsContainer.TabIndex = 3;
            this.positionGridsContainer.Text = "positionGridsContainer";
            // 
            // gridActualPositions
            // 
            this.gridActualPositions.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridActualPositions.Location = new System.Drawing.Point(0, 0);
            this.gridActualPositions.Name = "gridActualPositions";
            this.gridActualPositions.Size = new System.Drawing.Size(990, 198);
            this.gridActualPositions.TabIndex = 0;
            // 
            // gridSimulatedPositions
            // 
            this.gridSimulatedPositions.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridSimulatedPositions.Location = new System.Drawing.Point(0, 0);
            this.gridSimulatedPositions.Name = "gridSimulatedPositions";
            this.gridSimulatedPositions.Size = new System.Drawing.Size(990, 194);
            this.gridSimulatedPositions.TabIndex = 0;
            // 
            // upperPanePositions
            // 
            this.upperPanePositions.AllowTradesSelection = false;
            this.upperPanePositions.AllowRiskDataTypeSelection = false;
            this.upperPanePositions.BackColor = System.Drawing.Color.Transparent;
            this.upperPanePositions.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
            this.upperPanePositions.Dock = System.Windows.Forms.DockStyle.Top;
            this.upperPanePositions.Location = new System.Drawing.Point(0, 0);
            this.upperPanePositions.Name = "upperPanePositions";
            this.upperPanePositions.Size = new System.Drawing.Size(990, 27);
            this.upperPanePositions.TabIndex = 2;
            // 
            // tabPageRiskTable
            // 
            this.tabPageRiskTable.Controls.Add(this.lblMessRiskTable);
            this.tabPageRiskTable.Controls.Add(this.gridRisk);
            this.tabPageRiskTable.Controls.Add(this.upperPaneRiskTable);
            this.tabPageRiskTable.Name = "tabPageRiskTable";
            this.tabPageRiskTable.Size = new System.Drawing.Size(990, 425);
            this.tabPageRiskTable.Text = "tabPageRiskTable";
            // 
            // lblMessRiskTable
            // 
            this.lblMessRiskTable.Appearance.Options.UseTextOptions = true;
            this.lblMessRiskTable.Appearance.TextOptions.HAlignment  = DevExpress.Utils.HorzAlignment.Center;
            this.lblMessRiskTable.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblMessRiskTable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblMessRiskTable.Location = new System.Drawing.Point(0, 27);
            this.lblMessRiskTable.Name = "lblMessRiskTable";
            this.lblMessRiskTable.Size = new System.Drawing.Size(990, 398);
            this.lblMessRiskTable.TabIndex = 2;
            this.lblMessRiskTable.Text = "lblMessRiskTable";
            this.lblMessRiskTable.Visible = false;
            // 
            // gridRisk
            // 
            this.gridRisk.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridRisk.Location = new System.Drawing.Point(0, 27);
            this.gridRisk.MainView = this.gridViewRisk;
            this.gridRisk.Name = "gridRisk";
            this.gridRisk.Size = new System.Drawing.Size(990, 398);
            this.gridRisk.TabIndex = 1;
            this.gridRisk.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.gridViewRisk});
            // 
            // gridViewRisk
            // 
            this.gridViewRisk.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.colUnderlying,
            this.colDelta,
            this.colGamma,
            this.colTheta,
            this.colVega,
            this.colPremium,
            this.colIntrinsic,
            this.colProfitLoss,
            this.colIncPremium,
            this.colIncPL,
            this.colRequiredMargin});
            this.gridViewRisk.GridControl = this.gridRisk;
            this.gridViewRisk.Name = "gridViewRisk";
            // 
            // colUnderlying
            // 
            this.colUnderlying.Caption = "colUnderlying";
            this.colUnderlying.FieldName = "Underlying";
            this.colUnderlying.Name = "colUnderlying";
            this.colUnderlying.Visible = true;
            this.colUnderlying.VisibleIndex = 0;
            // 
            // colDelta
            // 
            this.colDelta.Caption = "colDelta";
            this.colDelta.FieldName = "Delta";
            this.colDelta.Name = "colDelta";
            this.colDelta.Visible = true;
            this.colDelta.VisibleIndex = 1;
            // 
            // colGamma
            // 
            this.colGamma.Caption = "colGamma";
            this.colGamma.FieldName = "Gamma";
            this.colGamma.Name = "colGamma";
            this.colGamma.Visible = true;
            this.colGamma.VisibleIndex = 2;
            // 
            // colTheta
            // 
            this.colTheta.Caption = "colTheta";
            this.colTheta.FieldName = "Theta";
            this.colTheta.Name = "colTheta";
            this.colTheta.Visible = true;
            this.colTheta.VisibleIndex = 3;
            // 
            // colVega
            // 
            this.colVega.Caption = "colVega";
            this.colVega.FieldName = "Vega";
            this.colVega.Name = "colVega";
            this.colVega.Visible = true;
            this.colVega.VisibleIndex = 4;
            this.colVega.Width = 55;
            // 
            // colPremium
            // 
            this.colPremium.Caption = "colPremium";
            this.colPremium.FieldName = "Premium";
            this.colPremium.Name = "colPremium";
            this.colPremium.Visible = true;
            this.colPremium.VisibleIndex = 5;
            this.colPremium.Width = 72;
            // 
            // colIntrinsic
            // 
            this.colIntrinsic.Caption = "colIntrinsic";
            this.colIntrinsic.FieldName = "Intrinsic";
            this.colIntrinsic.Name = "colIntrinsic";
            this.colIntrinsic.Visible = true;
            this.colIntrinsic.VisibleIndex = 6;
            this.colIntrinsic.Width = 71;
            // 
            // colProfitLoss
            // 
            this.colProfitLoss.Caption = "colProfitLoss";
            this.colProfitLoss.FieldName = "ProfitLoss";
            this.colProfitLoss.Name = "colProfitLoss";
            this.colProfitLoss.Visible = true;
            this.colProfitLoss.VisibleIndex = 7;
            this.colProfitLoss.Width = 79;
            // 
            // colIncPremium
            // 
            this.colIncPremium.Caption = "colIncPremium";
            this.colIncPremium.FieldName = "IncPremium";
            this.colIncPremium.Name = "colIncPremium";
            this.colIncPremium.Visible = true;
            this.colIncPremium.VisibleIndex = 8;
            this.colIncPremium.Width = 85;
            // 
            // colIncPL
            // 
            this.colIncPL.Caption = "colIncPL";
            this.colIncPL.FieldName = "IncPL";
            this.colIncPL.Name = "colIncPL";
            this.colIncPL.Visible = true;
            this.colIncPL.VisibleIndex = 9;
            this.colIncPL.Width = 71;
            // 
            // colRequiredMargin
            // 
            this.colRequiredMargin.Caption = "colRequiredMargin";
            this.colRequiredMargin.FieldName = "RequiredMargin";
            this.colRequiredMargin.Name = "colRequiredMargin";
            this.colRequiredMargin.Visible = true;
            this.colRequiredMargin.VisibleIndex = 10;
            this.colRequiredMargin.Width = 71;
            // 
            // upperPaneRiskTable
            // 
            this.upperPaneRiskTable.AllowTradesSelection = false;
            this.upperPaneRiskTable.AllowRiskDataTypeSelection = true;
            this.upperPaneRiskTable.BackColor = System.Drawing.Color.Transparent;
            this.upperPaneRiskTable.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
            this.upperPaneRiskTable.Dock = System.Windows.Forms.DockStyle.Top;
            this.upperPaneRiskTable.Location = new System.Drawing.Point(0, 0);
            this.upperPaneRiskTable.Name = "upperPaneRiskTable";
            this.upperPaneRiskTable.Size = new System.Drawing.Size(990, 27);
            this.upperPaneRiskTable.TabIndex = 0;
            // 
            // tabPageRiskGraph
            // 
            this.tabPageRiskGraph.Controls.Add(this.lblMessRiskGraph);
            this.tabPageRiskGraph.Controls.Add(this.chtRisk);
            this.tabPageRiskGraph.Controls.Add(this.pnlGraphLeft);
            this.tabPageRiskGraph.Controls.Add(this.upperPaneRiskGraph);
            this.tabPageRiskGraph.Name = "tabPageRiskGraph";
            this.tabPageRiskGraph.Size = new System.Drawing.Size(990, 425);
            this.tabPageRiskGraph.Text = "tabPageRiskGraph";
            // 
            // lblMessRiskGraph
            // 
            this.lblMessRiskGraph.Appearance.Options.UseTextOptions = true;
            this.lblMessRiskGraph.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblMessRiskGraph.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblMessRiskGraph.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblMessRiskGraph.Location = new System.Drawing.Point(118, 27);
            this.lblMessRiskGraph.Name = "lblMessRiskGraph";
            this.lblMessRiskGraph.Size = new System.Drawing.Size(872, 398);
            this.lblMessRiskGraph.TabIndex = 3;
            this.lblMessRiskGraph.Text = "lblMessRiskGraph";
            this.lblMessRiskGraph.Visible = false;
            // 
            // chtRisk
            // 
            this.chtRisk.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chtRisk.Location = new System.Drawing.Point(118, 27);
            this.chtRisk.Name = "chtRisk";
            this.chtRisk.SeriesSerializable = new DevExpress.XtraCharts.Series[0];
            sideBySideBarSeriesLabel1.LineVisible = true;
            this.chtRisk.SeriesTemplate.Label = sideBySideBarSeriesLabel1;
            this.chtRisk.Size = new System.Drawing.Size(872, 398);
            this.chtRisk.TabIndex = 2;
            
            // 
            // pnlGraphLeft
            // 
            this.pnlGraphLeft.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.pnlGraphLeft.Controls.Add(this.pnlLegend);
            this.pnlGraphLeft.Controls.Add(this.lblCombinedLegend);
            this.pnlGraphLeft.Controls.Add(this.lblSimulatedLegend);
            this.pnlGraphLeft.Controls.Add(this.lblActualLegend);
            this.pnlGraphLeft.Controls.Add(this.radGraphTypes);
            this.pnlGraphLeft.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlGraphLeft.Location = new System.Drawing.Point(0, 27);
            this.pnlGraphLeft.Name = "pnlGraphLeft";
            this.pnlGraphLeft.Size = new System.Drawing.Size(118, 398);
            this.pnlGraphLeft.TabIndex = 1;
            // 
            // pnlLegend
            // 
            this.pnlLegend.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.pnlLegend.Controls.Add(this.lblDate);
            this.pnlLegend.Controls.Add(this.lblToday);
            this.pnlLegend.Controls.Add(this.lcDashedLine);
            this.pnlLegend.Controls.Add(this.lcSolidLine);
            this.pnlLegend.Location = new System.Drawing.Point(0, 198);
            this.pnlLegend.Name = "pnlLegend";
            this.pnlLegend.Size = new System.Drawing.Size(118, 110);
            this.pnlLegend.TabIndex = 8;
            this.pnlLegend.Visible = false;
            // 
            // lblDate
            // 
            this.lblDate.Appearance.Options.UseForeColor = true;
            this.lblDate.Appearance.Options.UseTextOptions = true;
            this.lblDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblDate.Location = new System.Drawing.Point(9, 59);
            this.lblDate.Name = "lblDate";
            this.lblDate.Size = new System.Drawing.Size(100, 20);
            this.lblDate.TabIndex = 9;
            this.lblDate.Text = "Date";
            // 
            // lblToday
            // 
            this.lblToday.Appearance.Options.UseForeColor = true;
            this.lblToday.Appearance.Options.UseTextOptions = true;
            this.lblToday.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblToday.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblToday.Location = new System.Drawing.Point(9, 22);
            this.lblToday.Name = "lblToday";
            this.lblToday.Size = new System.Drawing.Size(100, 20);
            this.lblToday.TabIndex = 8;
            this.lblToday.Text = "Today";
            // 
            // lcDashedLine
            // 
            this.lcDashedLine.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lcDashedLine.Dashed = true;
            this.lcDashedLine.LineWidth = 1F;
            this.lcDashedLine.Location = new System.Drawing.Point(18, 75);
            this.lcDashedLine.Name = "lcDashedLine";
            this.lcDashedLine.Size = new System.Drawing.Size(75, 14);
            this.lcDashedLine.TabIndex = 7;
            // 
            // lcSolidLine
            // 
            this.lcSolidLine.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lcSolidLine.Dashed = false;
            this.lcSolidLine.LineWidth = 1F;
            this.lcSolidLine.Location = new System.Drawing.Point(18, 39);
            this.lcSolidLine.Name = "lcSolidLine";
            this.lcSolidLine.Size = new System.Drawing.Size(75, 14);
            this.lcSolidLine.TabIndex = 6;
            // 
            // lblCombinedLegend
            // 
            this.lblCombinedLegend.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblCombinedLegend.Appearance.Options.UseBackColor = true;
            this.lblCombinedLegend.Appearance.Options.UseForeColor = true;
            this.lblCombinedLegend.Appearance.Options.UseTextOptions = true;
            this.lblCombinedLegend.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblCombinedLegend.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblCombinedLegend.Location = new System.Drawing.Point(9, 366);
            this.lblCombinedLegend.Name = "lblCombinedLegend";
            this.lblCombinedLegend.Size = new System.Drawing.Size(100, 20);
            this.lblCombinedLegend.TabIndex = 3;
            this.lblCombinedLegend.Text = "lblCombinedLegend";
            // 
            // lblSimulatedLegend
            // 
            this.lblSimulatedLegend.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblSimulatedLegend.Appearance.Options.UseBackColor = true;
            this.lblSimulatedLegend.Appearance.Options.UseForeColor = true;
            this.lblSimulatedLegend.Appearance.Options.UseTextOptions = true;
            this.lblSimulatedLegend.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblSimulatedLegend.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblSimulatedLegend.Location = new System.Drawing.Point(9, 340);
            this.lblSimulatedLegend.Name = "lblSimulatedLegend";
            this.lblSimulatedLegend.Size = new System.Drawing.Size(100, 20);
            this.lblSimulatedLegend.TabIndex = 2;
            this.lblSimulatedLegend.Text = "lblSimulatedLegend";
            // 
            // lblActualLegend
            // 
            this.lblActualLegend.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblActualLegend.Appearance.Options.UseBackColor = true;
            this.lblActualLegend.Appearance.Options.UseForeColor = true;
            this.lblActualLegend.Appearance.Options.UseTextOptions = true;
            this.lblActualLegend.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblActualLegend.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblActualLegend.Location = new System.Drawing.Point(9, 314);
            this.lblActualLegend.Name = "lblActualLegend";
            this.lblActualLegend.Size = new System.Drawing.Size(100, 20);
            this.lblActualLegend.TabIndex = 1;
            this.lblActualLegend.Text = "lblActualLegend";
            // 
            // radGraphTypes
            // 
            this.radGraphTypes.Location = new System.Drawing.Point(9, 7);
            this.radGraphTypes.Name = "radGraphTypes";
            this.radGraphTypes.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.radGraphTypes.Properties.Appearance.Options.UseBackColor = true;
            this.radGraphTypes.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.radGraphTypes.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] {
            new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "Delta"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "Gamma"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "$Theta"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "$Vega"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "$Premium"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "$Intrinsic"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "$Profit/Loss")});
            this.radGraphTypes.Size = new System.Drawing.Size(100, 185);
            this.radGraphTypes.TabIndex = 0;
            this.radGraphTypes.SelectedIndexChanged += new System.EventHandler(this.radGraphTypes_SelectedIndexChanged);
            // 
            // upperPaneRiskGraph
            // 
            this.upperPaneRiskGraph.AllowTradesSelection = true;
            this.upperPaneRiskGraph.AllowRiskDataTypeSelection = false;
            this.upperPaneRiskGraph.BackColor = System.Drawing.Color.Transparent;
            this.upperPaneRiskGraph.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
            this.upperPaneRiskGraph.Dock = System.Windows.Forms.DockStyle.Top;
            this.upperPaneRiskGraph.Location = new System.Drawing.Point(0, 0);
            this.upperPaneRiskGraph.Name = "upperPaneRiskGraph";
            this.upperPaneRiskGraph.Size = new System.Drawing.Size(990, 27);
            this.upperPaneRiskGraph.TabIndex = 0;
            // 
            // tabPagePricing
            // 
            this.tabPagePricing.Controls.Add(this.lblMessPricing);
            this.tabPagePricing.Controls.Add(this.grpModifiedPosition);
            this.tabPagePricing.Controls.Add(this.grpCurrentPosition);
            this.tabPagePricing.Controls.Add(this.settingsModified);
            this.tabPagePricing.Controls.Add(this.settingsCurrent);
            this.tabPagePricing.Controls.Add(this.upperPanePricing);
            this.tabPagePricing.Name = "tabPagePricing";
            this.tabPagePricing.Size = new System.Drawing.Size(990, 425);
            this.tabPagePricing.Text = "tabPagePricing";
            // 
            // lblMessPricing
            // 
            this.lblMessPricing.Appearance.Options.UseTextOptions = true;
            this.lblMessPricing.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblMessPricing.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblMessPricing.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblMessPricing.Location = new System.Drawing.Point(0, 27);
            this.lblMessPricing.Name = "lblMessPricing";
            this.lblMessPricing.Size = new System.Drawing.Size(990, 398);
            this.lblMessPricing.TabIndex = 5;
            this.lblMessPricing.Text = "lblMessPricing";
            this.lblMessPricing.Visible = false;
            // 
            // grpModifiedPosition
            // 
            this.grpModifiedPosition.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.grpModifiedPosition.Controls.Add(this.gridModifiedPosition);
            this.grpModifiedPosition.Location = new System.Drawing.Point(3, 312);
            this.grpModifiedPosition.Name = "grpModifiedPosition";
            this.grpModifiedPosition.Size = new System.Drawing.Size(987, 111);
            this.grpModifiedPosition.TabIndex = 4;
            this.grpModifiedPosition.Text = "grpModifiedPosition";
            // 
            // gridModifiedPosition
            // 
            this.gridModifiedPosition.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridModifiedPosition.Location = new System.Drawing.Point(2, 22);
            this.gridModifiedPosition.Name = "gridModifiedPosition";
            this.gridModifiedPosition.Size = new System.Drawing.Size(983, 87);
            this.gridModifiedPosition.TabIndex = 0;
            // 
            // grpCurrentPosition
            // 
            this.grpCurrentPosition.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.grpCurrentPosition.Controls.Add(this.gridCurrentPosition);
            this.grpCurrentPosition.Location = new System.Drawing.Point(3, 188);
            this.grpCurrentPosition.Name = "grpCurrentPosition";
            this.grpCurrentPosition.Size = new System.Drawing.Size(987, 111);
            this.grpCurrentPosition.TabIndex = 3;
            this.grpCurrentPosition.Text = "grpCurrentPosition";
            // 
            // gridCurrentPosition
            // 
            this.gridCurrentPosition.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridCurrentPosition.Location = new System.Drawing.Point(2, 22);
            this.gridCurrentPosition.Name = "gridCurrentPosition";
            this.gridCurrentPosition.Size = new System.Drawing.Size(983, 87);
            this.gridCurrentPosition.TabIndex = 0;
            // 
            // settingsModified
            // 
            this.settingsModified.HeaderColor = System.Drawing.Color.Empty;
            this.settingsModified.Location = new System.Drawing.Point(396, 34);
            this.settingsModified.Name = "settingsModified";
            this.settingsModified.Size = new System.Drawing.Size(387, 148);
            this.settingsModified.TabIndex = 2;
            this.settingsModified.ViewModel = null;
            // 
            // settingsCurrent
            // 
            this.settingsCurrent.HeaderColor = System.Drawing.Color.Empty;
            this.settingsCurrent.Location = new System.Drawing.Point(3, 34);
            this.settingsCurrent.Name = "settingsCurrent";
            this.settingsCurrent.Size = new System.Drawing.Size(387, 148);
            this.settingsCurrent.TabIndex = 1;
            this.settingsCurrent.ViewModel = null;
            // 
            // upperPanePricing
            // 
            this.upperPanePricing.AllowTradesSelection = false;
            this.upperPanePricing.AllowRiskDataTypeSelection = false;
            this.upperPanePricing.BackColor = System.Drawing.Color.Transparent;
            this.upperPanePricing.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
            this.upperPanePricing.Dock = System.Windows.Forms.DockStyle.Top;
            this.upperPanePricing.Location = new System.Drawing.Point(0, 0);
            this.upperPanePricing.Name = "upperPanePricing";
            this.upperPanePricing.Size = new System.Drawing.Size(990, 27);
            this.upperPanePricing.TabIndex = 0;
            // 
            // pnlUpper
            // 
            this.pnlUpper.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.pnlUpper.Controls.Add(this.waitingControl1);
            this.pnlUpper.Controls.Add(this.btnGetLivePrices);
            this.pnlUpper.Controls.Add(this.btnExecute);
            this.pnlUpper.Controls.Add(this.rgpDealerCustomer);
            this.pnlUpper.Controls.Add(this.grpSymbol);
            this.pnlUpper.Controls.Add(this.btnRefresh);
            this.pnlUpper.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlUpper.Location = new System.Drawing.Point(0, 0);
            this.pnlUpper.Name = "pnlUpper";
            this.pnlUpper.Size = new System.Drawing.Size(997, 64);
            this.pnlUpper.TabIndex = 4;
            // 
            // btnGetLivePrices
            // 
            this.btnGetLivePrices.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnGetLivePrices.Location = new System.Drawing.Point(760, 10);
            this.btnGetLivePrices.Name = "btnGetLivePrices";
            this.btnGetLivePrices.Size = new System.Drawing.Size(111, 23);
            this.btnGetLivePrices.TabIndex = 16;
            this.btnGetLivePrices.Text = "Get Live Prices";
            this.btnGetLivePrices.Click += new System.EventHandler(this.btnGetLivePrices_Click);
            // 
            // btnExecute
            // 
            this.btnExecute.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnExecute.Location = new System.Drawing.Point(871, 10);
            this.btnExecute.Name = "btnExecute";
            this.btnExecute.Size = new System.Drawing.Size(111, 23);
            this.btnExecute.TabIndex = 15;
            this.btnExecute.Text = "btnExecute";
            this.btnExecute.Click += new System.EventHandler(this.btnExecute_Click);
            // 
            // rgpDealerCustomer
            // 
            this.rgpDealerCustomer.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.rgpDealerCustomer.Location = new System.Drawing.Point(826, 39);
            this.rgpDealerCustomer.Name = "rgpDealerCustomer";
            this.rgpDealerCustomer.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.rgpDealerCustomer.Properties.Appearance.Options.UseBackColor = true;
            this.rgpDealerCustomer.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.rgpDealerCustomer.Properties.Columns = 2;
            this.rgpDealerCustomer.Size = new System.Drawing.Size(156, 19);
            this.rgpDealerCustomer.TabIndex = 3;
            this.rgpDealerCustomer.SelectedIndexChanged += new System.EventHandler(this.rgpDealerCustomer_SelectedIndexChanged);
            // 
            // grpSymbol
            // 
            this.grpSymbol.Controls.Add(this.btnSigma);
            this.grpSymbol.Controls.Add(this.cboSymbol);
            this.grpSymbol.Controls.Add(this.lblSymbol);
            this.grpSymbol.Location = new System.Drawing.Point(5, 5);
            this.grpSymbol.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat;
            this.grpSymbol.LookAndFeel.UseDefaultLookAndFeel = false;
            this.grpSymbol.Name = "grpSymbol";
            this.grpSymbol.ShowCaption = false;
            this.grpSymbol.Size = new System.Drawing.Size(211, 36);
            this.grpSymbol.TabIndex = 0;
            this.grpSymbol.Text = "grpSymbol";
            // 
            // btnSigma
            // 
            this.btnSigma.Location = new System.Drawing.Point(182, 7);
            this.btnSigma.Name = "btnSigma";
            this.btnSigma.Size = new System.Drawing.Size(23, 23);
            this.btnSigma.TabIndex = 4;
            this.btnSigma.Text = "S";
            this.btnSigma.Click += new System.EventHandler(this.btnSigma_Click);
            // 
            // txtLast
            // 
            this.txtLast.Location = new System.Drawing.Point(271, 8);
            this.txtLast.Name = "txtLast";
            this.txtLast.Size = new System.Drawing.Size(61, 20);
            this.txtLast.TabIndex = 3;
            // 
            // lblLast
            // 
            this.lblLast.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblLast.Appearance.Options.UseBackColor = true;
            this.lblLast.Appearance.Options.UseTextOptions = true;
            this.lblLast.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblLast.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblLast.Location = new System.Drawing.Point(211, 7);
            this.lblLast.Name = "lblLast";
            this.lblLast.Size = new System.Drawing.Size(54, 20);
            this.lblLast.TabIndex = 2;
            this.lblLast.Text = "lblLast";
            // 
            // cboSymbol
            // 
            this.cboSymbol.Location = new System.Drawing.Point(76, 8);
            this.cboSymbol.Name = "cboSymbol";
            this.cboSymbol.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown)});
            this.cboSymbol.Size = new System.Drawing.Size(100, 20);
            this.cboSymbol.TabIndex = 1;
            // 
            // lblSymbol
            // 
            this.lblSymbol.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.lblSymbol.Appearance.Options.UseBackColor = true;
            this.lblSymbol.Appearance.Options.UseTextOptions = true;
            this.lblSymbol.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.lblSymbol.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblSymbol.Location = new System.Drawing.Point(6, 7);
            this.lblSymbol.Name = "lblSymbol";
            this.lblSymbol.Size = new System.Drawing.Size(64, 20);
            this.lblSymbol.TabIndex = 0;
            this.lblSymbol.Text = "lblSymbol";
            // 
            // btnRefresh
            // 
            this.btnRefresh.Location = new System.Drawing.Point(233, 10);
            this.btnRefresh.Name = "btnRefresh";
            this.btnRefresh.Size = new System.Drawing.Size(75, 23);
            this.btnRefresh.TabIndex = 2;
            this.btnRefresh.Text = "Refresh";
            this.btnRefresh.Click += new System.EventHandler(this.btnRefresh_Click);
            // 
            // waitingControl1
            // 
            this.waitingControl1.BackgroundImage = null;
            this.waitingControl1.Location = new System.Drawing.Point(315, 14);
            this.waitingControl1.Name = "waitingControl1";
            this.waitingControl1.OwningForm = "RiskManager";
            this.waitingControl1.refreshRate = 300;
            this.waitingControl1.Size = new System.Drawing.Size(16, 16);
            this.waitingControl1.TabIndex = 17;
            this.waitingControl1.Visible = false;
            // 
            // RiskManagerUserControl
            // 
            this.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.Appearance.Options.UseBackColor = true;
            this.Controls.Add(this.pnlMain);
            this.Name = "RiskManagerUserControl";
            this.Size = new System.Drawing.Size(997, 518);
            this.MinimumSize = new System.Drawing.Size(400, 100); 
            this.Load += new System.EventHandler(this.RiskManagerUserControl_Load);
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).EndInit();
            this.pnlMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).EndInit();
            this.tabControl.ResumeLayout(false);
            this.tabPagePositions.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.positionGridsContainer)).EndInit();
            this.positionGridsContainer.ResumeLayout(false);
            this.tabPageRiskTable.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridRisk)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridViewRisk)).EndInit();
            this.tabPageRiskGraph.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(sideBySideBarSeriesLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chtRisk)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pnlGraphLeft)).EndInit();
            this.pnlGraphLeft.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pnlLegend)).EndInit();
            this.pnlLegend.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.radGraphTypes.Properties)).EndInit();
            this.tabPagePricing.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grpModifiedPosition)).EndInit();
            this.grpModifiedPosition.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grpCurrentPosition)).EndInit();
            this.grpCurrentPosition.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pnlUpper)).EndInit();
            this.pnlUpper.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.rgpDealerCustomer.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpSymbol)).EndInit();
            this.grpSymbol.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.txtLast.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboSymbol.Properties)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private DevExpress.XtraEditors.PanelControl pnlMain;

        private DevExpress.XtraTab.XtraTabControl tabControl;

        private DevExpress.XtraTab.XtraTabPage tabPagePricing;
        private UpperPane upperPanePricing;

        private DevExpress.XtraTab.XtraTabPage tabPagePositions;
        private DevExpress.XtraEditors.SplitContainerControl positionGridsContainer;
        private UpperPane upperPanePositions;

        private DevExpress.XtraTab.XtraTabPage tabPageRiskTable;
        private DevExpress.XtraGrid.GridControl gridRisk;
        private DevExpress.XtraGrid.Views.Grid.GridView gridViewRisk;
        private UpperPane upperPaneRiskTable;

        private DevExpress.XtraTab.XtraTabPage tabPageRiskGraph;
        private DevExpress.XtraCharts.ChartControl chtRisk;
        private DevExpress.XtraEditors.PanelControl pnlGraphLeft;
        private DevExpress.XtraEditors.LabelControl lblCombinedLegend;
        private DevExpress.XtraEditors.LabelControl lblSimulatedLegend;
        private DevExpress.XtraEditors.LabelControl lblActualLegend;
        private DevExpress.XtraEditors.RadioGroup radGraphTypes;
        private UpperPane upperPaneRiskGraph;

        private DevExpress.XtraEditors.PanelControl pnlUpper;
        private DevExpress.XtraEditors.GroupControl grpSymbol;
        private DevExpress.XtraEditors.SimpleButton btnSigma;
        private DevExpress.XtraEditors.TextEdit txtLast;
        private DevExpress.XtraEditors.LabelControl lblLast;
        private DevExpress.XtraEditors.LookUpEdit cboSymbol;
        private DevExpress.XtraEditors.LabelControl lblSymbol;
        private DevExpress.XtraEditors.SimpleButton btnRefresh;
        private SettingsUserControl settingsModified;
        private SettingsUserControl settingsCurrent;
        private RiskManagerGrid gridActualPositions;
        private EditableRiskManagerGrid gridSimulatedPositions;
        private DevExpress.XtraEditors.GroupControl grpModifiedPosition;
        private RiskManagerGrid gridModifiedPosition;
        private DevExpress.XtraEditors.GroupControl grpCurrentPosition;
        private RiskManagerGrid gridCurrentPosition;
        private DevExpress.XtraEditors.RadioGroup rgpDealerCustomer;

        private DevExpress.XtraGrid.Columns.GridColumn colUnderlying;
        private DevExpress.XtraGrid.Columns.GridColumn colDelta;
        private DevExpress.XtraGrid.Columns.GridColumn colGamma;
        private DevExpress.XtraGrid.Columns.GridColumn colTheta;
        private DevExpress.XtraGrid.Columns.GridColumn colVega;
        private DevExpress.XtraGrid.Columns.GridColumn colPremium;
        private DevExpress.XtraGrid.Columns.GridColumn colIntrinsic;
        private DevExpress.XtraGrid.Columns.GridColumn colProfitLoss;
        private DevExpress.XtraGrid.Columns.GridColumn colIncPremium;
        private DevExpress.XtraGrid.Columns.GridColumn colIncPL;
        private DevExpress.XtraGrid.Columns.GridColumn colRequiredMargin;
        private DevExpress.XtraEditors.SimpleButton btnGetLivePrices;
        private DevExpress.XtraEditors.SimpleButton btnExecute;
        private DevExpress.XtraEditors.PanelControl pnlLegend;
        private LineControl lcDashedLine;
        private LineControl lcSolidLine;
        private DevExpress.XtraEditors.LabelControl lblDate;
        private DevExpress.XtraEditors.LabelControl lblToday;
        private DevExpress.XtraEditors.LabelControl lblMessPositions;
        private DevExpress.XtraEditors.LabelControl lblMessRiskTable;
        private DevExpress.XtraEditors.LabelControl lblMessRiskGraph;
        private DevExpress.XtraEditors.LabelControl lblMessPricing;
        private WaitingControl waitingControl1;
    }

}
