/*
 * Price movement direction; Unchanged, Unknown and None all alias UNCH, value 0.
 */
namespace Models
{
    public enum PriceDirection : int
    {
        UNCH,
        UP,
        DOWN,
        Unchanged = UNCH, Unknown = UNCH, None = UNCH
    }
}
