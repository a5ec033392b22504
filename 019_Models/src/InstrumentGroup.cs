namespace Models
{
    public enum InstrumentGroup
    {
        //Be Aware of the database implications when adding values, this class is implemented accross many aspects of BridgeTrader.
        //If you don't want to conform with another service when adding more groups, maintain a segregated implementation for another service.
        //Have the Database logic convert between the group id's used by BridgeTrader and <serviceX>

        CASH,
        /// <summary>
        /// The ordinal values are stored outside this code, so members must keep their order.
        /// </summary>
        OPTIONS,
        ALL,
        Cash = CASH, Fx = CASH, FX = CASH, Options = OPTIONS, Option = OPTIONS, All = ALL, None = ALL
    }
}
