using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using BridgeTraderInterfaces;
using EvtaTro.ProTrader.Model.Interfaces;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.FxPrices;
using EvtaTro.Tools.Common.Services.FxPricesSettings;
using EvtaTro.Tools.Common.Services.Orders;
using FxBPricesInterfaces;

namespace EvtaTro.Tools.Common.Services.EvtaTroTrader
{
    /// <summary>
    /// Encapsulates all operations with BridgeTraderApplication.
    /// </summary>
    public interface IEvtaTroTraderService : IDisposable
    {
        /// <summary>
        /// Provides login functionality.
        /// </summary>
        void Login();

        /// <summary>
        /// The same lookups come in two forms, one keyed by a tenor string and one by an explicit
        /// expiry date.
        /// </summary>
        IPricesSettingsService GetPricesSettingsService(string symbol, string tenor);

        IPricesSettingsService GetPricesSettingsService(string symbol, DateTime expiry);

        IPricesService GetPricesService(string symbol);

        IOrderService GetOrderService();

        /// <summary>
        /// Returns an instance of EvtaTro.ProTrader.Model.Interfaces.IBenchmarker
        /// </summary>
        IBenchmarker GetBenchmarker();

        /// <summary>
        /// Returns an instance of EvtaTro.ProTrader.Model.Interfaces.IBenchmarker
        /// The benchmarker can be used for debugging proposes
        /// </summary>
        IBenchmarker GetDebugBenchmarker();

        /// <summary>
        /// Creates section that can be benchmarked
        /// A section must be Disposed before further statistics are accumulated
        /// </summary>
        IBenchmarkingSection CreateBenchmarkingSection(IBenchmarker bm, string tag);

        /// <summary>
        /// Calls a provided method once per benchmarked section passing on benchmarked statistics
        /// If extraStatistics is set to true statistics are calculated based not only on execution times
        /// but also CPU load and process memory load
        /// </summary>
        void ProcessBenchmarkerStats(string prefix, IBenchmarker bm, Action<string> procMethod,
            bool extraStatistics = false);

        /// <summary>
        /// Specifies whether unit trade is enabled.
        /// </summary>
        bool IsUnitTrade { get; }

        /// <summary>
        /// Specifies whether cash trade is enabled.
        /// </summary>
        bool IsBTTCashTrader { get; }

        /// <summary>
        /// Specifies whether ProTrader for dealer (cms entitlement ptrad_dealer) is enabled.
        /// </summary>
        bool IsBTPTDealer { get; }

        /// <summary>
        /// Specifies all offices.
        /// </summary>
        accountInfoStruct[] OfficeList { get; }

        ///<summary>
        /// Specifies all the customers by office.
        ///</summary>
        Dictionary<long, long[]> AllCustomerList { get; }

        /// <summary>
        /// Returns base currency for current user.
        /// </summary>
        string BaseCurrency { get; }

        /// <summary>
        /// Returns current company id.
        /// </summary>
        /// <returns>company id</returns>
        int GetCompanyID();

        /// <summary>
        /// Returns current server time.
        /// </summary>
        /// <returns>Current server data and time.</returns>
        DateTime GetServerTime();

        /// <summary>
        /// Returns the symbols available to the current company.
        /// </summary>
        Symbol[] GetCompanySymbols();

        /// <summary>
        /// Returns the last conversion rate from the symbol to the base currency at the given date.
        /// </summary>
        double GetConversionLast(string symbol, string baseCurrency, DateTime date);

        /// <summary>
        /// SAM data accessors that return per-symbol margin, contract size and long and short
        /// interest values.
        /// </summary>
        double GetSAMDataMarginPercent(string symbol);

        double GetSAMDataContractSize(string symbol);

        double GetSAMDataInterestLong(string symbol);

        double GetSAMDataInterestShort(string symbol);

        /// <summary>
        /// Builds the risk manager report for the given time.
        /// </summary>
        string GetRiskManagerReport(DateTime dateTime);

        ArrayList BestPriceOptionFeeds(string symbol);

        CultureInfo Culture { get; }

        IPositionsProvider ActualPositions { get; }

        DateTime GetServerToday();

        /// <summary>
        /// The option quote overloads differ in how the expiry is given, either as a tenor or a
        /// date. The ref overloads take the price object directly.
        /// </summary>
        IOptionQuote GetOptionQuote(string symbol, string tenor, fxbOptionType optType, double strike);

        IOptionQuote GetOptionQuote(string symbol, DateTime expiry, fxbOptionType optType, double strike);

        IOptionQuote GetOptionQuote(ref ICompanyPrices cpObj, string tenor, fxbOptionType optType, double strike);

        IOptionQuote GetOptionQuote(ref ICompanyPrices cpObj, DateTime expiry, fxbOptionType optType, double strike);

        /// <summary>
        /// Resolves the expiration date from either a tenor or a date.
        /// </summary>
        DateTime GetExpirationDate(string symbol, string tenor);

        DateTime GetExpirationDate(string symbol, DateTime expiry);

        /// <summary>
        /// Returns the range of option quotes for one option type.
        /// </summary>
        IOptionQuoteRange GetOptionQuoteRange(string symbol, string tenor, fxbOptionType type);

        IOptionQuoteRange GetOptionQuoteRange(string symbol, DateTime expiry, fxbOptionType type);

        ICreateOrder OrderBuilder { get; }

        IAccountsManager AccountsManager { get; }

        IFinancialDataFormats FinancialDataFormats { get; }

        IBridgeTrader BridgeTrader { get; }

        int GetDecimalPlaces(string symbolAsString);

        /// <summary>
        /// NearByCalculator accepts a null result here and then skips the quote.
        /// </summary>
        ICompanyPrices GetCurrentPrice(string symbol);

        /// <summary>
        /// NearByCalculator accepts a null result here and then returns no quote.
        /// </summary>
        IFxBPricesRemote2 GetPricesRemote();

        /// <summary>
        /// An event raised for order execution, alongside the method that executes a batch of
        /// orders.
        /// </summary>
        event EventHandler Execute;
        void ExecuteOrders(Order[] orders);
    }
}
