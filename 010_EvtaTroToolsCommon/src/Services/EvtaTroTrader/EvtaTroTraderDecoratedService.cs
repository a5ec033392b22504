/*
 * Base decorator for the trader service: it holds one wrapped IEvtaTroTraderService and forwards
 * each supported member to it, so subclasses override only the members they change and inherit
 * pass-through for the rest. Derived classes reach the wrapped instance through the protected
 * Service property, which the cached and configurable decorators use to get the real answer. Order
 * execution also raises the Execute event before forwarding. Because each decorator is itself an
 * IEvtaTroTraderService, decorators can be stacked.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;
using FxBPricesInterfaces;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.Common;
using EvtaTro.Tools.Common.Services.FxPrices;
using EvtaTro.Tools.Common.Services.FxPricesSettings;
using EvtaTro.Tools.Common.Services.Orders;
using BridgeTraderInterfaces;
using EvtaTro.ProTrader.Model.Interfaces;

namespace EvtaTro.Tools.Common.Services.EvtaTroTrader
{
    /// <summary>
    /// Public, but it can only be built through a derived class because its sole constructor is
    /// protected.
    /// </summary>
    public class EvtaTroTraderDecoratedService : IEvtaTroTraderService
    {
        private readonly IEvtaTroTraderService m_Service;

        /// <summary>
        /// The wrapped service is stored as given, and every forwarding member calls it.
        /// </summary>
        protected EvtaTroTraderDecoratedService(IEvtaTroTraderService service)
        {
            m_Service = service;
        }

        /// <summary>
        /// Lets subclasses call the wrapped service directly, bypassing their own overrides, as the
        /// cached decorator does on a cache miss.
        /// </summary>
        protected IEvtaTroTraderService Service
        {
            get { return m_Service; }
        }

        #region IEvtaTroTraderService Members

        public event EventHandler Execute;
        /// <summary>
        /// Not virtual, so in a stack each decorator that receives the call raises its own Execute
        /// event. Handlers run before the wrapped service executes, and an exception from a handler
        /// stops the forwarding.
        /// </summary>
        public void ExecuteOrders(Order[] orders)
        {
            // Passes the orders array as the event sender with null arguments when a handler
            // is attached, then forwards the orders to the wrapped service.
            EventHandler handler = Execute;
            if (handler != null)
                handler(orders, null);
            m_Service.ExecuteOrders(orders);
        }

        public virtual void Login()
        {
            m_Service.Login();
        }

        /// <summary>
        /// Not virtual, so derived decorators cannot replace this pass-through.
        /// </summary>
        public IFxBPricesRemote2 GetPricesRemote()
        {
            return m_Service.GetPricesRemote();
        }

        /// <summary>
        /// Overridden by the cached decorator to memoize results per symbol and tenor.
        /// </summary>
        public virtual IPricesSettingsService GetPricesSettingsService(string symbol, string tenor)
        {
            return m_Service.GetPricesSettingsService(symbol, tenor);
        }

        /// <summary>
        /// A separate overload, so overriding the tenor version does not affect lookups by expiry.
        /// </summary>
        public virtual IPricesSettingsService GetPricesSettingsService(string symbol, DateTime expiry)
        {
            return m_Service.GetPricesSettingsService(symbol, expiry);
        }

        /// <summary>
        /// Overridden by the configurable decorator to wrap the result with a fixed last price.
        /// </summary>
        public virtual IPricesService GetPricesService(string symbol)
        {
            return m_Service.GetPricesService(symbol);
        }

        public virtual int GetCompanyID()
        {
            return m_Service.GetCompanyID();
        }

        public virtual Symbol[] GetCompanySymbols()
        {
            return m_Service.GetCompanySymbols();
        }

        public virtual DateTime GetServerTime()
        {
            return m_Service.GetServerTime();
        }

        public virtual double GetConversionLast(string symbol, string baseCurrency, DateTime date)
        {
            return m_Service.GetConversionLast(symbol, baseCurrency, date);
        }

        /// <summary>
        /// Virtual so a decorator can answer without asking the wrapped service, as the
        /// configurable one does for this flag and for IsBTTCashTrader.
        /// </summary>
        public virtual bool IsUnitTrade
        {
            get { return m_Service.IsUnitTrade; }
        }

        public virtual string BaseCurrency
        {
            get { return m_Service.BaseCurrency; }
        }

        public virtual double GetSAMDataMarginPercent(string symbol)
        {
            return m_Service.GetSAMDataMarginPercent(symbol);
        }

        public virtual double GetSAMDataContractSize(string symbol)
        {
            return m_Service.GetSAMDataContractSize(symbol);
        }

        public virtual double GetSAMDataInterestLong(string symbol)
        {
            return m_Service.GetSAMDataInterestLong(symbol);
        }

        public virtual double GetSAMDataInterestShort(string symbol)
        {
            return m_Service.GetSAMDataInterestShort(symbol);
        }

        /// <summary>
        /// Disposing a decorator disposes the wrapped service too, so the decorator owns it.
        /// </summary>
        public virtual void Dispose()
        {
            m_Service.Dispose();
        }

        public virtual bool IsBTTCashTrader
        {
            get { return m_Service.IsBTTCashTrader; }
        }

        public virtual bool IsBTPTDealer
        {
          get { return m_Service.IsBTPTDealer; }
        }

        public virtual accountInfoStruct[] OfficeList
        {
            get { return m_Service.OfficeList; }
        }

        public virtual Dictionary<long, long[]> AllCustomerList
        {
            get { return m_Service.AllCustomerList; }
        }

        /// <summary>
        /// Overridden by the configurable decorator, which may read the report from a file or
        /// substitute a historic date.
        /// </summary>
        public virtual string GetRiskManagerReport(DateTime dateTime)
        {
            return m_Service.GetRiskManagerReport(dateTime);
        }

        public virtual IOrderService GetOrderService()
        {
            return m_Service.GetOrderService();
        }

        public virtual CultureInfo Culture
        {
            get { return m_Service.Culture; }
        }

        public virtual IPositionsProvider ActualPositions
        {
            get { return m_Service.ActualPositions; }
        }

        /// <summary>
        /// Not virtual; the date comes straight from the wrapped service.
        /// </summary>
        public DateTime GetServerToday()
        {
            return m_Service.GetServerToday();
        }

        public IOptionQuote GetOptionQuote(string symbol, string tenor, fxbOptionType optType, double strike)
        {
            throw new NotImplementedException();
        }

        public IOptionQuoteRange GetOptionQuoteRange(string symbol, string tenor, fxbOptionType type)
        {
            throw new NotImplementedException();
        }

        public IOptionQuote GetOptionQuote(string symbol, DateTime expiry, fxbOptionType optType, double strike)
        {
            throw new NotImplementedException();
        }

        public IOptionQuoteRange GetOptionQuoteRange(string symbol, DateTime expiry, fxbOptionType type)
        {
            throw new NotImplementedException();
        }

        public IOptionQuote GetOptionQuote(ref ICompanyPrices cpObj, string tenor, fxbOptionType optType, double strike)
        {
            throw new NotImplementedException();
        }

        public IOptionQuote GetOptionQuote(ref ICompanyPrices cpObj, DateTime expiry, fxbOptionType optType,
            double strike)
        {
            throw new NotImplementedException();
        }

        public DateTime GetExpirationDate(string symbol, string tenor)
        {
            throw new NotImplementedException();
        }

        public DateTime GetExpirationDate(string symbol, DateTime expiry)
        {
            throw new NotImplementedException();
        }

        public ICreateOrder OrderBuilder
        {
            get { throw new NotImplementedException(); }
        }

        public IAccountsManager AccountsManager
        {
            get { throw new NotImplementedException(); }
        }

        public IFinancialDataFormats FinancialDataFormats
        {
            get { throw new NotImplementedException(); }
        }

        public ArrayList BestPriceOptionFeeds(string symbol)
        {
            throw new NotImplementedException();
        }

        public IBridgeTrader BridgeTrader
        {
            get { throw new NotImplementedException(); }
        }

        public int GetDecimalPlaces(string symbolAsString)
        {
            throw new NotImplementedException();
        }

        public ICompanyPrices GetCurrentPrice(string symbol)
        {
            throw new NotImplementedException();
        }

        public IBenchmarker GetBenchmarker()
        {
            throw new NotImplementedException();
        }

        public IBenchmarker GetDebugBenchmarker()
        {
            throw new NotImplementedException();
        }

        public IBenchmarkingSection CreateBenchmarkingSection(IBenchmarker bm, string tag)
        {
            throw new NotImplementedException();
        }

        public void ProcessBenchmarkerStats(string prefix, IBenchmarker bm, Action<string> procMethod, bool extraStatistics = false)
        {
            throw new NotImplementedException();
        }

        #endregion
    }
}
