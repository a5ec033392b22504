/*
 * Delta hedge kinds, where SIMPLE aliases Spot (1) and NET aliases Forward (2).
 */
namespace Models
{
    public enum PTDeltaHedgeType
    {
        Unknown = -1,
        None = 0,
        Spot = 1,
        Forward = 2,
        Undefined = Unknown, SIMPLE = Spot, NET = Forward
    }
}
