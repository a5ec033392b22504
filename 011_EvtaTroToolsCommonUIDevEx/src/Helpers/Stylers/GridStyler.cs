/*
 * Styles a GridControl and its main view from the window and grid sections of the common style.
 * The control gets the window colors and font. The view gets row font and color, optional even,
 * odd and focused row backgrounds, and the empty-area color, and every column header is styled.
 * Band headers of a banded view get the same header styling. Each top color fills the background
 * and each bottom color adds a vertical gradient, so a missing bottom color leaves a solid fill.
 */
using System.Drawing.Drawing2D;
using DevExpress.Utils;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.BandedGrid;
using DevExpress.XtraGrid.Views.Grid;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    class GridStyler : Styler<GridControl>
    {
        protected override void ApplyStyleCore(GridControl gridControl)
        {
            ApplyStyleToGrid(gridControl);
            SetLookAndFeel(gridControl, true);
        }

        private void ApplyStyleToGrid(GridControl gridControl)
        {
            gridControl.BackColor = CommonStyle.styles.window.backColor.ToCLRColor();
            gridControl.Font = CommonStyle.styles.window.font.ToCLRFont();
            gridControl.ForeColor = CommonStyle.styles.window.font.foreColor.ToCLRColor();
            // The direct cast requires MainView to be a GridView. BandedGridView derives from
            // GridView, so banded views pass here and their band headers are styled afterwards.
            ApplyStyleToGridView((GridView) gridControl.MainView);

            if (gridControl.MainView is BandedGridView)
            {
                ApplyStyleToBandedGridView((BandedGridView) gridControl.MainView);
            }
        }

        private void ApplyStyleToBandedGridView(BandedGridView bandedGridView)
        {
            foreach (GridBand band in bandedGridView.Bands)
            {
                ApplyStyleToGridHeader(band.AppearanceHeader);
            }
        }

        private void ApplyStyleToGridView(GridView gridView)
        {
            // The window back color is the default for the empty area; it is replaced further down
            // when grid.backColorEmpty is set.
            gridView.Appearance.Empty.BackColor = CommonStyle.styles.window.backColor.ToCLRColor();

            gridView.Appearance.Row.Font = CommonStyle.styles.grid.fontRow.ToCLRFont();
            gridView.Appearance.Row.ForeColor = CommonStyle.styles.grid.fontRow.foreColor.ToCLRColor();
            gridView.Appearance.Row.Options.UseForeColor = true;

            gridView.Appearance.Row.Font = CommonStyle.styles.grid.fontRow.ToCLRFont();
            gridView.Appearance.Row.Options.UseFont = true;
            
            // Even and odd row appearances are switched on even when no color is configured for
            // them.
            gridView.OptionsView.EnableAppearanceEvenRow = true;
            // Top color goes to BackColor and bottom color to BackColor2 with a vertical gradient.
            // Example: with both set the rows shade from top to bottom; with only the top set they
            // are solid.
            if (CommonStyle.styles.grid.backColorEvenRowTop != null)
            {
                gridView.Appearance.EvenRow.BackColor = CommonStyle.styles.grid.backColorEvenRowTop.ToCLRColor();
                gridView.Appearance.EvenRow.Options.UseBackColor = true;
            }

            if (CommonStyle.styles.grid.backColorEvenRowBottom != null)
            {
                gridView.Appearance.EvenRow.BackColor2 = CommonStyle.styles.grid.backColorEvenRowBottom.ToCLRColor();
                gridView.Appearance.EvenRow.Options.UseBackColor = true;
                gridView.Appearance.EvenRow.GradientMode = LinearGradientMode.Vertical;
            }

            gridView.OptionsView.EnableAppearanceOddRow = true;
            if (CommonStyle.styles.grid.backColorOddRowTop != null)
            {
                gridView.Appearance.OddRow.BackColor = CommonStyle.styles.grid.backColorOddRowTop.ToCLRColor();
                gridView.Appearance.OddRow.Options.UseBackColor = true;
            }

            if (CommonStyle.styles.grid.backColorOddRowBottom != null)
            {
                gridView.Appearance.OddRow.BackColor2 = CommonStyle.styles.grid.backColorOddRowBottom.ToCLRColor();
                gridView.Appearance.OddRow.Options.UseBackColor = true;
                gridView.Appearance.OddRow.GradientMode = LinearGradientMode.Vertical;
            }

            // The focused row uses the mouse-over highlight colors, the same-named settings
            // GridHelper uses for its hot-tracked row.
            if (CommonStyle.styles.grid.mouseOverHighlightColorTop != null)
            {
                gridView.Appearance.FocusedRow.BackColor = CommonStyle.styles.grid.mouseOverHighlightColorTop.ToCLRColor();
                gridView.Appearance.FocusedRow.Options.UseBackColor = true;
            }

            if (CommonStyle.styles.grid.mouseOverHighlightColorBottom != null)
            {
                gridView.Appearance.FocusedRow.BackColor2 = CommonStyle.styles.grid.mouseOverHighlightColorBottom.ToCLRColor();
                gridView.Appearance.FocusedRow.Options.UseBackColor = true;
                gridView.Appearance.FocusedRow.GradientMode = LinearGradientMode.Vertical;
            }

            // Keeps focused row text the same color as normal row text.
            if (CommonStyle.styles.grid.fontRow.foreColor != null)
            {
                gridView.Appearance.FocusedRow.ForeColor = CommonStyle.styles.grid.fontRow.foreColor.ToCLRColor();
                gridView.Appearance.FocusedRow.Options.UseForeColor = true;
            }

            if (CommonStyle.styles.grid.backColorEmpty != null)
            {
                gridView.Appearance.Empty.BackColor = CommonStyle.styles.grid.backColorEmpty.ToCLRColor();
            }

            // Only columns present when the style is applied get header styling; columns added
            // later are not touched.
            foreach (DevExpress.XtraGrid.Columns.GridColumn column in gridView.Columns)
            {
                ApplyStyleToGridHeader(column.AppearanceHeader);
            }
        }

        /// <summary>
        /// The background colors are applied only when configured; header font and text color are
        /// always applied with their Use flags on.
        /// </summary>
        private void ApplyStyleToGridHeader(AppearanceObject headerAppearance)
        {
            if (CommonStyle.styles.grid.backColorHeaderTop != null)
            {
                headerAppearance.BackColor = CommonStyle.styles.grid.backColorHeaderTop.ToCLRColor();
                headerAppearance.Options.UseBackColor = true;
            }

            if (CommonStyle.styles.grid.backColorHeaderBottom != null)
            {
                headerAppearance.BackColor2 = CommonStyle.styles.grid.backColorHeaderBottom.ToCLRColor();
                headerAppearance.Options.UseBackColor = true;
                headerAppearance.GradientMode = LinearGradientMode.Vertical;
            }

            headerAppearance.Font = CommonStyle.styles.grid.fontHeader.ToCLRFont();
            headerAppearance.Options.UseFont = true;
            headerAppearance.ForeColor = CommonStyle.styles.grid.fontHeader.foreColor.ToCLRColor();
            headerAppearance.Options.UseForeColor = true;
        }
    }
}
