namespace Models
{
    public enum InstrumentType : int
    {
        /// <summary>
        /// Values run from 0 in declared order.
        /// </summary>
        FX, FX_OPTION, CFD, CFD_OPTION
    }
}
