/*
 * Defines a fluent order builder and the order it produces. Each setter returns the builder so
 * calls can be chained, and Build ends the chain. The resulting IPTOrder exposes only getters for
 * ID, amount, type, price, side, instrument, quote, account and the ticket flag.
 */
using System;

namespace Models
{
    public interface IOrderBuilder
    {
        IOrderBuilder ID(String id);
        IOrderBuilder Side(Side side);
        IOrderBuilder OrderType(BridgeTraderInterfaces.BridgeTraderOrderType orderType);
        IOrderBuilder Price(double price);
        IOrderBuilder Amount(UInt64 amount);
        IOrderBuilder Account(string account);
        IOrderBuilder Quote(IQuote sourceQuote);
        IOrderBuilder OptionSide(BridgeTraderInterfaces.BridgeTraderOptionType side);
        IOrderBuilder Strike(double strike);
        IOrderBuilder ForceShowTicket(bool forceShowTicket);
        /// <summary>
        /// IPTOrder itself declares no option side or strike, even though the builder accepts both.
        /// </summary>
        IPTOrder Build();
    }

    public interface IPTOrder
    {
        string ID { get; }
        UInt64 Amount { get; }
        BridgeTraderInterfaces.BridgeTraderOrderType OrderType { get; }
        double Price { get; }
        Side Side { get; }
        Instrument Instrument { get; }
        IQuote Quote { get; }
        string Account { get; }
        bool ForceShowTicket { get; }
    }
}
