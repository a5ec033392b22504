namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Names each adjustable colour of order tickets. Open and close tickets each have their own
    /// pair of background gradient colours.
    /// </summary>
    public enum TicketColorProperties
    {
        OpenTicketViewBackgroundTopGradientColor,
        OpenTicketViewBackgroundBottomGradientColor,
        CloseTicketViewBackgroundTopGradientColor,
        CloseTicketViewBackgroundBottomGradientColor,
        CostSummaryPanelBackgroundColor,
        CostSummaryPanelBorderColor,
        MainLabelTextColor,
        LegAnalyticsTextColor,
        ControlBackgroundColor,
        DataDisplayBorder,
        DataDisplayBackgroundTopGradientColor,
        DataDisplayBackgroundBottomGradientColor,
        DataDisplayTextColor,
        GroupBoxBorder,
        OuterControlBorder,
        TabPanelBorder,
        TabItemBorder,
        /// <summary>
        /// Selected and unselected tabs each have a top and bottom gradient colour.
        /// </summary>
        TabSelectedBackgroundTopGradientColor,
        TabSelectedBackgroundBottomGradientColor,
        TabUnselectedBackgroundTopGradientColor,
        TabUnselectedBackgroundBottomGradientColor,
        ContingentHeaderTopGradientColor,
        ContingentHeaderBottomGradientColor,
        AccountPanelBorder,
        IndicativeDepthButtonBorder,
        /// <summary>
        /// The order confirmation area has its own background, data border and data background
        /// colours.
        /// </summary>
        OrderConfirmationBackground,
        OrderConfirmationDataBorder,
        OrderConfirmationDataBackground
    }
}
