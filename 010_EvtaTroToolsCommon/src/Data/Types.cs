/*
 * Position types; Min and Max bracket CALL to FORWARD, while Straddle sits above Max.
 */
namespace EvtaTro.Tools.Common.Data
{
    public enum Types
    {
        Min = -1,
        CALL = 0,
        PUT = 1,
        CASH = 2,
        FORWARD = 3,
        Max = 4,
        Straddle = 5,
        Unknown = Min, NULL = Min,
        Call = CALL, Put = PUT, Cash = CASH, Forward = FORWARD
    }
}
