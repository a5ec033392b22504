/*
 * Stands in for the trader service without any server. Each supported member returns a fixed value
 * or a freshly made mock, and Login and Dispose do nothing. Order execution only raises the
 * Execute event; nothing else is done with the orders. Server time is the machine's UTC clock, and
 * the culture is the calling thread's current one. It can be wrapped by the cached or configurable
 * decorators in the same way as a real service.
 */
using FxBPricesInterfaces;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.FxPrices;
using EvtaTro.Tools.Common.Services.FxPricesSettings;
using EvtaTro.Tools.Common.Services.Orders;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Threading;
using System.Windows.Forms;
using BridgeTraderInterfaces;
using EvtaTro.ProTrader.Model.Interfaces;

namespace EvtaTro.Tools.Common.Services.EvtaTroTrader
{
    public class EvtaTroTraderMockService : IEvtaTroTraderService
    {
        #region IEvtaTroTraderService Members

        public event EventHandler Execute;

        public void Login()
        {
        }

        public void ExecuteOrders(Order[] orders)
        {
            // As in the decorator, the orders go as sender with null arguments when a handler
            // is attached.
            if (Execute != null)
                Execute(orders, null);
        }

        /// <summary>
        /// A single symbol, so callers that iterate over the company symbols see exactly one entry.
        /// </summary>
        public Symbol[] GetCompanySymbols()
        {
            return new[] {new Symbol("EC", "EC")};
        }

        /// <summary>
        /// A new mock is built on every call, so two calls with the same arguments return different
        /// objects; only the cached decorator makes repeated calls share one.
        /// </summary>
        public IPricesSettingsService GetPricesSettingsService(string symbol, string tenor)
        {
            return new PricesSettingsMockService(symbol, tenor);
        }

        public IPricesSettingsService GetPricesSettingsService(string symbol, DateTime expiry)
        {
            return new PricesSettingsMockService(symbol, expiry);
        }

        /// <summary>
        /// Each call builds a new price mock whose last price is fixed at 1.4982, whatever the
        /// symbol.
        /// </summary>
        public IPricesService GetPricesService(string symbol)
        {
            return new PricesMockService(symbol);
        }

        public DateTime GetServerTime()
        {
            // The machine's UTC time, which GetServerToday below also relies on.
            return DateTime.UtcNow;
        }

        public int GetCompanyID()
        {
            return 0;
        }

        public double GetConversionLast(string symbol, string baseCurrency, DateTime date)
        {
            return 1.0;
        }

        public bool IsUnitTrade
        {
            get { return false; }
        }

        public string BaseCurrency
        {
            // Empty rather than null, so string operations on the base currency do not throw.
            get { return string.Empty; }
        }

        /// <summary>
        /// The SAM data values are fixed for every symbol: a 15 margin percent, a contract size of
        /// 10000, a long interest of 17 and a short interest of 8.
        /// </summary>
        public double GetSAMDataMarginPercent(string symbol)
        {
            return 15.0;
        }

        public IFxBPricesRemote2 GetPricesRemote()
        {
            // Callers must handle a null remote prices object when running against the mock.
            return null;
        }

        public double GetSAMDataContractSize(string symbol)
        {
            return 10000.0;
        }

        public double GetSAMDataInterestLong(string symbol)
        {
            return 17.0;
        }

        public double GetSAMDataInterestShort(string symbol)
        {
            return 8.0;
        }

        public void Dispose()
        {
        }

        public bool IsBTTCashTrader
        {
            get { return false; }
        }

        public bool IsBTPTDealer
        {
            get { return false; }
        }

        /// <summary>
        /// Both account lists are null rather than empty, so callers that enumerate them must check
        /// for null first.
        /// </summary>
        public accountInfoStruct[] OfficeList
        {
            get { return null; }
        }

        public Dictionary<long, long[]> AllCustomerList
        {
            get { return null; }
        }

        /// <summary>
        /// Has no effect, as does FetchAllHistoricPrices.
        /// </summary>
        public void FetchAllCurrentPrices(string currentTenor)
        {
        }

        public string GetRiskManagerReport(DateTime dateTime)
        {
            return string.Empty;
        }

        public IOrderService GetOrderService()
        {
            // A new mock order service is made on each call.
            return new MockOrderService();
        }

        public void FetchAllHistoricPrices(string currentTenor, DateTime date)
        {
        }

        public CultureInfo Culture
        {
            // Read at each access, so it follows later changes to the thread's culture, such as
            // those made by LanguageService.ApplyCulture.
            get { return Thread.CurrentThread.CurrentCulture; }
        }

        public IPositionsProvider ActualPositions
        {
            // A new PositionsProvider is made on each access, so two reads never return the same
            // object.
            get { return new PositionsProvider(); }
        }

        /// <summary>
        /// Truncates the current UTC time to midnight by subtracting its time of day; for example,
        /// 14:30:00 on a day becomes 00:00:00 on that same day.
        /// </summary>
        public DateTime GetServerToday()
        {
            DateTime datetime = GetServerTime();
            datetime = datetime.Subtract(datetime.TimeOfDay);
            return datetime;
        }

        public IOptionQuote GetOptionQuote(string symbol, string tenor, fxbOptionType optType, double strike)
        {
            throw new NotImplementedException();
        }

        public IOptionQuoteRange GetOptionQuoteRange(string symbol, string Tenor, fxbOptionType type)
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

        public IOptionQuote GetOptionQuote(ref ICompanyPrices cpObj, DateTime expiry, fxbOptionType optType, double strike)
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
