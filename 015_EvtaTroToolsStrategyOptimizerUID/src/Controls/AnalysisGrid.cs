/*
 * Shows an AnalysisTable in a DevExpress grid with one Underlying column and nine value columns
 * bound to the fields Value1 to Value9. Setup is called after construction: it stores the language
 * service, subscribes to its culture changes, runs the GridHelper setup and formats every column.
 * Assigning DataSource then binds the rows, hands the target price row to the helper and rewrites
 * the value column captions from the table. The two SetupFormating methods change number formats
 * afterwards, and Dispose drops the culture subscription.
 */
namespace EvtaTro.Tools.StrategyOptimizer.UI.DevEx.Controls
{
    using System;

    using DevExpress.XtraGrid.Columns;

    using EvtaTro.Tools.Common.Services.Language;
    using EvtaTro.Tools.Common.Services.Logging;
    using EvtaTro.Tools.Common.Services.Style.Data;
    using EvtaTro.Tools.Common.UI.DevEx.Helpers;
    using EvtaTro.Tools.Common.UI.Data;
    using EvtaTro.Tools.StrategyOptimizer.Model.Data;

    public class AnalysisGrid : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Built in the constructor around gridView; all setup, formatting and style calls go
        /// through it.
        /// </summary>
        private readonly GridHelper m_GridHelper;
        private ILanguageService m_LanguageService;

        private System.ComponentModel.IContainer components;
        private DevExpress.XtraGrid.GridControl gridControl;
        private DevExpress.XtraGrid.Views.Grid.GridView gridView;
        private DevExpress.XtraGrid.Views.Grid.GridView gridView3;
        private GridColumn gridColumnUnderlying;
        private GridColumn gridColumnValue1;
        private GridColumn gridColumnValue2;
        private GridColumn gridColumnValue3;
        private GridColumn gridColumnValue4;
        private GridColumn gridColumnValue5;
        private GridColumn gridColumnValue6;
        private GridColumn gridColumnValue7;
        private GridColumn gridColumnValue8;
        private GridColumn gridColumnValue9;

        public AnalysisGrid()
        {
            this.InitializeComponent();

            // InitializeComponent must run first, otherwise the helper would wrap a null gridView.
            this.m_GridHelper = new GridHelper(this.gridView);
        }

        public AnalysisTable DataSource
        {
            set
            {
                // Each assignment rebinds Rows, passes only TargetPriceRow as a marked row and
                // rebuilds the captions, since each table supplies its own.
                this.gridControl.DataSource = value.Rows;
                this.m_GridHelper.MarkedRows = new int[] { value.TargetPriceRow };
                this.UpdateColumnCaptions(value);
            }
        }

        public GridStyle GridStyle
        {
            set
            {
                if (this.m_GridHelper == null)
                {
                    return;
                }

                this.m_GridHelper.GridStyle = value;
            }
        }

        public void Setup(ILanguageService LanguageService)
        {
            try
            {
                this.m_LanguageService = LanguageService;

                if (this.m_LanguageService != null)
                {
                    this.m_LanguageService.CultureChanged += LanguageService_CultureChanged;
                }

                m_GridHelper.SetupGrid();

                this.SetupColumns();

                this.m_GridHelper.FormatColCaption(gridColumnUnderlying, LanguageService.GetString("label.underlying.titlecase"));

                // This runs after SetupColumns, so the underlying column gets the regular four-decimal
                // setup on top of its caption setup.
                this.m_GridHelper.SetupRegularGridColumn(gridColumnUnderlying, DoubleFormat.FourDecimalDigits);
                
            }
            catch (Exception ex)
            {
                // Exceptions are logged and not rethrown, so the caller gets no sign that setup
                // stopped partway.
                LoggingService.Instance.Log(ex);
            }
        }

        public void SetupFormatingForUnderlying(DoubleFormat doubleFormat)
        {
            this.m_GridHelper.SetColumnFormating(gridColumnUnderlying, doubleFormat);
        }

        /// <summary>
        /// Sets the same format on all nine value columns; the underlying column uses
        /// SetupFormatingForUnderlying.
        /// </summary>
        public void SetupFormating(DoubleFormat doubleFormat)
        {
            this.m_GridHelper.SetColumnFormating(gridColumnValue1, doubleFormat);
            this.m_GridHelper.SetColumnFormating(gridColumnValue2, doubleFormat);
            this.m_GridHelper.SetColumnFormating(gridColumnValue3, doubleFormat);
            this.m_GridHelper.SetColumnFormating(gridColumnValue4, doubleFormat);
            this.m_GridHelper.SetColumnFormating(gridColumnValue5, doubleFormat);
            this.m_GridHelper.SetColumnFormating(gridColumnValue6, doubleFormat);
            this.m_GridHelper.SetColumnFormating(gridColumnValue7, doubleFormat);
            this.m_GridHelper.SetColumnFormating(gridColumnValue8, doubleFormat);
            this.m_GridHelper.SetColumnFormating(gridColumnValue9, doubleFormat);
        }

        /// <summary>
        /// Does nothing until Setup has stored a non-null language service. Caption i from the
        /// table goes to the column with field Value(i+1), so caption 0 goes to Value1; a null or
        /// empty caption falls back to the localized lbl.expiry string.
        /// </summary>
        public void UpdateColumnCaptions(AnalysisTable table)
        {
            if (this.m_LanguageService != null)
            {
                for (int i = 0; i < 9; i++)
                {
                    this.gridView.Columns[GetFieldNameByIndex(i)].Caption = table.GetValueColumnCaption(i);
                    if (string.IsNullOrEmpty(this.gridView.Columns[GetFieldNameByIndex(i)].Caption))
                    {
                        this.gridView.Columns[GetFieldNameByIndex(i)].Caption = m_LanguageService.GetString("lbl.expiry");
                    }
                }
            }
        }

        /// <summary>
        /// Maps a zero-based index to a field name: 0 gives Value1 and 8 gives Value9. These must
        /// match the FieldName values set in InitializeComponent for the column lookup to find a
        /// column.
        /// </summary>
        private string GetFieldNameByIndex(int index)
        {
            return string.Format("Value{0}", index + 1);
        }
        private void SetupColumns()
        {
            // Every column except the underlying one gets the regular Default setup.
            foreach (GridColumn col in this.gridView.Columns)
            {
                if (col == gridColumnUnderlying)
                {
                    this.m_GridHelper.SetupCaptionGridColumn(col, DoubleFormat.FourDecimalDigits);
                    continue;
                }

                this.m_GridHelper.SetupRegularGridColumn(col, DoubleFormat.Default);

            }
        }

        /// <summary>
        /// Refreshes only the underlying caption; value captions change when DataSource is next
        /// set.
        /// </summary>
        void LanguageService_CultureChanged(object sender, EventArgs e)
        {
            gridColumnUnderlying.Caption = m_LanguageService.GetString("label.underlying.titlecase");
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }

                if (this.m_LanguageService != null)
                {
                    // Unsubscribing stops the language service's event from keeping a reference to
                    // this disposed control.
                    this.m_LanguageService.CultureChanged -= LanguageService_CultureChanged;
                }
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Underlying sits at visible index 0 and Value1 to Value9 at 1 to 9; gridView3 is in the
        /// view collection, but gridView is the main view.
        /// </summary>
        private void InitializeComponent()
        {
            this.gridControl = new DevExpress.XtraGrid.GridControl();
            this.gridView = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.gridView3 = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.gridColumnUnderlying = new GridColumn();
            this.gridColumnValue1 = new GridColumn();
            this.gridColumnValue2 = new GridColumn();
            this.gridColumnValue3 = new GridColumn();
            this.gridColumnValue4 = new GridColumn();
            this.gridColumnValue5 = new GridColumn();
            this.gridColumnValue6 = new GridColumn();
            this.gridColumnValue7 = new GridColumn();
            this.gridColumnValue8 = new GridColumn();
            this.gridColumnValue9 = new GridColumn();
            ((System.ComponentModel.ISupportInitialize)(this.gridControl)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridView)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridView3)).BeginInit();
            this.SuspendLayout();
            // 
            // gridControl
            // 
            this.gridControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridControl.Location = new System.Drawing.Point(0, 0);
            this.gridControl.MainView = this.gridView;
            this.gridControl.Name = "grTable";
            this.gridControl.Size = new System.Drawing.Size(567, 333);
            this.gridControl.TabIndex = 1;
            this.gridControl.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.gridView,
            this.gridView3});
            // 
            // gridView
            // 
            this.gridView.Columns.AddRange(new GridColumn[] {
            this.gridColumnUnderlying,
            this.gridColumnValue1,
            this.gridColumnValue2,
            this.gridColumnValue3,
            this.gridColumnValue4,
            this.gridColumnValue5,
            this.gridColumnValue6,
            this.gridColumnValue7,
            this.gridColumnValue8,
            this.gridColumnValue9});
            this.gridView.GridControl = this.gridControl;
            this.gridView.Name = "analysisTableGraphView";
            this.gridView.OptionsView.ShowGroupPanel = false;
            this.gridView.OptionsView.ColumnAutoWidth = true;
            this.gridView.OptionsView.RowAutoHeight = false;
            // 
            // gridView3
            // 
            this.gridView3.GridControl = this.gridControl;
            this.gridView3.Name = "gridView3";
            // 
            // gridColumnUnderlying
            // 
            this.gridColumnUnderlying.FieldName = "Underlying";
            this.gridColumnUnderlying.Name = "gridColumnUnderlying";
            this.gridColumnUnderlying.Visible = true;
            this.gridColumnUnderlying.VisibleIndex = 0;
            // 
            // gridColumnValue1
            // 
            this.gridColumnValue1.Caption = "Value 1";
            this.gridColumnValue1.FieldName = "Value1";
            this.gridColumnValue1.Name = "gridColumnValue1";
            this.gridColumnValue1.Visible = true;
            this.gridColumnValue1.VisibleIndex = 1;
            // 
            // gridColumnValue2
            // 
            this.gridColumnValue2.Caption = "Value 2";
            this.gridColumnValue2.FieldName = "Value2";
            this.gridColumnValue2.Name = "gridColumnValue2";
            this.gridColumnValue2.Visible = true;
            this.gridColumnValue2.VisibleIndex = 2;
            // 
            // gridColumnValue3
            // 
            this.gridColumnValue3.Caption = "Value 3";
            this.gridColumnValue3.FieldName = "Value3";
            this.gridColumnValue3.Name = "gridColumnValue3";
            this.gridColumnValue3.Visible = true;
            this.gridColumnValue3.VisibleIndex = 3;
            // 
            // gridColumnValue4
            // 
            this.gridColumnValue4.Caption = "Value 4";
            this.gridColumnValue4.FieldName = "Value4";
            this.gridColumnValue4.Name = "gridColumnValue4";
            this.gridColumnValue4.Visible = true;
            this.gridColumnValue4.VisibleIndex = 4;
            // 
            // gridColumnValue5
            // 
            this.gridColumnValue5.Caption = "Value 5";
            this.gridColumnValue5.FieldName = "Value5";
            this.gridColumnValue5.Name = "gridColumnValue5";
            this.gridColumnValue5.Visible = true;
            this.gridColumnValue5.VisibleIndex = 5;
            // 
            // gridColumnValue6
            // 
            this.gridColumnValue6.Caption = "Value 6";
            this.gridColumnValue6.FieldName = "Value6";
            this.gridColumnValue6.Name = "gridColumnValue6";
            this.gridColumnValue6.Visible = true;
            this.gridColumnValue6.VisibleIndex = 6;
            // 
            // gridColumnValue7
            // 
            this.gridColumnValue7.Caption = "Value 7";
            this.gridColumnValue7.FieldName = "Value7";
            this.gridColumnValue7.Name = "gridColumnValue7";
            this.gridColumnValue7.Visible = true;
            this.gridColumnValue7.VisibleIndex = 7;
            // 
            // gridColumnValue8
            // 
            this.gridColumnValue8.Caption = "Value 8";
            this.gridColumnValue8.FieldName = "Value8";
            this.gridColumnValue8.Name = "gridColumnValue8";
            this.gridColumnValue8.Visible = true;
            this.gridColumnValue8.VisibleIndex = 8;
            // 
            // gridColumnValue9
            // 
            this.gridColumnValue9.Caption = "Value 9";
            this.gridColumnValue9.FieldName = "Value9";
            this.gridColumnValue9.Name = "gridColumnValue9";
            this.gridColumnValue9.Visible = true;
            this.gridColumnValue9.VisibleIndex = 9;
            // 
            // AnalysisGrid
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.gridControl);
            this.Name = "AnalysisGrid";
            this.Size = new System.Drawing.Size(567, 333);
            ((System.ComponentModel.ISupportInitialize)(this.gridControl)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridView)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridView3)).EndInit();
            this.ResumeLayout(false);
        }
        
    }
}
