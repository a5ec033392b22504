namespace EvtaTro.Tools.StrategyOptimizer.UI.DevEx.Controls
{
    partial class StrategyOptimizerGrid
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private DevExpress.XtraGrid.GridControl grResults;
        private DevExpress.XtraGrid.Views.Grid.GridView resultGridView;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnQty;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnStrategy;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnTenor;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnStrike;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnEntry;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnEntryCurrency;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnExit;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnExitCurrency;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnPL;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnPLCurrency;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnRiskCurrency;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnRoR;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();

                if (m_LanguageService != null)
                {
                    m_LanguageService.CultureChanged -= m_LanguageService_CultureChanged;
                }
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
            grResults = new DevExpress.XtraGrid.GridControl();
            resultGridView = new DevExpress.XtraGrid.Views.Grid.GridView();
            gridColumnQty = new DevExpress.XtraGrid.Columns.GridColumn();
            gridColumnStrategy = new DevExpress.XtraGrid.Columns.GridColumn();
            gridColumnTenor = new DevExpress.XtraGrid.Columns.GridColumn();
            gridColumnStrike = new DevExpress.XtraGrid.Columns.GridColumn();
            gridColumnEntry = new DevExpress.XtraGrid.Columns.GridColumn();
            gridColumnEntryCurrency = new DevExpress.XtraGrid.Columns.GridColumn();
            gridColumnExit = new DevExpress.XtraGrid.Columns.GridColumn();
            gridColumnExitCurrency = new DevExpress.XtraGrid.Columns.GridColumn();
            gridColumnPL = new DevExpress.XtraGrid.Columns.GridColumn();
            gridColumnPLCurrency = new DevExpress.XtraGrid.Columns.GridColumn();
            gridColumnRiskCurrency = new DevExpress.XtraGrid.Columns.GridColumn();
            gridColumnRoR = new DevExpress.XtraGrid.Columns.GridColumn();
            ((System.ComponentModel.ISupportInitialize)grResults).BeginInit();
            ((System.ComponentModel.ISupportInitialize)resultGridView).BeginInit();
            this.SuspendLayout();
            // 
            // grResults
            // 
            this.grResults.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grResults.Location = new System.Drawing.Point(0, 0);
            this.grResults.MainView = this.resultGridView;
            this.grResults.Name = "grResults";
            this.grResults.Size = new System.Drawing.Size(514, 496);
            this.grResults.TabIndex = 1;
            this.grResults.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.resultGridView});
            // 
            // resultGridView
            // 
            this.resultGridView.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.gridColumnQty,
            this.gridColumnStrategy,
            this.gridColumnTenor,
            this.gridColumnStrike,
            this.gridColumnEntry,
            this.gridColumnEntryCurrency,
            this.gridColumnExit,
            this.gridColumnExitCurrency,
            this.gridColumnPL,
            this.gridColumnPLCurrency,
            this.gridColumnRiskCurrency,
            this.gridColumnRoR});
            this.resultGridView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus;
            this.resultGridView.GridControl = this.grResults;
            this.resultGridView.Name = "resultGridView";
            this.resultGridView.OptionsView.ShowGroupPanel = false;
            this.resultGridView.CustomColumnDisplayText += new DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventHandler(this.resultGridView_CustomColumnDisplayText);
            // 
            // gridColumnQty
            // 
            this.gridColumnQty.FieldName = "Quantity";
            this.gridColumnQty.Name = "gridColumnQty";
            this.gridColumnQty.Visible = true;
            this.gridColumnQty.VisibleIndex = 0;
            // 
            // gridColumnStrategy
            // 
            this.gridColumnStrategy.FieldName = "Strategy";
            this.gridColumnStrategy.Name = "gridColumnStrategy";
            this.gridColumnStrategy.Visible = true;
            this.gridColumnStrategy.VisibleIndex = 1;
            // 
            // gridColumnTenor
            // 
            this.gridColumnTenor.FieldName = "Tenor";
            this.gridColumnTenor.Name = "gridColumnTenor";
            this.gridColumnTenor.Visible = true;
            this.gridColumnTenor.VisibleIndex = 2;
            // 
            // gridColumnStrike
            // 
            this.gridColumnStrike.FieldName = "Strike";
            this.gridColumnStrike.Name = "gridColumnStrike";
            this.gridColumnStrike.Visible = true;
            this.gridColumnStrike.VisibleIndex = 3;
            // 
            // gridColumnEntry
            // 
            this.gridColumnEntry.FieldName = "Entry";
            this.gridColumnEntry.Name = "gridColumnEntry";
            this.gridColumnEntry.Visible = true;
            this.gridColumnEntry.VisibleIndex = 4;
            // 
            // gridColumnEntryCurrency
            // 
            this.gridColumnEntryCurrency.FieldName = "EntryCurrency";
            this.gridColumnEntryCurrency.Name = "gridColumnEntryCurrency";
            this.gridColumnEntryCurrency.Visible = true;
            this.gridColumnEntryCurrency.VisibleIndex = 5;
            // 
            // gridColumnExit
            // 
            this.gridColumnExit.FieldName = "Exit";
            this.gridColumnExit.Name = "gridColumnExit";
            this.gridColumnExit.Visible = true;
            this.gridColumnExit.VisibleIndex = 6;
            // 
            // gridColumnExitCurrency
            // 
            this.gridColumnExitCurrency.FieldName = "ExitCurrency";
            this.gridColumnExitCurrency.Name = "gridColumnExitCurrency";
            this.gridColumnExitCurrency.Visible = true;
            this.gridColumnExitCurrency.VisibleIndex = 7;
            // 
            // gridColumnPL
            // 
            this.gridColumnPL.FieldName = "PL";
            this.gridColumnPL.Name = "gridColumnPL";
            this.gridColumnPL.Visible = true;
            this.gridColumnPL.VisibleIndex = 8;
            // 
            // gridColumnPLCurrency
            // 
            this.gridColumnPLCurrency.FieldName = "PLCurrency";
            this.gridColumnPLCurrency.Name = "gridColumnPLCurrency";
            this.gridColumnPLCurrency.Visible = true;
            this.gridColumnPLCurrency.VisibleIndex = 9;
            // 
            // gridColumnRiskCurrency
            // 
            this.gridColumnRiskCurrency.FieldName = "RiskCurrency";
            this.gridColumnRiskCurrency.Name = "gridColumnRiskCurrency";
            this.gridColumnRiskCurrency.Visible = true;
            this.gridColumnRiskCurrency.VisibleIndex = 10;
            // 
            // gridColumnRoR
            // 
            this.gridColumnRoR.FieldName = "RoR";
            this.gridColumnRoR.Name = "gridColumnRoR";
            this.gridColumnRoR.Visible = true;
            this.gridColumnRoR.VisibleIndex = 11;
            // 
            // StrategyOptimizerGrid
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grResults);
            this.Name = "StrategyOptimizerGrid";
            this.Size = new System.Drawing.Size(514, 496);
            ((System.ComponentModel.ISupportInitialize)grResults).EndInit();
            ((System.ComponentModel.ISupportInitialize)resultGridView).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

    }
}
