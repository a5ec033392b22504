/*
 * Names the color slots of a trade ticket: open and close view gradients, the cost summary panel,
 * label and leg analytics text, controls, data displays, group boxes, selected and unselected
 * tabs, the contingent header, the account panel, the indicative depth button and order
 * confirmation. The first 28 members take 0 to 27 in declaration order. The 20 members after them
 * are aliases that reuse those numbers, so each aliased value has two names.
 */
namespace PTPresentation.ViewModels
{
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
        TabSelectedBackgroundTopGradientColor,
        TabSelectedBackgroundBottomGradientColor,
        TabUnselectedBackgroundTopGradientColor,
        TabUnselectedBackgroundBottomGradientColor,
        ContingentHeaderTopGradientColor,
        ContingentHeaderBottomGradientColor,
        AccountPanelBorder,
        IndicativeDepthButtonBorder,
        OrderConfirmationBackground,
        OrderConfirmationDataBorder,
        OrderConfirmationDataBackground,
        /// <summary>
        /// OrderControlBackgroundColor is 8 (ControlBackgroundColor) and
        /// OrderConfirmationButtonBackgroundColor is 25. The cost summary colors (4, 5),
        /// MainLabelTextColor, DataDisplayTextColor, the contingent header colors and the order
        /// confirmation data colors have no alias. A member added at the end without a value would
        /// follow TabUnselectedBottomGradientColor (20) as 21 and clash with
        /// ContingentHeaderTopGradientColor.
        /// </summary>
        AccountPanelBorderColor = AccountPanelBorder,
        CloseTicketTopGradientColor = CloseTicketViewBackgroundTopGradientColor,
        CloseTicketBottomGradientColor = CloseTicketViewBackgroundBottomGradientColor,
        DataDisplayBorderColor = DataDisplayBorder,
        DataDisplayTopGradientColor = DataDisplayBackgroundTopGradientColor,
        DataDisplayBottomGradientColor = DataDisplayBackgroundBottomGradientColor,
        GroupBoxBorderColor = GroupBoxBorder,
        IndicativeDepthButtonBorderColor = IndicativeDepthButtonBorder,
        LegAnalyticTextColor = LegAnalyticsTextColor,
        OpenTicketTopGradientColor = OpenTicketViewBackgroundTopGradientColor,
        OpenTicketBottomGradientColor = OpenTicketViewBackgroundBottomGradientColor,
        OrderConfirmationButtonBackgroundColor = OrderConfirmationBackground,
        OrderControlBackgroundColor = ControlBackgroundColor,
        OuterBorderColor = OuterControlBorder,
        TabItemBorderColor = TabItemBorder,
        TabPanelBorderColor = TabPanelBorder,
        TabSelectedTopGradientColor = TabSelectedBackgroundTopGradientColor,
        TabSelectedBottomGradientColor = TabSelectedBackgroundBottomGradientColor,
        TabUnselectedTopGradientColor = TabUnselectedBackgroundTopGradientColor,
        TabUnselectedBottomGradientColor = TabUnselectedBackgroundBottomGradientColor
    }
}
