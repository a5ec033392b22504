/*
 * Names seven option quote fonts, 0 to 6, plus six Grid- and Spread-style aliases.
 */
namespace PTPresentation.ViewModels
{
    public enum OptionQuoteViewFontProperties
    {
        MainHeaderFont,
        BidAskHeaderFont,
        BelowTheMoneyFont,
        AboveTheMoneyFont,
        StrikeFont,
        QuoteTitleFont,
        QuoteSpreadFont,
        /// <summary>
        /// GridRowBidAskCellFontStyle is 2 (below the money) and GridRowBidAskCellFontStyle2 is 3
        /// (above the money); QuoteTitleFont (5) has no alias.
        /// </summary>
        GridHeaderRowCellFontStyle = BidAskHeaderFont,
        GridRowBidAskCellFontStyle = BelowTheMoneyFont,
        GridRowBidAskCellFontStyle2 = AboveTheMoneyFont,
        GridRowStrikeCellFontStyle = StrikeFont,
        GridTitleStyle = MainHeaderFont,
        SpreadFont = QuoteSpreadFont
    }
}
