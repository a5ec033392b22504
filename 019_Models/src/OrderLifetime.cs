namespace Models
{
    /// <summary>
    /// Values run from 0 in declared order, so members must not be reordered.
    /// </summary>
    public enum OrderLifetime : int
    {
        /// <summary>
        /// Good 'Til Cancel
        /// </summary>
        GTC,

        /// <summary>
        /// End Of Day
        /// </summary>
        EOD,

        /// <summary>
        /// Good 'Til Weekend
        /// </summary>
        GTW,
        GoodUntilCancel = GTC
    }
}
