/*
 * Gives the chart-period command IDs used by the "show chart" commands shorter constant names,
 * each an alias of one PriceBarDurationCommandIDs member.
 */
using Models;

namespace PTPresentation.Constants
{
    /// <summary>The chart periods the "show chart" commands open.</summary>
    public static class ConstantsCommand
    {
        /// <summary>
        /// Being const, these values are copied into calling code at compile time, so changing an
        /// enum member's value requires rebuilding every caller that uses these names.
        /// </summary>
        public const PriceBarDurationCommandIDs SHOW_CHART_TICKS = PriceBarDurationCommandIDs.PriceBarTicks;
        public const PriceBarDurationCommandIDs SHOW_CHART_1MINUTE = PriceBarDurationCommandIDs.PriceBarOneMinute;
        public const PriceBarDurationCommandIDs SHOW_CHART_2MINUTES = PriceBarDurationCommandIDs.PriceBarTwoMinutes;
        public const PriceBarDurationCommandIDs SHOW_CHART_5MINUTES = PriceBarDurationCommandIDs.PriceBarFiveMinutes;
        public const PriceBarDurationCommandIDs SHOW_CHART_15MINUTES = PriceBarDurationCommandIDs.PriceBarFifteenMinutes;
        public const PriceBarDurationCommandIDs SHOW_CHART_30MINUTES = PriceBarDurationCommandIDs.PriceBarThirtyMinutes;
        public const PriceBarDurationCommandIDs SHOW_CHART_60MINUTES = PriceBarDurationCommandIDs.PriceBarSixtyMinutes;
        public const PriceBarDurationCommandIDs SHOW_CHART_DAY = PriceBarDurationCommandIDs.PriceBarDaily;
        public const PriceBarDurationCommandIDs SHOW_CHART_MONTH = PriceBarDurationCommandIDs.PriceBarMonthly;
    }
}
