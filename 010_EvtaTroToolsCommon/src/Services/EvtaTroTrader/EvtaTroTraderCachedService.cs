/*
 * Memoizes two lookups made through a wrapped trader service: price settings keyed by symbol and
 * tenor, and the margin percent keyed by symbol. The first request for a key goes to the wrapped
 * service and its result is stored. Later requests with the same key return that same stored
 * object, so values never refresh while this instance lives. Only the tenor overload of the
 * settings lookup is cached; the expiry overload and all other members pass through the base
 * decorator unchanged.
 */
using FxBPricesInterfaces;
using EvtaTro.Tools.Common.Services.Common;
using EvtaTro.Tools.Common.Services.FxPricesSettings;
using System.Collections.Generic;

namespace EvtaTro.Tools.Common.Services.EvtaTroTrader
{
    public class EvtaTroTraderCachedService : EvtaTroTraderDecoratedService
    {
        /// <summary>
        /// Maps symbol to tenor to settings; a symbol's inner map is created when its first tenor
        /// is cached.
        /// </summary>
        private readonly Dictionary<string, Dictionary<string, IPricesSettingsService>> m_SettingsCache
            = new Dictionary<string, Dictionary<string, IPricesSettingsService>>();

        private readonly Dictionary<string, double> m_SAMDataMarginPercentCache = new Dictionary<string, double>();
        public EvtaTroTraderCachedService(IEvtaTroTraderService service) : base(service)
        {
        }

        public override IPricesSettingsService GetPricesSettingsService(string symbol, string tenor)
        {
            if (SettingsCacheContains(symbol, tenor))
                return GetFromSettingsCache(symbol, tenor);

            IPricesSettingsService service = Service.GetPricesSettingsService(symbol, tenor);
            CacheSettings(service, symbol, tenor);
            return service;
        }

        public override double GetSAMDataMarginPercent(string symbol)
        {
            if (m_SAMDataMarginPercentCache.ContainsKey(symbol))
                return m_SAMDataMarginPercentCache[symbol];

            double value = Service.GetSAMDataMarginPercent(symbol);
            // Add is reached only after the ContainsKey miss above, so it never meets a duplicate
            // key.
            m_SAMDataMarginPercentCache.Add(symbol, value);
            return value;
        }

        private bool SettingsCacheContains(string symbol, string tenor)
        {
            return m_SettingsCache.ContainsKey(symbol) && m_SettingsCache[symbol].ContainsKey(tenor);
        }

        private IPricesSettingsService GetFromSettingsCache(string symbol, string tenor)
        {
            return m_SettingsCache[symbol][tenor];
        }

        private void CacheSettings(IPricesSettingsService service, string symbol, string tenor)
        {
            if (!m_SettingsCache.ContainsKey(symbol))
                m_SettingsCache.Add(symbol, new Dictionary<string, IPricesSettingsService>());
            m_SettingsCache[symbol].Add(tenor, service);
        }
    }
}
