/*
 * Looks up trading accounts through one static bridge-trader reference. ApplicationModel assigns
 * that reference through the internal BridgeTraderInstance setter, and every instance shares it.
 * It must be set before any lookup, or the lookups fail.
 */
using System;
using BridgeTraderInterfaces;
using FxBPricesInterfaces;
using EvtaTro.ProTrader.Model.Interfaces;
using Models.Application;
using Models.Logger;
using static EvtaTro.ProTrader.Model.Interfaces.LoggerConstants;

namespace Models.Accounts
{
    public class AccountsManager : IAccountsManager
    {
        private static IBridgeTrader mBridgeTrader = null;
        internal static IBridgeTrader BridgeTraderInstance
        {
            set
            {
                mBridgeTrader = value;
            }
        }

        public IBTAccount GetAccountObject(String accountNumber)
        {
            try
            {
                return mBridgeTrader.Accounts.GetAccount(accountNumber);
            }
            catch (Exception ex)
            {
                // Any exception from the lookup is logged at information level and becomes a null
                // result instead of being rethrown. This includes a null bridge reference.
                ApplicationModel.Logger.WriteToLog(ex.ToString(), LogLevel.INFORMATION);
                return null;
            }
        }

        public IBTAccount GetDefaultAccountObject()
        {
            // The default account is the one whose number equals the bridge user ID. This call is
            // outside the try block, so a null bridge reference throws here.
            return GetAccountObject(mBridgeTrader.UserID);
        }

        public String GetDefaultAccountId
        {
            get
            {
                return mBridgeTrader.UserID;
            }
        }
    }
}
