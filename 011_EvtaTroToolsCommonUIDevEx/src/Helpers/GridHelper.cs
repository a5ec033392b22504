/*
 * Sets up a DevExpress GridView as a read-only table that users cannot customize, and adds
 * per-cell styling on top of it. The constructor resolves a GridStyle, falling back to a reset
 * default, and subscribes to the view's RowCellStyle and MouseMove events. Styling is therefore
 * decided while the grid paints, not stored in column appearances. For each cell the assigned
 * IGridPainter receives the current marked rows and decides bold text and text color. When hot
 * tracking is on, the row under the mouse gets the style's highlight colors, and mouse movement
 * refreshes the old and new rows so the highlight follows the pointer.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    public class GridHelper
    {
        private GridStyle m_GridStyle;
        /// <summary>
        /// Painter queried by the RowCellStyle handler for every cell; it can be replaced through
        /// Painter.
        /// </summary>
        private IGridPainter m_GridPainter = new DefaultGridPainter();
        protected readonly GridView m_Grid;
        private bool m_HotTrackingEnabled;
        /// <summary>
        /// Row handles handed to the painter on each cell style event; starts as an empty array.
        /// </summary>
        private int[] m_MarkedRows = new int[0];
        /// <summary>
        /// Height in pixels of the column header panel, applied by SetupGrid.
        /// </summary>
        private const int HEADER_HEIGHT = 23;
        /// <summary>
        /// Int32.MinValue is the value the mouse handler stores when the pointer is not over a data
        /// cell.
        /// </summary>
        private int m_HotTrackRow = Int32.MinValue;

        public GridHelper(GridView grid, GridStyle gridStyle)
        {
            m_Grid = grid;
            // A null style becomes a new GridStyle after Reset, so the hot-track code has a style
            // to read after construction.
            m_GridStyle = GetGridStyle(gridStyle);

            // Subscribing in the constructor makes the cell styling and hot tracking work whether
            // or not SetupGrid is called.
            m_Grid.RowCellStyle += m_Grid_RowCellStyle;
            m_Grid.MouseMove += m_Grid_MouseMove;
        }

        public GridHelper(GridView grid)
            : this(grid, null)
        {
        }

        /// <summary>
        /// Turns off editing, column moving, resizing, filtering, grouping, quick hiding and
        /// sorting. Hides focus appearances, the group panel and the row indicator, and draws black
        /// horizontal and vertical lines.
        /// </summary>
        public virtual void SetupGrid()
        {
            m_Grid.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            m_Grid.FocusRectStyle = DrawFocusRectStyle.None;
            m_Grid.OptionsBehavior.Editable = false;
            m_Grid.OptionsCustomization.AllowColumnMoving = false;
            m_Grid.OptionsCustomization.AllowColumnResizing = false;
            m_Grid.OptionsCustomization.AllowFilter = false;
            m_Grid.OptionsCustomization.AllowGroup = false;
            m_Grid.OptionsCustomization.AllowQuickHideColumns = false;
            // Sorting is switched off here, so call EnableSorting() after SetupGrid if it should
            // be allowed; calling it earlier is undone by this line.
            EnableSorting(false);
            m_Grid.OptionsSelection.EnableAppearanceFocusedCell = false;
            m_Grid.OptionsSelection.EnableAppearanceFocusedRow = false;
            m_Grid.OptionsSelection.EnableAppearanceHideSelection = false;
            m_Grid.OptionsSelection.UseIndicatorForSelection = false;
            m_Grid.OptionsView.ShowGroupPanel = false;
            m_Grid.OptionsView.ShowIndicator = false;
            m_Grid.ColumnPanelRowHeight = HEADER_HEIGHT;
            m_Grid.OptionsView.ShowHorzLines = true;
            m_Grid.OptionsView.ShowVertLines = true;
            m_Grid.Appearance.VertLine.Options.UseBackColor = true;
            m_Grid.Appearance.VertLine.BackColor = System.Drawing.Color.Black;
            m_Grid.Appearance.HorzLine.Options.UseBackColor = true;
            m_Grid.Appearance.HorzLine.BackColor = System.Drawing.Color.Black;
        }

        public void EnableSorting()
        {
            EnableSorting(true);
        }

        public void SetupRegularGridColumn(GridColumn column)
        {
            // HAlignment only takes effect when UseTextOptions is set, so both are assigned.
            column.AppearanceCell.Options.UseTextOptions = true;
            column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far;
        }

        public void SetupRegularGridColumn(GridColumn column, DoubleFormat format)
        {
            SetupRegularGridColumn(column);
            FormatHelper.SetColumnFormat(column, format);
        }

        /// <summary>
        /// Changes only the alignment value; UseTextOptions is left as it is.
        /// </summary>
        public void SetupCellAlingnment(GridColumn column, HorzAlignment alignment)
        {
            column.AppearanceCell.TextOptions.HAlignment = alignment;
        }

        /// <summary>
        /// Columns that already received caption styling, so a repeated SetupCaptionGridColumn call
        /// for the same column does nothing.
        /// </summary>
        private readonly IList<GridColumn> captionColumns = new List<GridColumn>();

        /// <summary>
        /// Gives the column the system control background and right-aligned text; a duplicate call
        /// returns early, before any appearance is touched.
        /// </summary>
        public void SetupCaptionGridColumn(GridColumn column)
        {
            if (captionColumns.Contains(column))
            {
                return;
            }

            captionColumns.Add(column);
            column.AppearanceCell.Options.UseBackColor = true;
            column.AppearanceCell.BackColor = System.Drawing.SystemColors.Control;
            column.AppearanceCell.Options.UseTextOptions = true;
            column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far;
        }

        public void SetupCaptionGridColumn(GridColumn column, DoubleFormat format)
        {
            SetupCaptionGridColumn(column);
            SetColumnFormating(column, format);
        }

        public void SetColumnFormating(GridColumn column, DoubleFormat format)
        {
            FormatHelper.SetColumnFormat(column, format);
        }

        /// <summary>
        /// Right-aligns the header so it lines up with the right-aligned cells set up by the column
        /// helpers.
        /// </summary>
        public void FormatColCaption(GridColumn col, string caption)
        {
            col.Caption = caption;
            col.AppearanceHeader.Options.UseTextOptions = true;
            col.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Far;
        }

        public void AutoSizeColumns()
        {
            // Turns on auto width, then best-fits the whole view and after that each column one by
            // one.
            m_Grid.OptionsView.ColumnAutoWidth = true;
            m_Grid.BestFitColumns();
            foreach (GridColumn column in m_Grid.Columns)
            {
                column.BestFit();
            }
        }

        /// <summary>
        /// Read only by the two event handlers. Switching it off stops both hover updates and
        /// highlighting, but HotTrackRow keeps the last row it held.
        /// </summary>
        public bool IsHotTrackingEnabled
        {
            get { return m_HotTrackingEnabled; }
            set { m_HotTrackingEnabled = value; }
        }

        public bool FocusedRowEnabled
        {
            set
            {
                m_Grid.OptionsSelection.EnableAppearanceFocusedRow = value;
            }
        }

        /// <summary>
        /// The setter redraws both the previous and the new row, so the old row loses the highlight
        /// and the new one gains it. Moving within the same row causes no redraw because the value
        /// is unchanged.
        /// </summary>
        private int HotTrackRow
        {
            get { return m_HotTrackRow; }
            set
            {
                if (m_HotTrackRow != value)
                {
                    int m_OldHotTrackRow = m_HotTrackRow;
                    m_HotTrackRow = value;
                    m_Grid.RefreshRow(m_OldHotTrackRow);
                    m_Grid.RefreshRow(m_HotTrackRow);
                }
            }
        }

        /// <summary>
        /// Write-only. The array is handed to the painter on the next cell style event, and this
        /// setter does not refresh the grid.
        /// </summary>
        public int[] MarkedRows
        {
            set
            {
                m_MarkedRows = value;
            }
        }

        public IGridPainter Painter
        {
            get
            {
                return m_GridPainter;
            }
            set
            {
                m_GridPainter = value;
            }
        }

        public GridStyle GridStyle
        {
            get
            {
                return m_GridStyle;
            }
            set
            {
                m_GridStyle = value;
            }
        }

        /// <summary>
        /// Runs for each cell as the grid draws it: bold first, then text color, then the hot-track
        /// background.
        /// </summary>
        private void m_Grid_RowCellStyle(object sender, RowCellStyleEventArgs e)
        {
            // The painter gets the latest marked rows before it is queried, so its answers reflect
            // the most recent MarkedRows assignment.
            m_GridPainter.MarkedRows = m_MarkedRows;

            if (m_GridPainter.ShouldCellBeBold(e.Column, e.RowHandle))
            {
                // The bold font is built from the cell's current font, so family and size are
                // kept.
                e.Appearance.Font = new System.Drawing.Font(e.Appearance.Font, System.Drawing.FontStyle.Bold);
            }

            if (m_GridPainter.ShouldCellBeColored(e.Column, e.RowHandle))
            {
                e.Appearance.ForeColor = m_GridPainter.CellColor;
            }

            // Each highlight color is optional. With only the top color the row gets a solid
            // background; with the bottom color as well it becomes a vertical gradient from top to
            // bottom.
            if (m_HotTrackingEnabled && e.RowHandle == HotTrackRow)
            {
                if (m_GridStyle.mouseOverHighlightColorTop != null)
                {
                    e.Appearance.BackColor = m_GridStyle.mouseOverHighlightColorTop.ToCLRColor();
                }

                if (m_GridStyle.mouseOverHighlightColorBottom != null)
                {
                    e.Appearance.BackColor2 = m_GridStyle.mouseOverHighlightColorBottom.ToCLRColor();
                    e.Appearance.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical;
                }
            }
        }

        private void m_Grid_MouseMove(object sender, MouseEventArgs e)
        {
            if (!m_HotTrackingEnabled)
            {
                return;
            }

            // Converts the mouse position into hit information for the view, including the row
            // handle under the pointer.
            GridHitInfo hitInfo = m_Grid.CalcHitInfo(new System.Drawing.Point(e.X, e.Y));
            
            // Only a data cell counts as a hover. Headers, empty space and other areas reset the
            // row to the Int32.MinValue marker, which clears the highlight.
            if (hitInfo.InRowCell)
            {
                HotTrackRow = hitInfo.RowHandle;
            }
            else
            {
                HotTrackRow = Int32.MinValue;
            }

        }

        /// <summary>
        /// Returns the given style unchanged, or a new GridStyle with its defaults loaded through
        /// Reset.
        /// </summary>
        private GridStyle GetGridStyle(GridStyle baseGridStyle)
        {
            if (baseGridStyle == null)
            {
                baseGridStyle = new GridStyle();
                baseGridStyle.Reset();
                return baseGridStyle;
            }

            return baseGridStyle;
        }

        /// <summary>
        /// Shared by SetupGrid, which passes false, and the public EnableSorting(), which passes
        /// true.
        /// </summary>
        private void EnableSorting(bool enable)
        {
            m_Grid.OptionsCustomization.AllowSort = enable;
        }

    }
}
