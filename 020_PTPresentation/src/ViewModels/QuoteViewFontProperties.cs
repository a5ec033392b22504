/*
 * Three quote view fonts, 0 to 2; ButtonItemFont is 0, ButtonTitleFont 1 and OverlayFont 2.
 */
namespace PTPresentation.ViewModels
{
    public enum QuoteViewFontProperties
    {
        InstrumentLabelFont,
        InstrumentItemFont,
        OverlayTextFont,
        ButtonItemFont = InstrumentLabelFont,
        ButtonTitleFont = InstrumentItemFont,
        OverlayFont = OverlayTextFont
    }
}
