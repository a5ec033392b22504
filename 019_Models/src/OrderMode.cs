/*
 * Three order entry modes, each with alias names. For example, Click and SinglePriceQuote both
 * equal DOUBLE, value 1.
 */
namespace Models
{
    public enum OrderMode : int
    {
        INTERACTIVE,
        DOUBLE,
        SINGLE,
        ShowTicket = INTERACTIVE, SpiderOrNew = INTERACTIVE,
        Double_Click = DOUBLE, Click = DOUBLE, SinglePriceQuote = DOUBLE,
        One_Click = SINGLE, SinglePriceOrder = SINGLE
    }
}
