/*
 * Strategy kinds with explicit values, grouped by leg count. Vanilla, spot and forward take 0 to
 * 2, two-leg kinds 3 to 16, three-leg 17 to 23 and four-leg 24 to 31. Each group after the first
 * opens with a generic entry.
 */
namespace Models
{
    public enum PTMultiLegStrategyType
    {
        Unknown = -1,
        Vanilla = 0,
        Spot = 1,
        Forward = 2,

        //Two leg strategies
        GenericTwoLeg = 3,
        RiskReversal = 4,
        CallSpread = 5,
        LongCallSpread = 6,
        ShortCallSpread = 7,
        PutSpread = 8,
        LongPutSpread = 9,
        ShortPutSpread = 10,
        Straddle = 11,
        LongStraddle = 12,
        ShortStraddle = 13,
        Strangle = 14,
        LongStrangle = 15,
        ShortStrangle = 16,

        //Three leg strategies
        GenericThreeLeg = 17,
        Butterfly = 18,
        LongButterfly = 19,
        ShortButterfly = 20,
        IronButterfly = 21,
        LongIronButterfly = 22,
        ShortIronButterfly = 23,

        //Four leg strategies
        GenericFourLeg = 24,
        Condor = 25,
        LongCondor = 26,
        ShortCondor = 27,
        IronCondor = 28,
        LongIronCondor = 29,
        ShortIronCondor = 30,
        StraddleTop = 31,

        /// <summary>
        /// Aliases share values: None equals Unknown (-1), and SPOT and CASHSPOT both equal Spot
        /// (1). A switch therefore cannot list an alias beside its target, since that would be a
        /// duplicate case label.
        /// </summary>
        None = Unknown, SPOT = Spot, CASHSPOT = Spot, SpreadCall = CallSpread, CallCondor = Condor
    }
}
