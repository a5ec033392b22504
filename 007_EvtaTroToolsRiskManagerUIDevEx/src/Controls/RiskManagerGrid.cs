/*
 * A DevExpress WinForms control that shows position rows in a grid with totals. It binds the rows
 * and totals, localizes captions, lookup lists and the expiry date format, formats numeric cells
 * per row, and raises SymbolDoubleClick when a symbol cell is double-clicked. The constructor
 * builds the designer components, tags every column with a PositionsTableColumns value and creates
 * a GridHelper; the later lookups, sorting and display-text code all depend on those tags. Callers
 * then assign LanguageService, PositionsTableInfoProvider and DataSource and call Setup, and each
 * setter immediately reconfigures the grid from the stored value. Code paths that differ for the
 * editable grid check whether this is an EditableRiskManagerGrid.
 */
using System;
using System.Linq;
using System.Text;
using System.Drawing;
using System.Windows.Forms;

using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;

using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Views.Base;

using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.Services.Style.Data;

using EvtaTro.Tools.RiskManager.View.Utils;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;
using EvtaTro.Tools.RiskManager.View.ViewModel;
using EvtaTro.Tools.RiskManager.View.Data;

using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.Common.UI.DevEx.Repositories;
using EvtaTro.Tools.Common.Services.Language;

using GridHelper = EvtaTro.Tools.Common.UI.DevEx.Helpers.GridHelper;
using FormatHelper = EvtaTro.Tools.Common.UI.Helpers.FormatHelper;

namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls
{
    /// <summary>
    /// Base class for Plain and Editable Risk Manager grids.
    /// </summary>
    public partial class RiskManagerGrid : UserControl
    {
        /// <summary>
        /// Set only through DataSource; BindToDataSource and SortPositions read it with no null
        /// check, so it must be assigned before they run.
        /// </summary>
        private PositionsTableView m_DataSource;
        /// <summary>
        /// Supplies the lookup lists and tenors; while it is null, the editor setup and item-text
        /// update methods return without doing anything.
        /// </summary>
        private IPositionsTableInfoProvider m_PositionsTableInfoProvider;
        /// <summary>
        /// Wraps gridView; Setup, sorting, styling and column auto-sizing all go through this one
        /// helper.
        /// </summary>
        private GridHelper m_GridHelper;
        /// <summary>
        /// Backing field for LanguageService; Dispose also reads it to detach the CultureChanged
        /// handler.
        /// </summary>
        private ILanguageService m_languageService;

        /// <summary>
        /// Raised when a symbol cell is double clicked.
        /// </summary>
        public event EventHandler<SymbolDoubleClickEventArgs> SymbolDoubleClick;
        
        /// <summary>
        /// Constructor.
        /// </summary>
        public RiskManagerGrid()
        {
            // The designer components must exist before TagColumns and GridHelper touch the
            // columns and the view.
            InitializeComponent();

            // Tags are set before any display-text event or GetColumn call can run, because both
            // cast Tag to PositionsTableColumns.
            TagColumns();
            m_GridHelper = new GridHelper( gridView );

            // Attached in code, unlike CustomColumnDisplayText, which the designer wires; it
            // colours error rows for the whole life of the control.
            gridView.RowCellStyle += gridView_RowCellStyle;
        }

        /// <summary>
        /// Assigning a non-null service right away localizes the captions and the tenor format and
        /// subscribes to CultureChanged; assigning null changes nothing on screen.
        /// </summary>
        public ILanguageService LanguageService
        {
            private get { return m_languageService; }
            set { 
                   m_languageService = value;
                   SetLocalization();
                }
        }

        /// <summary>
        /// DataSource for the grid
        /// </summary>
        public PositionsTableView DataSource
        {
            // Write-only; each assignment rebinds totals and rows, reapplies the stored sort and
            // auto-sizes the columns. It expects a non-null view, because BindToDataSource reads
            // its totals and TableData directly.
            set
            {
                m_DataSource = value;

                BindToDataSource();

                m_GridHelper.AutoSizeColumns();
            }
        }

        /// <summary>
        /// Column editors provider.
        /// </summary>
        public IPositionsTableInfoProvider PositionsTableInfoProvider
        {
            // Write-only; each assignment rebuilds the default lookup editors first and then calls
            // the virtual hook, so overrides see the provider already stored.
            set
            {
                m_PositionsTableInfoProvider = value;

                SetupDefaultColumnEditors();
                SetupCustomColumnEditors();
            }
        }

        public bool IsHotTrackingEnabled
        {
            set
            {
                m_GridHelper.IsHotTrackingEnabled = true;
            }
        }

        /// <summary>
        /// Tenors look up column editor repository item.
        /// </summary>
        public RepositoryItemLookUpEdit TenorLookUpEditRepositoryItem
        {
            // Exposes the tenor lookup item so callers can configure it; SetupDefaultTenors fills
            // it only in the editable grid.
            get { return repositoryItemLookUpEditTenor; }
        }

        /// <summary>
        /// Tenors date time repository item.
        /// </summary>
        public RepositoryItemDateEdit TenorDateEditRepositoryItem
        {
            // The designer makes this the Tenor column editor only in the editable grid;
            // SetupTenorFormatting gives it the localized date pattern.
            get { return repositoryItemDateEditTenor; }
        }

        /// <summary>
        /// Sets up the grid
        /// </summary>
        public void Setup()
        {
            // Any exception is logged and swallowed, which can leave the grid partly set up; the
            // double-click handler is attached last, so it is skipped if an earlier step throws.
            try
            {
                m_GridHelper.SetupGrid();

                SetupGridColumns( m_GridHelper );

                gridView.OptionsView.ShowIndicator = true;

                // SymbolDoubleClick cannot fire until Setup has run, because this is the only
                // place the handler is attached.
                this.gridView.DoubleClick += gridView_DoubleClick;
            }
            catch (Exception e)
            {
                LoggingService.Instance.Log(e);
            }
        }

        /// <summary>
        /// Enables sorting.
        /// </summary>
        public void EnableSorting()
        {
            m_GridHelper.EnableSorting();
        }

        /// <summary>
        /// Resets Style
        /// </summary>
        /// <param name="gridStyle"></param>
        public void ResetStyle( GridStyle gridStyle )
        {
            // The style is applied by GridHelper through its GridStyle setter.
            m_GridHelper.GridStyle = gridStyle;
        }

        /// <summary>
        /// Gives subclasses the totals view; GetColumn and SortPositions also go through it.
        /// </summary>
        protected GridWithTotalsView GridView
        {
            get { return gridView; }
        }

        /// <summary>
        /// Virtual so subclasses can extend binding. The base assigns the three totals to the view,
        /// binds the rows and then reapplies the sort order stored in TableData.
        /// </summary>
        protected virtual void BindToDataSource()
        {
            // Slight hack to ensure the correct totals are set
            this.gridView.TotalActual = this.m_DataSource.ActualTotal;
            this.gridView.TotalCombined = this.m_DataSource.CombinedTotal;
            this.gridView.TotalSimulated = this.m_DataSource.SimulatedTotal;
            // The grid is given the rows built by PrepareDataSourceRows, not the positions view
            // itself.
            this.gridPositions.DataSource = GridWithTotals.PrepareDataSourceRows(this.m_DataSource );

            // Sort the positions
            SortPositions();
        }

        /// <summary>
        /// Linear search over the view's columns by Tag. When no column matches, it throws an
        /// ApplicationException whose localized text is followed by the enum name, so building that
        /// message needs LanguageService to be set.
        /// </summary>
        protected GridColumn GetColumn( PositionsTableColumns column )
        {
            foreach( GridColumn gridColumn in GridView.Columns )
            {
                if( (PositionsTableColumns)gridColumn.Tag == column )
                {
                    return gridColumn;
                }
            }

            throw new ApplicationException( LanguageService.GetString( "message.columnnotfound.sentencecase" ) + column );
        }

        /// <summary>
        /// Uses the column's current ColumnEdit and width; an editor of another type casts to null,
        /// and the overload below then does nothing.
        /// </summary>
        protected void SetupLookUpColumnEdit( GridColumn column, object dataSource, string displayMember, string valueMember )
        {
            RepositoryItemLookUpEdit lookUpEdit = column.ColumnEdit as RepositoryItemLookUpEdit;
            SetupLookUpColumnEdit( lookUpEdit, column.Width, dataSource, displayMember, valueMember );
        }

        /// <summary>
        /// A null edit is ignored. The editable grid drops FORWARD from an array of Types items, so
        /// Call, Put, Cash, FORWARD leaves three items, held in a List. The helper then finishes
        /// the lookup and sizes the popup to at least the column width.
        /// </summary>
        protected void SetupLookUpColumnEdit( RepositoryItemLookUpEdit edit, int colWidth, object dataSource, string displayMember, string valueMember )
        {
            if( edit != null )
            {
                // The filter applies only when the source is exactly an array of
                // LookUpEditItem<Types>; any other collection passes through unchanged.
                if ( this is EditableRiskManagerGrid && dataSource is LookUpEditItem<Types>[] )
                {
                    dataSource = ((LookUpEditItem<Types>[])dataSource).Where( t => t.Value != Types.FORWARD ).ToList();
                }

                edit.DisplayMember = displayMember;
                edit.ValueMember   = valueMember;
                edit.DataSource    = dataSource;

                LookUpEditBindingHelper.FinishSetupLookUpEdit( edit );
                LookUpEditBindingHelper.AdjustPopupFormMinSize( edit, colWidth, 0 );
            
                // Lets the popup resize itself to fit its contents.
                edit.BestFitMode = DevExpress.XtraEditors.Controls.BestFitMode.BestFitResizePopup;
            }
        }

        /// <summary>
        /// Empty hook, called after the default editors each time a provider is assigned;
        /// subclasses add their own column editors here.
        /// </summary>
        protected virtual void SetupCustomColumnEditors()
        {
        }

        /// <summary>
        /// Returns early without a provider. Otherwise it asks the provider to create simulated
        /// tenors and, in the editable grid, binds the tenor lookup to them. It runs on every
        /// provider assignment and culture change.
        /// </summary>
        protected void SetupDefaultTenors()
        {
            if( m_PositionsTableInfoProvider == null )
            {
                return;
            }

            m_PositionsTableInfoProvider.CreateSimulatedTenors();

            if ( this is EditableRiskManagerGrid && m_PositionsTableInfoProvider.Tenors != null )
            {
                // Passes the repository item and tenor width explicitly, because the designer
                // never makes this lookup the column's ColumnEdit.
                SetupLookUpColumnEdit( repositoryItemLookUpEditTenor, gridColumnTenor.Width, m_PositionsTableInfoProvider.Tenors );
            }
        }

        /// <summary>
        /// Binds Buy/Sell, Symbol, tenors and Type in that order; every lookup uses the DisplayText
        /// and Value members.
        /// </summary>
        protected void SetupDefaultColumnEditors()
        {
            if( m_PositionsTableInfoProvider == null )
            {
                return;
            }

            SetupLookUpColumnEdit( gridColumnBS, m_PositionsTableInfoProvider.BuySellItems );
            SetupLookUpColumnEdit( gridColumnSymbol, m_PositionsTableInfoProvider.GridSymbols );

            SetupDefaultTenors();

            SetupLookUpColumnEdit( gridColumnType, m_PositionsTableInfoProvider.TypesItems );
        }
        
        /// <summary>
        /// Does nothing without subscribers. It hit-tests the click position and raises the event
        /// only for a cell in the symbol column whose row has a Symbol value; header clicks, other
        /// columns and empty symbols are ignored.
        /// </summary>
        private void gridView_DoubleClick( object sender, EventArgs e )
        {
            if ( SymbolDoubleClick != null )
            {
                MouseEventArgs me = (MouseEventArgs)e;

                GridHitInfo hit = gridView.CalcHitInfo( new Point( me.X, me.Y ) );
                if ( hit.InRowCell && hit.Column == this.gridColumnSymbol )
                {
                    // Extract the symbol
                    PositionsTableRow row = gridView.GetRow( hit.RowHandle ) as PositionsTableRow;
                    // The as-cast yields null for rows of any other type, and those rows are
                    // skipped.
                    if ( row != null )
                    {
                        int? psymb = row.Symbol;
                        if ( psymb != null)
                        {
                            SymbolDoubleClick( this, new SymbolDoubleClickEventArgs( psymb.Value ) );
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Sets up lookup column editor
        /// </summary>
        /// <param name="column"></param>
        /// <param name="dataSource"></param>
        private void SetupLookUpColumnEdit( GridColumn column, object dataSource )
        {
            // Shorthand that binds to the DisplayText and Value members of the lookup items.
            SetupLookUpColumnEdit( column, dataSource, "DisplayText", "Value" );
        }

        /// <summary>
        /// Sets up lookup column editor repository item
        /// </summary>
        /// <param name="edit"></param>
        /// <param name="colWidth"></param>
        /// <param name="dataSource"></param>
        private void SetupLookUpColumnEdit( RepositoryItemLookUpEdit edit, int colWidth, object dataSource )
        {
            // Same defaults as above, for callers that hold the repository item rather than the
            // column.
            SetupLookUpColumnEdit( edit, colWidth, dataSource, "DisplayText", "Value" );
        }

        /// <summary>
        /// Rebuilds the grid sort from TableData.SortedColumns, all ascending, in list order, so
        /// the first entry is the primary key. An empty list returns at once and leaves the current
        /// grid sort as it is.
        /// </summary>
        private void SortPositions()
        {
            if( m_DataSource.TableData.SortedColumns.Count == 0 )
            {
                return;
            }

            try
            {
                GridView.BeginSort();
                GridView.ClearSorting();

                foreach( PositionsTableColumns ptCol in m_DataSource.TableData.SortedColumns )
                {
                    GridColumn gridCol = GetColumn( ptCol );
                    GridView.SortInfo.Add( gridCol, DevExpress.Data.ColumnSortOrder.Ascending );
                }
            }
            finally
            {
                // Runs in finally, so the view leaves its sort batch even when GetColumn throws
                // for an untagged column.
                GridView.EndSort();
            }
        }

        /// <summary>
        /// Called from the LanguageService setter; it applies the captions first and then listens
        /// for later culture changes.
        /// </summary>
        private void SetLocalization()
        {
            if (LanguageService == null)
            {
                return;
            }
            
            UpdateGridColumns();

            m_languageService.CultureChanged += LanguageService_CultureChanged;
        }

        /// <summary>
        /// Rebuilds tenors, captions and the date format, and the Type and Buy/Sell item texts, and
        /// only then applies the culture. Each item list is rebound after its texts are changed.
        /// </summary>
        void LanguageService_CultureChanged(object sender, EventArgs e)
        {
            SetupDefaultTenors();
            UpdateGridColumns();
            UpdateTypeItems();
            UpdateBuySellItems();

            LanguageService.ApplyCulture();
        }

        /// <summary>
        /// Sets one caption for each of the 15 columns, then the tenor format, because the date
        /// pattern is localized too.
        /// </summary>
        private void UpdateGridColumns()
        {
            if (LanguageService != null)
            {
                gridColumnVega.Caption = LanguageService.GetString("col.vega");
                gridColumnType.Caption = LanguageService.GetString("col.type");
                gridColumnTheta.Caption = LanguageService.GetString("col.theta");
                gridColumnSymbol.Caption = LanguageService.GetString("lbl.symbol.titlecase");
                gridColumnStrike.Caption = LanguageService.GetString("lbl.strike");
                gridColumnQty.Caption = LanguageService.GetString("col.quantity");
                gridColumnPremium.Caption = LanguageService.GetString("col.premium");
                gridColumnPL.Caption = LanguageService.GetString("col.profit.loss.abbr");
                gridColumnOffset.Caption = LanguageService.GetString("col.offset");
                gridColumnTenor.Caption = LanguageService.GetString("lbl.expiry"); 
                gridColumnIntrinsic.Caption = LanguageService.GetString("col.intrinsic");
                gridColumnGamma.Caption = LanguageService.GetString("col.gamma");
                gridColumnFilled.Caption = LanguageService.GetString("col.filled");
                gridColumnDelta.Caption = LanguageService.GetString("col.delta");
                gridColumnBS.Caption = LanguageService.GetString("label.bs.titlecase");

                SetupTenorFormatting();
            }
        }

        /// <summary>
        /// Needs a non-null LanguageService; its only caller checks that. The column uses the
        /// localized pattern and culture, and the editable grid's date editor gets the same pair.
        /// </summary>
        private void SetupTenorFormatting()
        {
            string format = LanguageService.GetString("other.format.option.sheet.date.pattern");
            System.Globalization.CultureInfo last = LanguageService.CurrentCulture;
            gridColumnTenor.DisplayFormat.FormatString = format;
            gridColumnTenor.DisplayFormat.Format = last;

            if (this is EditableRiskManagerGrid)
            {
                EvtaTro.Tools.Common.UI.DevEx.Helpers.FormatHelper.SetDateEditFormat(TenorDateEditRepositoryItem, format, last);
            }
        }

        /// <summary>
        /// Changes DisplayText in place on the provider's own items, so anything else sharing those
        /// items sees the new text; values other than Buy and Sell keep their text. The BS editor
        /// is then rebound.
        /// </summary>
        private void UpdateBuySellItems()
        {
            if (LanguageService != null)
            {
                if ((m_PositionsTableInfoProvider != null) && (m_PositionsTableInfoProvider.BuySellItems != null))
                {
                    foreach (LookUpEditItem<BuySell> item in m_PositionsTableInfoProvider.BuySellItems)
                    {
                        switch (item.Value)
                        {
                            case BuySell.Buy:
                                item.DisplayText = this.LanguageService.GetString("lbl.order.buy");
                                break;
                            case BuySell.Sell:
                                item.DisplayText = this.LanguageService.GetString("lbl.order.sell");
                                break;
                        }
                    }
                    SetupLookUpColumnEdit(gridColumnBS, m_PositionsTableInfoProvider.BuySellItems);
                }
            }
        }

        /// <summary>
        /// Same in-place update for the four type values. In the editable grid, rebinding filters
        /// FORWARD out again, so its translated text appears only in the plain grid's lookup.
        /// </summary>
        private void UpdateTypeItems()
        {
            if (LanguageService != null)
            {
                if ((m_PositionsTableInfoProvider != null) && (m_PositionsTableInfoProvider.TypesItems != null))
                {
                    foreach (LookUpEditItem<Types> item in m_PositionsTableInfoProvider.TypesItems)
                    {
                        switch (item.Value)
                        {
                            case Types.Call:
                                item.DisplayText = this.LanguageService.GetString("lbl.order.type.call");
                                break;
                            case Types.Cash:
                                item.DisplayText = this.LanguageService.GetString("lbl.order.type.cash");
                                break;
                            case Types.Put:
                                item.DisplayText = this.LanguageService.GetString("lbl.order.type.put");
                                break;
                            case Types.FORWARD:
                                item.DisplayText = this.LanguageService.GetString("lbl.order.type.forward");
                                break;
                        }
                    }
                    SetupLookUpColumnEdit(gridColumnType, m_PositionsTableInfoProvider.TypesItems);
                }
            }
        }

        /// <summary>
        /// Maps each of the 15 designer columns to a PositionsTableColumns value. A column added
        /// without a tag makes the unboxing casts in GetColumn and the display-text handler throw.
        /// </summary>
        private void TagColumns()
        {
            this.gridColumnBS.Tag = PositionsTableColumns.BS;
            this.gridColumnDelta.Tag = PositionsTableColumns.Delta;
            this.gridColumnFilled.Tag = PositionsTableColumns.Filled;
            this.gridColumnGamma.Tag = PositionsTableColumns.Gamma;
            this.gridColumnIntrinsic.Tag = PositionsTableColumns.Intrinsic;
            this.gridColumnTenor.Tag = PositionsTableColumns.Tenor;
            this.gridColumnOffset.Tag = PositionsTableColumns.Offset;
            this.gridColumnPL.Tag = PositionsTableColumns.PL;
            this.gridColumnPremium.Tag = PositionsTableColumns.Premium;
            this.gridColumnQty.Tag = PositionsTableColumns.Quantity;
            this.gridColumnStrike.Tag = PositionsTableColumns.Strike;
            this.gridColumnSymbol.Tag = PositionsTableColumns.Symbol;
            this.gridColumnTheta.Tag = PositionsTableColumns.Theta;
            this.gridColumnType.Tag = PositionsTableColumns.Type;
            this.gridColumnVega.Tag = PositionsTableColumns.Vega;
        }

        /// <summary>
        /// Applies a numeric format from PositionsGridFormatInfo to the eleven numeric columns;
        /// Symbol, Tenor, BS and Type use lookup or date editors instead.
        /// </summary>
        private void SetupGridColumns( GridHelper gridHelper )
        {
            // Table grid view
            gridHelper.SetupRegularGridColumn( gridColumnStrike, PositionsGridFormatInfo.StrikeFormat );
            gridHelper.SetupRegularGridColumn( gridColumnQty, PositionsGridFormatInfo.QuantityFormat );
            gridHelper.SetupRegularGridColumn( gridColumnFilled, PositionsGridFormatInfo.FilledFormat );
            gridHelper.SetupRegularGridColumn( gridColumnOffset, PositionsGridFormatInfo.OffsetFormat );
            gridHelper.SetupRegularGridColumn( gridColumnDelta, PositionsGridFormatInfo.DeltaFormat );
            gridHelper.SetupRegularGridColumn( gridColumnGamma, PositionsGridFormatInfo.GammaFormat );
            gridHelper.SetupRegularGridColumn( gridColumnTheta, PositionsGridFormatInfo.ThetaFormat );
            gridHelper.SetupRegularGridColumn( gridColumnVega, PositionsGridFormatInfo.VegaFormat );
            gridHelper.SetupRegularGridColumn( gridColumnPremium, PositionsGridFormatInfo.PremiumFormat );
            gridHelper.SetupRegularGridColumn( gridColumnIntrinsic, PositionsGridFormatInfo.IntrinsicFormat );
            gridHelper.SetupRegularGridColumn( gridColumnPL, PositionsGridFormatInfo.PLFormat );
        }

        /// <summary>
        /// Overrides cell text by the column's tag and casts the row to PositionsTableRow with no
        /// null check. Delta, Gamma, Theta and Vega are first formatted by the view, then possibly
        /// reformatted with the symbol's price decimals.
        /// </summary>
        private void gridView_CustomColumnDisplayText( object sender, CustomColumnDisplayTextEventArgs e )
        {
            PositionsTableRow row = (PositionsTableRow)this.gridView.GetRow( e.RowHandle );
            bool needGreekFormat = false;

            switch ((PositionsTableColumns)e.Column.Tag)
            {
                case PositionsTableColumns.Offset:
                    // Offset and Filled take their text from row helpers instead of the raw value,
                    // and only when a value is present.
                    if (e.Value != null)
                    {
                        e.DisplayText = row.GetOffsetString();
                    }
                    break;
                case PositionsTableColumns.Strike:
                    if (e.Value != null)
                    {
                        // Strike uses the symbol's strike decimal places rather than the column's
                        // fixed format.
                        e.DisplayText = FormatHelper.FormatDouble((double)e.Value, row.SymbolStrikeDecimalPlaces);
                    }
                    break;
                case PositionsTableColumns.Filled:
                    if (e.Value != null)
                    {
                        e.DisplayText = row.GetFilledString();
                    }
                    break;
                case PositionsTableColumns.Delta:
                    needGreekFormat = true;
                    // A row without a symbol shows a blank Delta; the blank text also stops the
                    // Greek reformat below.
                    if (!row.Symbol.HasValue)
                    {
                        e.DisplayText = string.Empty;
                    }
                    break;
                case PositionsTableColumns.PL:
                    if (!row.Symbol.HasValue)
                    {
                        e.DisplayText = string.Empty;
                    }
                    break;
                case PositionsTableColumns.Tenor:
                    // Expiry is blank for untyped or Cash rows, even when an Expiry value exists.
                    if ((row.Type == null) || (row.Type == Types.Cash))
                    {
                        e.DisplayText = string.Empty;
                    }
                    break;
                case PositionsTableColumns.Gamma:
                case PositionsTableColumns.Theta:
                case PositionsTableColumns.Vega:
                    needGreekFormat = true;
                    break;
            }

            // The empty-text check keeps blanked cells blank and avoids reformatting them.
            if (needGreekFormat && !string.IsNullOrEmpty(e.DisplayText))
            {
                // Assumes the Greek value is a double; the 100 passed on is the limit used to
                // choose symbol-decimal formatting.
                double val = (double)e.Value;
                if (FormatHelper.UseSymbolDecimalFormat(val, 100))
                {
                    e.DisplayText = FormatHelper.FormatDouble(val, row.SymbolPriceDecimalPlaces);
                }
            }
        }

        /// <summary>
        /// Rows with errors show red text in the Symbol, Intrinsic, Premium and PL columns.
        /// Otherwise UseForeColor is turned off, so the view's normal colour applies and the Black
        /// value is not used.
        /// </summary>
        private void gridView_RowCellStyle( object sender, RowCellStyleEventArgs e )
        {
            PositionsTableRow row = (PositionsTableRow)this.gridView.GetRow(e.RowHandle); 
            if (row != null)
            {
                if( e.Column == this.gridColumnSymbol || e.Column == this.gridColumnIntrinsic || e.Column == this.gridColumnPremium || e.Column == this.gridColumnPL )
                {
                    if ( row.HasErrors )
                    {
                        e.Appearance.Options.UseForeColor = true;
                        e.Appearance.ForeColor = System.Drawing.Color.Red;
                    }
                    else
                    {
                        e.Appearance.Options.UseForeColor = false;
                        e.Appearance.ForeColor = System.Drawing.Color.Black;
                    }
                }
            }
        }

        /// <summary>
        /// Besides the designer components, it detaches the CultureChanged handler so the language
        /// service no longer holds a reference to this control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
                if (m_languageService != null)
                {
                    m_languageService.CultureChanged -= LanguageService_CultureChanged;
                }
            }
            base.Dispose(disposing);
        }
    }
}
