/*
 * A quote request for an instrument and amount; SetAmount returns an IQuoteRequest rather than
 * void.
 */
using System;

namespace Models
{
    public interface IQuoteRequest
    {
        Instrument Instrument { get; }
        UInt64 Amount { get; }

        IQuoteRequest SetAmount(UInt64 newAmount);
    }
}
