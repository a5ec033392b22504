/*
 * Base for calculators that decide, per account and quantity, whether a configured threshold is
 * reached. The constructor looks up the product long name for the symbol among the prices remote's
 * configured symbols. It also takes a configuration object from the bridge trader's remoting
 * client, and either lookup can leave its field null. GetTotalQuantity scales a quantity by the
 * product's contract size, GetConfigurationInt reads an int setting keyed by account, product,
 * category and tag, and IsCustomValueEnabled compares the two.
 */
using System;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;

namespace EvtaTro.Tools.Common.Calculations
{
    public abstract class CalculatorBase
    {
        private readonly IEvtaTroTraderService m_EvtaTroTraderService;
        private readonly BridgeTraderInterfaces.IConfiguration m_Configuration;
        private readonly string m_Product;
        private readonly string m_Category;
        private readonly string m_Tag;

        protected CalculatorBase(IEvtaTroTraderService evtaTroTraderService, string symbol, string category, string tag)
        {
            if(category == null) {throw new ArgumentNullException("category");}
            if(tag == null) {throw new ArgumentNullException("tag");}
            if(evtaTroTraderService == null) {throw new ArgumentNullException("evtaTroTraderService");}
            m_EvtaTroTraderService = evtaTroTraderService;
            m_Category = category;
            m_Tag = tag;
            
            // A null or empty symbol, a missing prices remote or a symbol not in the configured
            // set leaves m_Product null, so GetTotalQuantity later returns -1.
            if(!string.IsNullOrEmpty(symbol))
            {
                var pricesRemote = evtaTroTraderService.GetPricesRemote();
                if (pricesRemote != null)
                {
                    var symbols = pricesRemote.GetConfiguredSymbols();
                    if(symbols.Contains(symbol))
                    {
                        m_Product = symbols[symbol].SymbolLongName;
                    }
                }
            }
            
            if (evtaTroTraderService.BridgeTrader!= null)
            {
                // The as cast yields null for any other client type, leaving m_Configuration null
                // so that GetConfigurationInt returns null.
                var btRemotingClient = evtaTroTraderService.BridgeTrader.RemotingClient as BTRemotingClient;
                if(btRemotingClient != null)
                {
                    m_Configuration = btRemotingClient.Configuration();
                }
            }
        }

        /// <summary>
        /// Returns quantity times contract size, e.g. 3 lots of size 100000 give 300000, and -1
        /// when the product is unknown or the contract size is negative; a product beyond int range
        /// makes Convert.ToInt32 throw OverflowException.
        /// </summary>
        public int GetTotalQuantity(long quantity)
        {
            var result = -1;
            if (!string.IsNullOrEmpty(m_Product))
            {
                var contractSize = m_EvtaTroTraderService.GetSAMDataContractSize(m_Product);
                if (contractSize >= 0)
                {
                    result = Convert.ToInt32(quantity*contractSize);
                }
            }
            return result;
        }

        public int? GetConfigurationInt(int account, int defaultValue)
        {
            int? result = null;
            if (m_Configuration != null)
            {
                result = m_Configuration.GetConfigurationInt(account, m_Product, m_Category, m_Tag, defaultValue);
            }
            return result;
        }

        /// <summary>
        /// True only when total quantity and configured basket size are both positive and the total
        /// reaches the basket, e.g. 300000 against 250000; a null, zero or negative basket size
        /// gives false.
        /// </summary>
        protected bool IsCustomValueEnabled(int account, long quantity, int defaultValue)
        {
            var result = false;
            var totalQuantity = GetTotalQuantity(quantity);
            if (totalQuantity > 0)
            {
                var basketSize = GetConfigurationInt(account, defaultValue);
                if (basketSize.HasValue && 0 < basketSize && totalQuantity >= basketSize)
                {
                    result = true;
                }
            }
            return result;
        }
    }
}
