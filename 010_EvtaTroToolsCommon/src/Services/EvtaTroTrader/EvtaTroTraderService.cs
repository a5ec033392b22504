/*
 * Wraps one trading session, held as a bridge trader object plus a remote prices object, behind
 * the IEvtaTroTraderService interface. The object is either injected already connected or created
 * from stored credentials by Login. Price, settings, expiry and option-quote queries go to the
 * remote prices object, and account, office, report and locale queries go to the bridge trader.
 * ExecuteOrders turns application orders into bridge spot or option orders and hands them to
 * listeners through the Execute event. Dispose releases the remote prices object, after which
 * members that use it can no longer work.
 */
using BridgeTraderInterfaces;
using FxBPrices;
using FxBPricesInterfaces;
using EvtaTro.ProTrader.Model.Interfaces;
using EvtaTro.Tools.Common.Data;
using Models.Application;
using EvtaTro.Tools.Common.Services.FxPrices;
using EvtaTro.Tools.Common.Services.FxPricesSettings;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.Services.Logging.Logger;
using EvtaTro.Tools.Common.Services.Orders;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using ILogger = EvtaTro.ProTrader.Model.Interfaces.ILogger;

namespace EvtaTro.Tools.Common.Services.EvtaTroTrader
{
    /// <summary>
    /// Most members dereference m_BridgeTrader or m_FxBRemote, so they need either the injecting
    /// constructor or a successful Login before use.
    /// </summary>
    public class EvtaTroTraderService : IEvtaTroTraderService, IDisposable
    {
        /// <summary>
        /// Set by the injecting constructor or created inside Login; the credentials constructor
        /// leaves it null.
        /// </summary>
        private IBridgeTrader m_BridgeTrader;
        /// <summary>
        /// Also passed by ref to OrderService, so the order service and this class start from the
        /// same reference.
        /// </summary>
        private IFxBPricesRemote2 m_FxBRemote;
        private IOrderService m_OrderService;
        private int m_CompanyID;
        private readonly string m_UserName;
        private readonly string m_Password;
        /// <summary>
        /// Gates Login: true once the injecting constructor runs or Login completes, so later Login
        /// calls return at once.
        /// </summary>
        private bool m_LoggedIn;
        private readonly string m_AppPrefix;
        private bool m_Disposed;
        /// <summary>
        /// Lazily built cache for Culture; stays null until that property is first read.
        /// </summary>
        private CultureInfo m_Culture;

        /// <summary>
        /// Only the injecting constructor sets this; GetCompanySymbols falls back to the remote
        /// symbol list when it is null.
        /// </summary>
        private ISymbolCollection m_symbolCollection;
        private readonly ICreateOrder orderBuilder;
        private readonly IAccountsManager accountsManager;
        private readonly IFinancialDataFormats financialDataFormats;

        /// <summary>
        /// Raised by ExecuteOrders with the built order collection as sender and null event args.
        /// </summary>
        public event EventHandler Execute;

        /// <summary>
        /// Created once per instance and exposed through ActualPositions; nothing else in this
        /// class changes it.
        /// </summary>
        private readonly PositionsProvider m_ActualPositions = new PositionsProvider();

        /// <summary>
        /// Takes collaborators that are already connected, so no login happens here; the company ID
        /// is copied once at construction.
        /// </summary>
        public EvtaTroTraderService(IBridgeTrader bridgeTrader, 
            ref IFxBPricesRemote2 fxBRemote, 
            ISymbolCollection symbolCollection,
            ILogger logger,
            ICreateOrder orderBuilder,
            IAccountsManager accountsManager,
            IFinancialDataFormats financialDataFormats)
        {
            m_BridgeTrader = bridgeTrader;
            m_FxBRemote = fxBRemote;
            m_CompanyID = m_BridgeTrader.CompanyID;
            m_symbolCollection = symbolCollection;

            // The logger adapter is added to the shared extended logging service on every
            // construction of this overload.
            LoggingService.Extended.AddLogger(new MidebexLoggerAdapter(logger));

            // Marking the session as logged in makes a later Login call a no-op, so the injected
            // bridge trader is never replaced.
            m_LoggedIn = true;
            this.orderBuilder = orderBuilder;
            this.accountsManager = accountsManager;
            this.financialDataFormats = financialDataFormats;
        }

        /// <summary>
        /// Stores credentials only; Login must run before any member that touches the bridge trader
        /// or remote prices.
        /// </summary>
        public EvtaTroTraderService(string appPrefix, string userName, string password)
        {
            m_UserName = userName;
            m_Password = password;
            m_AppPrefix = appPrefix;
        }

        #region IEvtaTroTraderService Members

        /// <summary>
        /// Steps run in a fixed order: create the bridge trader, log in, read the company ID, then
        /// configure remote prices. The first two failures are wrapped in ApplicationException with
        /// the cause as inner exception. m_LoggedIn is set only at the end, so any failure leaves
        /// it false and a later call tries again.
        /// </summary>
        public void Login()
        {
            if (m_LoggedIn == true)
                return;

            try
            {
                // The constructor takes the calendar by ref and gets null here.
                IFXCalendar objFXCalendar = null;
                m_BridgeTrader = new CBridgeTrader(ref objFXCalendar);
            }
            catch (Exception e)
            {
                throw new ApplicationException("Could not create IBridgeTrader interface instance.", e);
            }

            try
            {
                m_BridgeTrader.Login(m_AppPrefix, m_UserName, m_Password);
            }
            catch (Exception e)
            {
                throw new ApplicationException("Could not login to BridgeTrader.", e);
            }

            // Read only after Login succeeds.
            m_CompanyID = m_BridgeTrader.CompanyID;

            m_FxBRemote = m_BridgeTrader.ConfigureFxBRemote();
            // A null remote aborts the login and leaves m_LoggedIn false.
            if (m_FxBRemote is null)
            {
                throw new ApplicationException("Remote data not found.");
            }

            // Both reads happen before the flag is set, so an exception from either one leaves the
            // service not logged in.
            var serverTime = m_FxBRemote.ServerTime;
            var symbols = m_FxBRemote.GetConfiguredSymbols();
            m_LoggedIn = true;
        }

        /// <summary>
        /// Copies each symbol's short and long name into a new array in collection order.
        /// </summary>
        public EvtaTro.Tools.Common.Data.Symbol[] GetCompanySymbols()
        {
            ISymbolCollection symbols = m_symbolCollection;

            if (m_symbolCollection == null)
                symbols = m_FxBRemote.GetConfiguredSymbols();

            int count = symbols.Count();
            EvtaTro.Tools.Common.Data.Symbol[] bridgeSymbols = new EvtaTro.Tools.Common.Data.Symbol[count];

            for (int i = 0; i < count; i++)
            {
                // The collection is indexed from 1: with a count of 3, indices 1, 2 and 3 fill
                // array slots 0, 1 and 2.
                ISymbol symbol = symbols[i + 1];
                bridgeSymbols[i] = new EvtaTro.Tools.Common.Data.Symbol(symbol.Symbol, symbol.SymbolLongName);
            }

            return bridgeSymbols;
        }

        public int GetCompanyID()
        {
            return m_CompanyID;
        }

        /// <summary>
        /// A tenor is resolved against the remote server time; the settings come from the first
        /// settings model of the symbol's prices.
        /// </summary>
        public IPricesSettingsService GetPricesSettingsService(string symbol, string tenor)
        {
            return new PricesSettingsService(GetSettings(symbol).get_PricesSettings(tenor, m_FxBRemote.ServerTime));
        }

        public IPricesSettingsService GetPricesSettingsService(string symbol, DateTime expiry)
        {
            return new PricesSettingsService(GetSettings(symbol).get_PricesSettings(expiry));
        }

        public ICompanyPrices GetCurrentPrice(string symbol)
        {
            return m_FxBRemote.get_CompanyPrices(symbol);
        }

        public IPricesService GetPricesService(string symbol)
        {
            return new PricesService(GetCurrentPrice(symbol));
        }

        public DateTime GetServerTime()
        {
            return m_BridgeTrader.ServerDateTime();
        }

        /// <summary>
        /// Reads the Settings property of the current prices directly rather than going through
        /// GetSettings.
        /// </summary>
        public DateTime GetExpirationDate(string symbol, DateTime expiry)
        {
            return GetCurrentPrice(symbol).Settings.get_PricesSettings(expiry).ExpirationDate;
        }

        public DateTime GetExpirationDate(string symbol, string currentTenor)
        {
            return GetCurrentPrice(symbol).Settings.get_PricesSettings(currentTenor, m_FxBRemote.ServerTime).ExpirationDate;
        }

        /// <summary>
        /// Returns 1.0 when the bridge trader does not use exchange rates, so a caller multiplying
        /// by it leaves amounts unchanged. Otherwise it returns the last price of the rate, and a
        /// missing rate throws with the symbol, currency and date in the message.
        /// </summary>
        public double GetConversionLast(string symbol, string baseCurrency, DateTime date)
        {
            if (!m_BridgeTrader.UseExchangeRate)
                return 1.0;

            IPrices prices = m_FxBRemote.GetExchangeRate(symbol, baseCurrency, date);

            if (prices is null)
                throw new ApplicationException(String.Format("Could not get exchange rate for {0} and {1} date {2}", symbol, baseCurrency, date.ToString()));

            return prices.get_PriceData(PriceValueTypes.PricevalueLast);
        }

        /// <summary>
        /// Created on first call and then reused, sharing this instance's bridge trader and remote
        /// prices.
        /// </summary>
        public IOrderService GetOrderService()
        {
            if (this.m_OrderService == null)
            {
                m_OrderService = new OrderService(m_BridgeTrader, ref m_FxBRemote);
            }

            return m_OrderService;
        }

        public IFxBPricesRemote2 GetPricesRemote()
        {
            return m_FxBRemote;
        }

        /// <summary>
        /// Each order becomes a good-till-cancelled market order, spot or option, built through the
        /// static ApplicationModel.OrderBuilderInstance. The user ID is converted to int for every
        /// order. The collected orders go out in one Execute call. An empty array raises nothing.
        /// </summary>
        public void ExecuteOrders(EvtaTro.Tools.Common.Data.Order[] orders)
        {
            IOrdersIndependent eventOrders = new COrdersIndependent();

            foreach (var order in orders)
            {
                IOrder btOrder;

                BridgeTraderBuyIndicator bti;

                // Any value other than Buy is sent as a sell.
                if (order.BuySell == Data.BuySell.Buy)
                    bti = BridgeTraderBuyIndicator.BridgeTraderBuyIndicatorBuy;
                else
                    bti = BridgeTraderBuyIndicator.BridgeTraderBuyIndicatorSell;

                #region Spot order

                if (order.IsSpotOrder)
                {
                    IOrderOpenSpot btSpotOrder = Models.Application.ApplicationModel.OrderBuilderInstance.GetOpenSpotOrder(bti,
                                                                       BridgeTraderOrderType.BridgeTraderMarketOrder,
                                                                       BridgeTraderTimeInForce.BridgeTraderGoodTillCanceled,
                                                                       order.Symbol,
                                                                       order.RequestedPrice,
                                                                       order.Quantity,
                                                                       Convert.ToInt32(m_BridgeTrader.UserID));
                    btOrder = btSpotOrder;
                    eventOrders.Add(btSpotOrder);

                #endregion
                }
                else
                {
                    #region Option Order

                    BridgeTraderOptionType btot;
                    // Any type other than CALL is sent as a put.
                    if (order.Type == Types.CALL)
                        btot = BridgeTraderOptionType.BridgeTraderOptionTypeCall;
                    else
                        btot = BridgeTraderOptionType.BridgeTraderOptionTypePut;

                    // A null tenor uses Expiry as given. An empty tenor passes Expiry through the
                    // price settings to get the actual expiration date. Any other tenor is
                    // resolved against the server time.
                    DateTime exp;
                    if (order.Tenor == null)
                        exp = order.Expiry;
                    else if (order.Tenor.Length == 0)
                    {
                        exp = GetExpirationDate(order.Symbol, order.Expiry);
                    }
                    else
                        exp = GetExpirationDate(order.Symbol, order.Tenor);

                    IOrderOpenOption btOptionOrder = Models.Application.ApplicationModel.OrderBuilderInstance.GetOpenOptionOrder(bti,
                                                                         BridgeTraderOrderType.BridgeTraderMarketOrder,
                                                                         BridgeTraderTimeInForce.BridgeTraderGoodTillCanceled,
                                                                         order.Symbol, order.RequestedPrice, order.Quantity,
                                                                         Convert.ToInt32(m_BridgeTrader.UserID), order.Strike,
                                                                         btot,
                                                                         exp,
                                                                         HedgeType.HedgeTypeNone);

                    btOrder = btOptionOrder;
                    eventOrders.Add(btOptionOrder);

                    #endregion
                }

                // Links the built bridge order back to the position the order came from, when
                // there is one.
                if (btOrder != null
                    && order.SourcePosition != null)
                {
                    order.SourcePosition.BTOrder = btOrder;
                }
            }

            // Raised only if at least one order was built and a handler is attached.
            if (eventOrders.Count > 0)
            {
                if (Execute != null)
                    Execute(eventOrders, null);
            }
        }

        /// <summary>
        /// True only when the bridge trader's company ID equals 13; read live on each access, not
        /// from m_CompanyID.
        /// </summary>
        public bool IsUnitTrade
        {
            get
            {
                if (m_BridgeTrader.CompanyID == 13)
                {
                    return true;
                }

                return false;
            }
        }

        public bool IsBTTCashTrader
        {
            get { return m_BridgeTrader.TraderType == BridgeTraderTraderTypes.BridgeTraderTraderTypesCashTrader; }
        }

        public String BaseCurrency
        {
            get { return m_BridgeTrader.BaseCurrency; }
        }

        /// <summary>
        /// Each SAM lookup reads one value from the first settings model of the symbol's current
        /// prices.
        /// </summary>
        public double GetSAMDataMarginPercent(string symbol)
        {
            return GetSettings(symbol).GetSAMData(SAMDataValues.SAMDataVMarginPercent);
        }

        public double GetSAMDataContractSize(string symbol)
        {
            return GetSettings(symbol).GetSAMData(SAMDataValues.SAMDataVContractSize);
        }

        public double GetSAMDataInterestLong(string symbol)
        {
            return GetSettings(symbol).GetSAMData(SAMDataValues.SAMDataVPositionInterestLong);
        }

        public double GetSAMDataInterestShort(string symbol)
        {
            return GetSettings(symbol).GetSAMData(SAMDataValues.SAMDataVPositionInterestShort);
        }

        public ArrayList BestPriceOptionFeeds(string symbol)
        {
            // The configuration call takes the account number, here the user's own.
            int accountNumber = Convert.ToInt32(m_BridgeTrader.UserID);

            // Looks up the product settings section and best price option feeds key for this
            // symbol, with an empty final argument.
            ArrayList bestPriceOptionFeeds = m_BridgeTrader.RemotingClient.Configuration().GetConfigurationArrayList(accountNumber, symbol, "PRODUCT_SETTINGS", "BEST_PRICE_OPTION_FEEDS", "");

            return bestPriceOptionFeeds;
        }

        #endregion

        #region IDisposable Members

        /// <summary>
        /// Standard dispose pattern: managed cleanup, then no finalizer run.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Managed cleanup runs only when called from Dispose(). The remote reference is cleared in
        /// either case, and m_Disposed makes repeated calls do nothing. The remote object must
        /// implement IRemotingClient, or the cast throws.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!this.m_Disposed)
            {
                if (disposing)
                {
                    if (!(m_FxBRemote is null))
                    {
                        ((IRemotingClient)m_FxBRemote).Dispose();
                    }
                }

                this.m_FxBRemote = null;
                this.m_Disposed = true;
            }
        }

        #endregion

        #region Properties
        public bool IsBTPTDealer
        {
            get
            {
                return m_BridgeTrader.IsDealer;
            }
        }

        /// <summary>
        /// A dealer gets one entry built from its own office number. Otherwise, if the remoting
        /// client can list accounts, every account whose person type is office administrator is
        /// returned. In any other case the array is empty.
        /// </summary>
        public accountInfoStruct[] OfficeList
        {
            get
            {
                var res = new List<accountInfoStruct>();
                if (m_BridgeTrader.PersonType == BridgeTraderPersonTypes.BridgeTraderPersonTypesDEALER)
                    res.Add(new accountInfoStruct() { PersonNumber = Convert.ToInt32(m_BridgeTrader.OfficeNumber) });
                else if (m_BridgeTrader.RemotingClient is IAccountInfoList btcl)
                {
                    res.AddRange(btcl.GetAccounts().Values
                        .Cast<accountInfoStruct>()
                        .Where(a => a.PersonType == (int)BridgeTraderPersonTypes.BridgeTraderPersonTypesOFFICE_ADMINISTRATOR));
                }
                return res.ToArray();
            }
        }

        /// <summary>
        /// Rebuilds OfficeList on each read and adds one entry per office, keyed by person number
        /// with that office's customer numbers as longs. Dictionary.Add throws if two offices share
        /// a person number.
        /// </summary>
        public Dictionary<long, long[]> AllCustomerList
        {
            get
            {
                var res = new Dictionary<long, long[]>();
                foreach (var office in OfficeList)
                {
                    res.Add(office.PersonNumber, m_BridgeTrader.CustomerList(office.PersonNumber.ToString()).Select(c => Convert.ToInt64(c)).ToArray());
                }
                return res;
            }
        }

        /// <summary>
        /// The report category follows the person type: 1 for a dealer, 2 for an office
        /// administrator or developer, 3 for anyone else. Report "37" of that category is then run
        /// with customer coverage for the current user on the given date.
        /// </summary>
        public string GetRiskManagerReport(DateTime date)
        {
            int reportCategoyNumber;
            switch (m_BridgeTrader.PersonType)
            {
                case BridgeTraderPersonTypes.BridgeTraderPersonTypesDEALER:
                    reportCategoyNumber = 1;
                    break;
                case BridgeTraderPersonTypes.BridgeTraderPersonTypesOFFICE_ADMINISTRATOR:
                case BridgeTraderPersonTypes.BridgeTraderPersonTypesDEVELOPER:
                    reportCategoyNumber = 2;
                    break;
                default:
                    reportCategoyNumber = 3;
                    break;
            }
            return m_BridgeTrader.ReportCategories[reportCategoyNumber].Reports["37"].GetReportResults(BridgeTraderReportCoverages.BridgeTraderReportCoveragesCustomer, m_BridgeTrader.UserID, date);
        }

        /// <summary>
        /// Built once from the bridge trader's locale; language "en" with country "US" gives the
        /// specific culture "en-US". It is then cached for the life of the instance.
        /// </summary>
        public CultureInfo Culture
        {
            get
            {
                if (m_Culture == null)
                {
                    m_Culture = CultureInfo.CreateSpecificCulture(string.Format("{0}-{1}", m_BridgeTrader.CurrentLocale.Language, m_BridgeTrader.CurrentLocale.Country));
                }

                return m_Culture;
            }
        }

        public IPositionsProvider ActualPositions
        {
            get
            {
                return m_ActualPositions;
            }
        }

        /// <summary>
        /// The date part of the server time, with the time of day set to midnight.
        /// </summary>
        public DateTime GetServerToday()
        {
            DateTime ServerTime = GetServerTime();
            return ServerTime.Date;
        }

        /// <summary>
        /// Always uses the first element of SettingsModels for the symbol.
        /// </summary>
        private ICompanySettings GetSettings(string symbol)
        {
            return GetCurrentPrice(symbol).SettingsModels[0];
        }

        /// <summary>
        /// A tenor that parses as a date under the current culture is used as an expiry date; any
        /// other string is passed on as a tenor.
        /// </summary>
        public IOptionQuote GetOptionQuote(string symbol, string tenor, fxbOptionType optType, double strike)
        {
            if (DateTime.TryParse(tenor, out DateTime expiry))
            {
                return GetOptionQuote(symbol, expiry, optType, strike);
            }
            else
            {
                return m_FxBRemote.GetOptionQuote(symbol, tenor, optType, strike);
            }
        }

        public IOptionQuoteRange GetOptionQuoteRange(string symbol, string tenor, fxbOptionType type)
        {
            if (DateTime.TryParse(tenor, out DateTime expiry))
            {
                return GetOptionQuoteRange(symbol, expiry, type);
            }
            else
            {
                return m_FxBRemote.GetOptionQuoteRange(symbol, tenor, type);
            }
        }

        public IOptionQuote GetOptionQuote(string symbol, DateTime expiry, fxbOptionType optType, double strike)
        {
            return m_FxBRemote.GetOptionQuote(symbol, expiry, optType, strike);
        }

        /// <summary>
        /// Builds the quote locally from the supplied company prices with no remote call and
        /// returns null when none are given. A date-like tenor sets ExpirationDate, and any other
        /// tenor sets ExpirationTenor.
        /// </summary>
        public IOptionQuote GetOptionQuote(ref ICompanyPrices cpObj, string tenor, fxbOptionType optType, double strike)
        {
            if (cpObj != null)
            {
                if (DateTime.TryParse(tenor, out DateTime expiry))
                {
                    return GetOptionQuote(ref cpObj, expiry, optType, strike);
                }
                else
                {
                    IOptionQuote oq = new COptionQuote(ref cpObj, null);
                    oq.OptionType = optType;
                    oq.ExpirationTenor = tenor;
                    oq.StrikePrice = strike;
                    return oq;
                }
            }
            else
            {
                return null;
            }
        }

        public IOptionQuote GetOptionQuote(ref ICompanyPrices cpObj, DateTime expiry, fxbOptionType optType, double strike)
        {
            if (cpObj != null)
            {
                IOptionQuote oq = new COptionQuote(ref cpObj, null);
                oq.OptionType = optType;
                oq.ExpirationDate = expiry;
                oq.StrikePrice = strike;
                return oq;
            }
            else
            {
                return null;
            }
        }

        public IOptionQuoteRange GetOptionQuoteRange(string symbol, DateTime expiry, fxbOptionType type)
        {
            return m_FxBRemote.GetOptionQuoteRange(symbol, expiry, type);
        }

        public ICreateOrder OrderBuilder => orderBuilder;

        public IAccountsManager AccountsManager => accountsManager;

        public IFinancialDataFormats FinancialDataFormats => financialDataFormats;

        public IBridgeTrader BridgeTrader => m_BridgeTrader;

        #endregion

        /// <summary>
        /// Returns -1 when the symbol is not in the collection, so callers can tell a missing
        /// symbol from a real count of decimal places.
        /// </summary>
        public int GetDecimalPlaces(string symbolAsString)
        {
            if (m_symbolCollection[symbolAsString] != null)
                return m_symbolCollection[symbolAsString].DecimalPlaces;
            else
                return -1;
        }

        /// <summary>
        /// These benchmarking members forward unchanged to the static ApplicationModel helpers.
        /// </summary>
        public IBenchmarker GetBenchmarker()
        {
            return ApplicationModel.GetBenchmarker();
        }

        public IBenchmarker GetDebugBenchmarker()
        {
            return ApplicationModel.GetDebugBenchmarker();
        }

        public IBenchmarkingSection CreateBenchmarkingSection(IBenchmarker bm, string tag)
        {
            return ApplicationModel.CreateBenchmarkingSection(bm, tag);
        }

        public void ProcessBenchmarkerStats(string prefix, IBenchmarker bm, Action<string> procMethod, bool extraStatistics = false)
        {
            ApplicationModel.ProcessBenchmarkerStats(prefix, bm, procMethod, extraStatistics);
        }
    }
}
