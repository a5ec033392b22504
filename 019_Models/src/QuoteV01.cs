/*
 * Declares the chart context-menu callback, which receives a bar duration, a symbol and an option
 * expiration. It also declares the duration command IDs passed to it.
 */
namespace Models
{
    public delegate void QuoteShowChartContextMenuClickDelegate(PriceBarDurationCommandIDs duration, string symbol, string optionExpiration);
    
    /// <summary>
    /// Values start at 1, running from PriceBarTicks at 1 to Weekly at 10. The default value 0
    /// names no member, and Expirys shares Monthly's value 9.
    /// </summary>
    public enum PriceBarDurationCommandIDs : int
    {
        PriceBarTicks = 1,
        PriceBarOneMinute,
        PriceBarTwoMinutes,
        PriceBarFiveMinutes,
        PriceBarFifteenMinutes,
        PriceBarThirtyMinutes,
        PriceBarSixtyMinutes,
        PriceBarDaily,
        PriceBarMonthly,
        Weekly,
        Ticks = PriceBarTicks, TickBarDurationCommandID = PriceBarTicks, OneMinute = PriceBarOneMinute, TwoMinutes = PriceBarTwoMinutes,
        FiveMinutes = PriceBarFiveMinutes, FifteenMinutes = PriceBarFifteenMinutes, ThirtyMinutes = PriceBarThirtyMinutes,
        SixtyMinutes = PriceBarSixtyMinutes, Daily = PriceBarDaily, Monthly = PriceBarMonthly, Expirys = PriceBarMonthly
    } ;
}
