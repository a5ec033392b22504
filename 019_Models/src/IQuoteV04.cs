/*
 * Extends the price pair into a quote that carries its amount and originating request. It further
 * extends that into an option quote adding the chain, at-the-money index, expiry and tenor.
 */
using System;
using System.Collections.Generic;
using BridgeTraderInterfaces;

namespace Models
{
    public interface IQuote : IPricePair
    {
        UInt64 Amount { get; }
        IQuoteRequest Request { get; }
    }

    public interface IPTOptionQuote : IQuote, IPricePair
    {
        IList<OptionChainItem> OptionChain { get; }
        int AtTheMoneyIndex { get; }
        DateTime ExpiryTime { get; set; }
        string DaysToExpiry { get; set; }
        String Tenor { get; }
    }
}
