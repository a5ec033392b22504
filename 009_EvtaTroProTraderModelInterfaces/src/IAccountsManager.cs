/*
 * Declares how to look up a broker account object by account number, and how to get the default
 * account's id and object.
 */
using BridgeTraderInterfaces;


namespace EvtaTro.ProTrader.Model.Interfaces
{
    public interface IAccountsManager
    {
        string GetDefaultAccountId { get; }

        IBTAccount GetAccountObject(string accountNumber);
        IBTAccount GetDefaultAccountObject();
    }
}
