/*
 * Two button fonts, 0 and 1, each also reachable by a shorter alias.
 */
namespace PTPresentation.ViewModels
{
    public enum QuoteButtonFontProperties
    {
        QuoteButtonHeaderFont,
        QuoteButtonFont,
        HeaderFont = QuoteButtonHeaderFont,
        Font = QuoteButtonFont
    }
}
