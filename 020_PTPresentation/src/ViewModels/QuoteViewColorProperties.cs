/*
 * Names six quote view color slots, 0 to 5. The last four members are aliases for the first four,
 * and the two overlay colors have no alias.
 */
namespace PTPresentation.ViewModels
{
    public enum QuoteViewColorProperties
    {
        QuoteViewBackgroundColor,
        InstrumentFinderBackgroundColor,
        ExpanderBackgroundColor,
        InstrumentBackgroundColor,
        OverlayTextColor,
        OverlayGlowColor,
        QuotePaneBackgroundColor = QuoteViewBackgroundColor,
        SearchPaneBackgroundColor = InstrumentFinderBackgroundColor,
        ButtonExpanderBackgroundColor = ExpanderBackgroundColor,
        ButtonBackgroundColor = InstrumentBackgroundColor
    }
}
