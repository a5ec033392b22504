namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Names the adjustable fonts of the option quote view.
    /// </summary>
    public enum OptionQuoteViewFontProperties
    {
        MainHeaderFont,
        BidAskHeaderFont,
        BelowTheMoneyFont,
        AboveTheMoneyFont,
        StrikeFont,
        QuoteTitleFont,
        QuoteSpreadFont
    }
}
