/*
 * Names the three calendar fonts, numbered 0 to 2.
 */
namespace PTPresentation.ViewModels
{
    public enum CalendarFontProperties
    {
        BodyFont,
        HeaderFont,
        WeekNameFont
    }
}
