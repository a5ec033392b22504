using DevExpress.XtraGrid.Columns;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    /// <summary>
    /// Defines an Xtragrid painter.
    /// </summary>
    public interface IGridPainter
    {
        /// <summary>
        /// Whether the current cell should be bold.
        /// </summary>
        /// <param name="column">The column of the current cell.</param>
        /// <param name="row">The row of the current cell.</param>
        /// <returns>True if the current cell should be bold; otherwise False.</returns>
        bool ShouldCellBeBold(GridColumn column, int row);

        /// <summary>
        /// Whether the current cell should be colored.
        /// </summary>
        /// <param name="column">The column of the current cell.</param>
        /// <param name="row">The row of the current cell.</param>
        /// <returns>True if the current cell should be colored; otherwise False.</returns>
        bool ShouldCellBeColored(GridColumn column, int row);

        /// <summary>
        /// Gets or sets the color of the cell.
        /// </summary>
        System.Drawing.Color CellColor { set; get; }

        /// <summary>
        /// Sets the rows of the cells to be marked.
        /// </summary>
        int[] MarkedRows { set; }
    }
}
