/*
 * Names the color slots of an option map view: the gradient map background, the grid with its
 * header rows, rows and cells, the product text, four check boxes with a foreground and a
 * background each, and the order status border. The first 27 members take 0 to 26 in order, and
 * every later member is an alias equal to one of them, so the Grid-prefixed names reach the same
 * values as the shorter ones.
 */
namespace PTPresentation.ViewModels
{
    public enum OptionMapViewColorProperties
    {
        MapBackgroundTopGradientColor,
        MapBackgroundBottomGradientColor,
        GridForegroundColor,
        GridBackgroundColor,
        GridColumnBackgroundColor,
        GridCellHeaderForegroundColor,
        GridCellHeader2ForegroundColor,
        HeaderRowForegroundColor,
        HeaderRowBackgroundColor,
        HeaderCellForegroundColor,
        HeaderCellBackgroundColor,
        RowForegroundColor,
        RowBackgroundColor,
        RowBorderColor,
        CellForegroundColor,
        CellBackgroundColor,
        CellMainTextColor,
        ProductTextForegroundColor,
        OpenPositionsCheckBoxForegroundColor,
        OpenPositionsCheckBoxBackgroundColor,
        PendingOrdersCheckBoxForegroundColor,
        PendingOrdersCheckBoxBackgroundColor,
        AxesCheckBoxForegroundColor,
        AxesCheckBoxBackgroundColor,
        UseMidpointCheckBoxForegroundColor,
        UseMidpointCheckBoxBackgroundColor,
        OrderStatusBorderColor,
        /// <summary>
        /// Aliases get no new numbers: BackgroundTopGradientColor is 0 and
        /// GridOrderStatusBorderColor is 26, so a switch may use only one name of each pair.
        /// </summary>
        BackgroundTopGradientColor = MapBackgroundTopGradientColor,
        BackgroundBottomGradientColor = MapBackgroundBottomGradientColor,
        /// <summary>
        /// GridHeaderRow2ForegroundColor is 6 (GridCellHeader2ForegroundColor), while
        /// GridHeaderRowForegroundColor below is 7 (HeaderRowForegroundColor), not 5;
        /// GridCellHeaderForegroundColor has no alias.
        /// </summary>
        GridHeaderRow2ForegroundColor = GridCellHeader2ForegroundColor,
        GridHeaderRowForegroundColor = HeaderRowForegroundColor,
        GridHeaderRowBackgroundColor = HeaderRowBackgroundColor,
        GridHeaderRowCellForegroundColor = HeaderCellForegroundColor,
        GridHeaderRowCellBackgroundColor = HeaderCellBackgroundColor,
        GridRowCellForegroundColor = RowForegroundColor,
        GridRowCellBackgroundColor = RowBackgroundColor,
        GridRowCellBorderColor = RowBorderColor,
        GridRowCellDataForegroundColor = CellForegroundColor,
        GridRowCellDataBackgroundColor = CellBackgroundColor,
        GridRowCellDataMainTextColor = CellMainTextColor,
        GridProductTextForegroundColor = ProductTextForegroundColor,
        GridOpenPositionsCheckBoxForegroundColor = OpenPositionsCheckBoxForegroundColor,
        GridOpenPositionsCheckBoxBackgroundColor = OpenPositionsCheckBoxBackgroundColor,
        GridPendingOrdersCheckBoxForegroundColor = PendingOrdersCheckBoxForegroundColor,
        GridPendingOrdersCheckBoxBackgroundColor = PendingOrdersCheckBoxBackgroundColor,
        GridAxesCheckBoxForegroundColor = AxesCheckBoxForegroundColor,
        GridAxesCheckBoxBackgroundColor = AxesCheckBoxBackgroundColor,
        GridUseMidpointCheckBoxForegroundColor = UseMidpointCheckBoxForegroundColor,
        GridUseMidpointCheckBoxBackgroundColor = UseMidpointCheckBoxBackgroundColor,
        GridOrderStatusBorderColor = OrderStatusBorderColor
    }
}
