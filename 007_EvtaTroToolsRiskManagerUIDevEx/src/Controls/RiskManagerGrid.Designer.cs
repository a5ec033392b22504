namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls {
    partial class RiskManagerGrid {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.gridPositions = new GridWithTotals();
            this.gridView = new GridWithTotalsView();
            this.gridColumnSymbol = new DevExpress.XtraGrid.Columns.GridColumn();
            this.repositoryItemLookUpEditSymbol = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.gridColumnTenor = new DevExpress.XtraGrid.Columns.GridColumn();
            this.repositoryItemLookUpEditTenor = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.repositoryItemDateEditTenor = new EvtaTro.Tools.Common.UI.DevEx.Repositories.PTDevxRepositoryItemDateEdit();
            this.gridColumnBS = new DevExpress.XtraGrid.Columns.GridColumn();
            this.repositoryItemLookUpEditBS = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.gridColumnType = new DevExpress.XtraGrid.Columns.GridColumn();
            this.repositoryItemLookUpEditType = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.gridColumnStrike = new DevExpress.XtraGrid.Columns.GridColumn();
            this.repositoryItemSpinEditStrike = new DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit();
            this.gridColumnQty = new DevExpress.XtraGrid.Columns.GridColumn();
            this.repositoryItemSpinEditQty = new DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit();
            this.gridColumnFilled = new DevExpress.XtraGrid.Columns.GridColumn();
            this.repositoryItemSpinEditFilled = new DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit();
            this.gridColumnOffset = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnDelta = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnGamma = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnTheta = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnVega = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnPremium = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnIntrinsic = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumnPL = new DevExpress.XtraGrid.Columns.GridColumn();
            ((System.ComponentModel.ISupportInitialize)(this.gridPositions)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridView)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemLookUpEditSymbol)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemLookUpEditTenor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemDateEditTenor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemLookUpEditBS)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemLookUpEditType)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemSpinEditStrike)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemSpinEditQty)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemSpinEditFilled)).BeginInit();
            this.SuspendLayout();
            // 
            // gridPositions
            // 
            this.gridPositions.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridPositions.Location = new System.Drawing.Point(0, 0);
            this.gridPositions.MainView = this.gridView;
            this.gridPositions.MaximumSize = new System.Drawing.Size(10000, 10000);
            this.gridPositions.MinimumSize = new System.Drawing.Size(200, 200);
            this.gridPositions.Name = "gridPositions";
            this.gridPositions.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] {
            this.repositoryItemSpinEditStrike,
            this.repositoryItemSpinEditQty,
            this.repositoryItemSpinEditFilled,
            this.repositoryItemLookUpEditSymbol,
            this.repositoryItemLookUpEditTenor,
            this.repositoryItemDateEditTenor,
            this.repositoryItemLookUpEditType,
            this.repositoryItemLookUpEditBS});
            this.gridPositions.Size = new System.Drawing.Size(798, 450);
            this.gridPositions.TabIndex = 3;
            this.gridPositions.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.gridView});
            // 
            // gridView
            // 
            this.gridView.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.gridColumnSymbol,
            this.gridColumnTenor,
            this.gridColumnBS,
            this.gridColumnType,
            this.gridColumnStrike,
            this.gridColumnQty,
            this.gridColumnFilled,
            this.gridColumnOffset,
            this.gridColumnDelta,
            this.gridColumnGamma,
            this.gridColumnTheta,
            this.gridColumnVega,
            this.gridColumnPremium,
            this.gridColumnIntrinsic,
            this.gridColumnPL});
            this.gridView.FooterPanelHeight = 100;
            this.gridView.GridColumns = null;
            this.gridView.GridControl = this.gridPositions;
            this.gridView.Name = "gridView";
            this.gridView.TotalActual = null;
            this.gridView.TotalCombined = null;
            this.gridView.TotalsBackColor = System.Drawing.Color.Empty;
            this.gridView.TotalSimulated = null;
            this.gridView.CustomColumnDisplayText += new DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventHandler(this.gridView_CustomColumnDisplayText);
            // 
            // gridColumnSymbol
            // 
            this.gridColumnSymbol.Caption = "gridColumnSymbol";
            this.gridColumnSymbol.ColumnEdit = this.repositoryItemLookUpEditSymbol;
            this.gridColumnSymbol.FieldName = "Symbol";
            this.gridColumnSymbol.MinWidth = 55;
            this.gridColumnSymbol.Name = "gridColumnSymbol";
            this.gridColumnSymbol.Visible = true;
            this.gridColumnSymbol.VisibleIndex = 0;
            this.gridColumnSymbol.Width = 73;
            // 
            // repositoryItemLookUpEditSymbol
            // 
            this.repositoryItemLookUpEditSymbol.AutoHeight = false;
            this.repositoryItemLookUpEditSymbol.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.repositoryItemLookUpEditSymbol.Name = "repositoryItemLookUpEditSymbol";
            // 
            // gridColumnTenor
            // 
            this.gridColumnTenor.Caption = "gridColumnTenor";
            if( this is EditableRiskManagerGrid)
            {
                this.gridColumnTenor.ColumnEdit = this.repositoryItemDateEditTenor;
            }
            this.gridColumnTenor.FieldName = "Expiry";
            this.gridColumnTenor.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime;
            this.gridColumnTenor.MinWidth = 40;
            this.gridColumnTenor.Name = "gridColumnTenor";
            this.gridColumnTenor.Visible = true;
            this.gridColumnTenor.VisibleIndex = 1;
            this.gridColumnTenor.Width = 59;
            // 
            // repositoryItemLookUpEditTenor
            // 
            this.repositoryItemLookUpEditTenor.AutoHeight = false;
            this.repositoryItemLookUpEditTenor.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.repositoryItemLookUpEditTenor.Name = "repositoryItemLookUpEditTenor";
            // 
            // repositoryItemDateEditTenor
            // 
            this.repositoryItemDateEditTenor.AutoHeight = false;
            this.repositoryItemDateEditTenor.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.repositoryItemDateEditTenor.Name = "repositoryItemDateEditTenor";
            // 
            // gridColumnBS
            // 
            this.gridColumnBS.Caption = "gridColumnBS";
            this.gridColumnBS.ColumnEdit = this.repositoryItemLookUpEditBS;
            this.gridColumnBS.FieldName = "BS";
            this.gridColumnBS.MinWidth = 40;
            this.gridColumnBS.Name = "gridColumnBS";
            this.gridColumnBS.Visible = true;
            this.gridColumnBS.VisibleIndex = 2;
            this.gridColumnBS.Width = 40;
            // 
            // repositoryItemLookUpEditBS
            // 
            this.repositoryItemLookUpEditBS.AutoHeight = false;
            this.repositoryItemLookUpEditBS.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.repositoryItemLookUpEditBS.Name = "repositoryItemLookUpEditBS";
            // 
            // gridColumnType
            // 
            this.gridColumnType.Caption = "gridColumnType";
            this.gridColumnType.ColumnEdit = this.repositoryItemLookUpEditType;
            this.gridColumnType.FieldName = "Type";
            this.gridColumnType.MinWidth = 40;
            this.gridColumnType.Name = "gridColumnType";
            this.gridColumnType.Visible = true;
            this.gridColumnType.VisibleIndex = 3;
            this.gridColumnType.Width = 40;
            // 
            // repositoryItemLookUpEditType
            // 
            this.repositoryItemLookUpEditType.AutoHeight = false;
            this.repositoryItemLookUpEditType.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.repositoryItemLookUpEditType.Name = "repositoryItemLookUpEditType";
            // 
            // gridColumnStrike
            // 
            this.gridColumnStrike.Caption = "gridColumnStrike";
            this.gridColumnStrike.ColumnEdit = this.repositoryItemSpinEditStrike;
            this.gridColumnStrike.FieldName = "Strike";
            this.gridColumnStrike.MinWidth = 50;
            this.gridColumnStrike.Name = "gridColumnStrike";
            this.gridColumnStrike.Visible = true;
            this.gridColumnStrike.VisibleIndex = 4;
            this.gridColumnStrike.Width = 50;
            // 
            // repositoryItemSpinEditStrike
            // 
            this.repositoryItemSpinEditStrike.AutoHeight = false;
            this.repositoryItemSpinEditStrike.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.repositoryItemSpinEditStrike.Name = "repositoryItemSpinEditStrike";
            // 
            // gridColumnQty
            // 
            this.gridColumnQty.Caption = "gridColumnQty";
            this.gridColumnQty.ColumnEdit = this.repositoryItemSpinEditQty;
            this.gridColumnQty.FieldName = "Quantity";
            this.gridColumnQty.MinWidth = 40;
            this.gridColumnQty.Name = "gridColumnQty";
            this.gridColumnQty.Visible = true;
            this.gridColumnQty.VisibleIndex = 5;
            this.gridColumnQty.Width = 40;
            // 
            // repositoryItemSpinEditQty
            // 
            this.repositoryItemSpinEditQty.AutoHeight = false;
            this.repositoryItemSpinEditQty.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.repositoryItemSpinEditQty.Name = "repositoryItemSpinEditQty";
            // 
            // gridColumnFilled
            // 
            this.gridColumnFilled.Caption = "gridColumnFilled";
            this.gridColumnFilled.ColumnEdit = this.repositoryItemSpinEditFilled;
            this.gridColumnFilled.FieldName = "Filled";
            this.gridColumnFilled.MinWidth = 50;
            this.gridColumnFilled.Name = "gridColumnFilled";
            this.gridColumnFilled.Visible = true;
            this.gridColumnFilled.VisibleIndex = 6;
            this.gridColumnFilled.Width = 50;
            // 
            // repositoryItemSpinEditFilled
            // 
            this.repositoryItemSpinEditFilled.AutoHeight = false;
            this.repositoryItemSpinEditFilled.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.repositoryItemSpinEditFilled.Name = "repositoryItemSpinEditFilled";
            // 
            // gridColumnOffset
            // 
            this.gridColumnOffset.Caption = "gridColumnOffset";
            this.gridColumnOffset.FieldName = "Offset";
            this.gridColumnOffset.MinWidth = 50;
            this.gridColumnOffset.Name = "gridColumnOffset";
            this.gridColumnOffset.Visible = true;
            this.gridColumnOffset.VisibleIndex = 7;
            this.gridColumnOffset.Width = 50;
            // 
            // gridColumnDelta
            // 
            this.gridColumnDelta.Caption = "gridColumnDelta";
            this.gridColumnDelta.FieldName = "Delta";
            this.gridColumnDelta.MinWidth = 50;
            this.gridColumnDelta.Name = "gridColumnDelta";
            this.gridColumnDelta.Visible = true;
            this.gridColumnDelta.VisibleIndex = 8;
            this.gridColumnDelta.Width = 50;
            // 
            // gridColumnGamma
            // 
            this.gridColumnGamma.Caption = "gridColumnGamma";
            this.gridColumnGamma.FieldName = "Gamma";
            this.gridColumnGamma.MinWidth = 50;
            this.gridColumnGamma.Name = "gridColumnGamma";
            this.gridColumnGamma.Visible = true;
            this.gridColumnGamma.VisibleIndex = 9;
            this.gridColumnGamma.Width = 50;
            // 
            // gridColumnTheta
            // 
            this.gridColumnTheta.Caption = "gridColumnTheta";
            this.gridColumnTheta.FieldName = "Theta";
            this.gridColumnTheta.MinWidth = 50;
            this.gridColumnTheta.Name = "gridColumnTheta";
            this.gridColumnTheta.Visible = true;
            this.gridColumnTheta.VisibleIndex = 10;
            this.gridColumnTheta.Width = 50;
            // 
            // gridColumnVega
            // 
            this.gridColumnVega.Caption = "gridColumnVega";
            this.gridColumnVega.FieldName = "Vega";
            this.gridColumnVega.MinWidth = 50;
            this.gridColumnVega.Name = "gridColumnVega";
            this.gridColumnVega.Visible = true;
            this.gridColumnVega.VisibleIndex = 11;
            this.gridColumnVega.Width = 50;
            // 
            // gridColumnPremium
            // 
            this.gridColumnPremium.Caption = "gridColumnPremium";
            this.gridColumnPremium.FieldName = "Premium";
            this.gridColumnPremium.MinWidth = 60;
            this.gridColumnPremium.Name = "gridColumnPremium";
            this.gridColumnPremium.Visible = true;
            this.gridColumnPremium.VisibleIndex = 12;
            this.gridColumnPremium.Width = 60;
            // 
            // gridColumnIntrinsic
            // 
            this.gridColumnIntrinsic.Caption = "gridColumnIntrinsic";
            this.gridColumnIntrinsic.FieldName = "Intrinsic";
            this.gridColumnIntrinsic.MinWidth = 60;
            this.gridColumnIntrinsic.Name = "gridColumnIntrinsic";
            this.gridColumnIntrinsic.Visible = true;
            this.gridColumnIntrinsic.VisibleIndex = 13;
            this.gridColumnIntrinsic.Width = 60;
            // 
            // gridColumnPL
            // 
            this.gridColumnPL.Caption = "gridColumnPL";
            this.gridColumnPL.FieldName = "PL";
            this.gridColumnPL.MinWidth = 60;
            this.gridColumnPL.Name = "gridColumnPL";
            this.gridColumnPL.Visible = true;
            this.gridColumnPL.VisibleIndex = 14;
            this.gridColumnPL.Width = 60;
            // 
            // RiskManagerGrid
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.gridPositions);
            this.Name = "RiskManagerGrid";
            this.Size = new System.Drawing.Size(798, 450);
            ((System.ComponentModel.ISupportInitialize)(this.gridPositions)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridView)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemLookUpEditSymbol)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemLookUpEditTenor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemDateEditTenor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemLookUpEditBS)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemLookUpEditType)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemSpinEditStrike)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemSpinEditQty)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemSpinEditFilled)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
        private GridWithTotals gridPositions;
        private DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit repositoryItemSpinEditQty;
        private DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit repositoryItemSpinEditFilled;
        private DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit repositoryItemLookUpEditSymbol;
        private DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit repositoryItemLookUpEditTenor;
        private Common.UI.DevEx.Repositories.PTDevxRepositoryItemDateEdit repositoryItemDateEditTenor;
        private DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit repositoryItemSpinEditStrike;
        private DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit repositoryItemLookUpEditBS;
        private DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit repositoryItemLookUpEditType;
        private GridWithTotalsView gridView;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnSymbol;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnTenor;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnBS;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnType;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnStrike;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnQty;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnFilled;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnOffset;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnDelta;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnGamma;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnTheta;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnVega;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnPremium;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnIntrinsic;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumnPL;
    }
}
