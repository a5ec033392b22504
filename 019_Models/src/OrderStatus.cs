/*
 * Order states numbered from zero. Confirmed is an alias of Filled (7), so the two compare equal.
 */
namespace Models
{
    public enum OrderStatus : int
    {
        Unacknowledged,
        Acknowledged,
        Working,
        Expired,
        Rejected,
        Cancelled,
        Stopped,
        Filled,
        Unknown,
        Confirmed = Filled
    }
}
