/*
 * Names every color slot of a calendar look, by part and state: body, header bands, navigation
 * buttons at rest, hovered and pressed, the days-of-week row, day buttons pressed, highlighted and
 * selected, and the today marker. Members without a value are numbered from 0 in declaration
 * order, so BodyBorderColor is 0 and TodayBorderColor is 58. The last two members are aliases that
 * reuse earlier values instead of taking new numbers.
 */
namespace PTPresentation.ViewModels
{
    public enum CalendarColorProperties
    {
        BodyBorderColor,
        BodyBackgroundColor,

        HeaderBackgroundTextColor,

        HeaderOuterBorderColor,
        HeaderTopInnerBorderColor,
        HeaderTopMiddleInnerBorderColor,
        HeaderBottomMiddleInnerBorderColor,
        HeaderBottomInnerBorderColor,

        HeaderTopBackgroundColor,
        HeaderTopMiddleBackgroundColor,
        HeaderBottomMiddleBackgroundColor,
        HeaderBottomBackgroundColor,

        NavigationButtonBorderColor,

        NavigationButtonHoverTopOuterBorderColor,
        NavigationButtonHoverTopMiddleOuterBorderColor,
        NavigationButtonHoverBottomMiddleOuterBorderColor,
        NavigationButtonHoverBottomOuterBorderColor,

        NavigationButtonHoverTopInnerBorderColor,
        NavigationButtonHoverTopMiddleInnerBorderColor,
        NavigationButtonHoverBottomMiddleInnerBorderColor,
        NavigationButtonHoverBottomInnerBorderColor,

        NavigationButtonHoverTopBackgroundColor,
        NavigationButtonHoverTopMiddleBackgroundColor,
        NavigationButtonHoverBottomMiddleBackgroundColor,
        NavigationButtonHoverBottomBackgroundColor,

        NavigationButtonPressedTopOuterBorderColor,
        NavigationButtonPressedTopMiddleOuterBorderColor,
        NavigationButtonPressedBottomMiddleOuterBorderColor,
        NavigationButtonPressedBottomOuterBorderColor,

        NavigationButtonPressedInnerBorderColor,

        /// <summary>
        /// Pressed backgrounds use five bands, with a plain Middle step between TopMiddle and
        /// BottomMiddle, while hover uses four; the pressed inner border is one slot against four
        /// for hover.
        /// </summary>
        NavigationButtonPressedTopBackgroundColor,
        NavigationButtonPressedTopMiddleBackgroundColor,
        NavigationButtonPressedMiddleBackgroundColor,
        NavigationButtonPressedBottomMiddleBackgroundColor,
        NavigationButtonPressedBottomBackgroundColor,

        NavigationButtonForegroundIconColor,
        NavigationButtonBackgroundIconColor,
        NavigationButtonHoverForegroundIconColor,
        NavigationButtonHoverBackgroundIconColor,
        NavigationButtonPressedForegroundIconColor,
        NavigationButtonPressedBackgroundIconColor,

        DaysOfWeekOuterBorderColor,
        DaysOfWeekInnerBorderColor,
        DaysOfWeekBackgroundColor,

        DayButtonPressedOuterBorderColor,
        DayButtonPressedInnerBorderColor,
        DayButtonPressedTopBackgroundColor,
        DayButtonPressedTopMiddleBackgroundColor,
        DayButtonPressedBottomMiddleBackgroundColor,
        DayButtonPressedBottomBackgroundColor,

        DayButtonHighlightedOuterBorderColor,
        DayButtonHighlightedInnerBorderColor,
        DayButtonHighlightedTopBackgroundColor,
        DayButtonHighlightedBottomBackgroundColor,

        DayButtonSelectedOuterBorderColor,
        DayButtonSelectedInnerBorderColor,
        DayButtonSelectedTopBackgroundColor,
        DayButtonSelectedBottomBackgroundColor,

        TodayBorderColor,
        /// <summary>
        /// HeaderBorderColor is 3 and HeaderForegroundColor is 2, so each is a second name for an
        /// existing value, and a switch can use only one name of each pair as a case label. A
        /// member added after these without a value would count on from 2, becoming 3 and clashing
        /// with HeaderOuterBorderColor.
        /// </summary>
        HeaderBorderColor = HeaderOuterBorderColor,
        HeaderForegroundColor = HeaderBackgroundTextColor
    }
}
