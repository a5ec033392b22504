/*
 * Names the color slots of an option quote grid: above- and below-the-money backgrounds, invalid
 * bid/ask text, repeat button hover and pressed gradients and borders, quote cells, headers,
 * selection and the spread. The first 18 members take 0 to 17, and the rest are aliases that share
 * those values.
 */
namespace PTPresentation.ViewModels
{
    public enum OptionQuoteViewColorProperties
    {
        GridBorderColor,
        AboveTheMoneyBackgroundColor,
        BelowTheMoneyBackgroundColor,
        InvalidBidAskForegroundColor,
        OptionBackgroundColor,
        RepeatButtonPressedTopGradientColor,
        RepeatButtonPressedBottomGradientColor,
        RepeatButtonHoverTopGradientColor,
        RepeatButtonHoverBottomGradientColor,
        RepeatButtonPressedBorderColor,
        RepeatButtonHoverBorderColor,
        BidAskHyperlinkHoverColor,
        CashQuoteItemBackground,
        QuoteHeaderBackground,
        QuoteBorderColor,
        QuoteSelectedBorderColor,
        QuoteSpreadBorderColor,
        QuoteSpreadBackground,
        /// <summary>
        /// Alias lines are sorted by name, not by value, and their order has no effect.
        /// ButtonHoverForegroundColor is 11 (BidAskHyperlinkHoverColor) and SpreadBorderColor is
        /// 16; GridBorderColor (0) has no alias.
        /// </summary>
        AboveTheMoneyTopGradientColor = AboveTheMoneyBackgroundColor,
        BelowTheMoneyTopGradientColor = BelowTheMoneyBackgroundColor,
        ButtonHoverBorderColor = RepeatButtonHoverBorderColor,
        ButtonHoverTopGradientColor = RepeatButtonHoverTopGradientColor,
        ButtonHoverBottomGradientColor = RepeatButtonHoverBottomGradientColor,
        ButtonHoverForegroundColor = BidAskHyperlinkHoverColor,
        ButtonInvalidForegroundColor = InvalidBidAskForegroundColor,
        ButtonPressedBorderColor = RepeatButtonPressedBorderColor,
        ButtonPressedTopGradientColor = RepeatButtonPressedTopGradientColor,
        ButtonPressedBottomGradientColor = RepeatButtonPressedBottomGradientColor,
        GridBackgroundColor = OptionBackgroundColor,
        GridCellBackgroundColor = CashQuoteItemBackground,
        GridCellBorderColor = QuoteBorderColor,
        GridHeaderRowTopGradientColor = QuoteHeaderBackground,
        SelectionBorderColor = QuoteSelectedBorderColor,
        SpreadBackgroundColor = QuoteSpreadBackground,
        SpreadBorderColor = QuoteSpreadBorderColor
    }
}
