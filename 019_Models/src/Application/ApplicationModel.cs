using System;
using System.Collections.Generic;
using System.Windows;
using EvtaTro.ProTrader.Model.Interfaces;
using BridgeTraderInterfaces;
using FxBPricesInterfaces;
using Models.Accounts;
using Models.Application;
using Models.Orders;
using Models.Logger;
using Models.FinancialData;
using static EvtaTro.ProTrader.Model.Interfaces.LoggerConstants;

namespace Models.Application
{
    public static class ApplicationModel
    {

        public enum ApplicationExitModes { LogOff, ApplicationExit, None, BadLogin, Restart = LogOff };
        public static ApplicationExitModes ExitMode { get; set; } = ApplicationExitModes.None;

        private static ICreateOrder orderBuilder = null;
        private static Object orderLock = new Object();

        private static IAccountsManager accountsManager = null;
        private static Object accountLock = new object();

        private static IFxBPricesRemote2 m_fxbRemote;

        /*Locks to safeguard M_fxbRemote instance*/
        private static object pricesRemoteLock = new object();

        private static MultiThreadLogger logger;
        private static PTMsgBox msgBox;

        private static FxBPricesInterfaces.ISymbolCollection companySymbolsCollection = null;
        private static FxBPricesInterfaces.ISymbolCollection allSymbolsCollection = null;

        private static Dictionary<string, string> shortSymbolNames = new Dictionary<string, string>();
        private static Dictionary<string, int> symbolDecimalPlaces = new Dictionary<string, int>();

        public static PTMsgBox AppMsgBox
        {
            get { return msgBox; }
        }

        public static IFxBPricesRemote2 FxbRemoteCurrent
        {
            get
            {
                lock (pricesRemoteLock)
                {
                    return m_fxbRemote;
                }
            }
        }
        /// <summary>
        /// Set Prices Remoting Instance
        /// </summary>
        /// <param name="fxbRemote">instance of fxbriggeProvider object</param>
        public static void SetPricesRemote(ref IFxBPricesRemote2 fxbRemote)
        {
            if (fxbRemote == null)
            {
                throw new ArgumentNullException("Cannot set object to null; use DisposePricesRemote to clear the object.");
            }
            lock (pricesRemoteLock)
            {
                if (m_fxbRemote == null)
                {
                    m_fxbRemote = fxbRemote;
                }
            }
        }
        /// <summary>
        /// Dispose Prices Remoting instance
        /// </summary>
        public static void DisposePricesRemote()
        {
            lock (pricesRemoteLock)
            {
                if ((m_fxbRemote as IRemotingClient) != null)
                {
                    (m_fxbRemote as IRemotingClient).Dispose();
                }
                m_fxbRemote = null;
            }
        }

        public static void InitializeSymbols()
        {
            shortSymbolNames = new Dictionary<string, string>();
            FxBPricesInterfaces.ISymbolCollection symbols = ApplicationModel.AllSymbols;
            if (symbols != null)
            {
                for (int i = 1; i <= symbols.Count(); i++)
                {
                    FxBPricesInterfaces.ISymbol data = (FxBPricesInterfaces.ISymbol)symbols[i];
                    shortSymbolNames[data.SymbolLongName] = data.Symbol;
                    symbolDecimalPlaces[data.Symbol] = data.DecimalPlaces;
                }
            }
        }

        public static FxBPricesInterfaces.ISymbolCollection SymbolsCompany
        {
            get
            {
                if (companySymbolsCollection == null)
                {

                    ApplicationModel.Logger.WriteToLog("Getting product listing", LogLevel.INFORMATION);

                    companySymbolsCollection = (FxBPricesInterfaces.ISymbolCollection)ApplicationModel.FxbRemoteCurrent.GetConfiguredSymbols();
                    ApplicationModel.Logger.WriteToLog("Received products", LogLevel.DEBUG);
                    String hostUsed;
                    try
                    {
                        ApplicationModel.Logger.WriteToLog("Server Time: " + ApplicationModel.FxbRemoteCurrent.ServerTime.ToString("MM/dd/yy HH:mm:ss"), LogLevel.INFORMATION);
                    }
                    catch (Exception e)
                    {
                        ApplicationModel.AppMsgBox.LogErrorMsg("Error retrieving server time", e);
                    }
                    hostUsed = ApplicationModel.FxbRemoteCurrent.HostUsed;
                    if (!string.IsNullOrEmpty(hostUsed) && hostUsed.Contains("/"))
                    {
                        hostUsed = hostUsed.Substring(0, hostUsed.IndexOf("/") - 1);
                    }
                }

                if (companySymbolsCollection == null)
                {
                    companySymbolsCollection = new FxBPrices.CSymbolCollection();
                }
                return companySymbolsCollection;
            }
        }

        public static void ClearCompanySymbols()
        {
            companySymbolsCollection = null;
        }

        public static FxBPricesInterfaces.ISymbolCollection AllSymbols
        {
            get
            {
                if (allSymbolsCollection == null)
                {
                    try
                    {
                        allSymbolsCollection = ApplicationModel.FxbRemoteCurrent.GetAllSymbols();
                    }
                    catch (Exception ex)
                    {
                        throw new Exception("AllSymbols", ex);
                    }
                }
                return allSymbolsCollection;
            }
        }

        public static string SymbolLongName(string Symbol)
        {
            // If null symbol, symbol field on client order is not yet set. 
            FxBPricesInterfaces.ISymbol symbol = ApplicationModel.AllSymbols?[Symbol];
            if (symbol == null)
            {
                return Symbol;
            }
            return (symbol.SymbolLongName ?? Symbol);
        }

        public static string SymbolShortName(string Symbol)
        {
            if (string.IsNullOrEmpty(Symbol))
            {
                return null;
            }
            string result;
            try
            {
                if (!shortSymbolNames.TryGetValue(Symbol, out result))
                {
                    result = Symbol;
                    if (SymbolsCompany != null)
                    {
                        var symbol = SymbolsCompany[Symbol];
                        if (symbol != null)
                        {
                            result = symbol.Symbol;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                AppMsgBox.DebugMsg(ex, "Could not get the short symbol name, falling back to the search symbol");
                result = Symbol;
            }

            return result;
        }

        public static int GetSymbolDecimalPlaces(string Symbol)
        {
            if (string.IsNullOrEmpty(Symbol))
            {
                return 0;
            }
            string key = ApplicationModel.SymbolShortName(Symbol);
            int result;
            if (!symbolDecimalPlaces.TryGetValue(key, out result))
            {
                result = 0;
            }
            return result;
        }

        public static CybeBex.Strings.PTStrings ResourceStrings { get; set; }

        public static IBridgeTrader BridgeTraderInstance
        {
            set
            {
                AccountsManager.BridgeTraderInstance = value;
            }
        }

        public static void CreateMsgBox(bool debugBuild)
        {
            if (msgBox == null)
            {
                msgBox = new PTMsgBox(debugBuild);
            }
        }

        /// <summary>
        /// Creates a benchmarker.
        /// </summary>
        public static IBenchmarker GetBenchmarker()
        {
            return new Models.Benchmarker.Benchmarker();
        }

        /// <summary>
        /// Creates a benchmarker if the build is running in debug mode.
        /// </summary>
        public static IBenchmarker GetDebugBenchmarker()
        {
#if DEBUG
            return new Models.Benchmarker.Benchmarker();
#else
            return null;
#endif
        }

        /// <summary>
        /// Starts a benchmark section if the benchmarker instance is not null.
        /// </summary>
        public static IBenchmarkingSection CreateBenchmarkingSection(IBenchmarker bm, string tag)
        {
            return bm?.CreateBenchmarkingSection(tag);
        }

        /// <summary>
        /// Logs statistics gathered by the given benchmarker.
        /// </summary>
        public static void LogBenchmarkerStats(
            string prefix,
            IBenchmarker bm,
            LogLevel logLevel,
            bool extraStatistics = false)
        {
            ProcessBenchmarkerStats(
                prefix,
                bm,
                msg =>
                {
                    Logger.WriteToLog(msg, logLevel);
                }, extraStatistics);
        }

        public static void ProcessBenchmarkerStats(
            string prefix,
            IBenchmarker bm,
            Action<string> procMethod,
            bool extraStatistics = false)
        {
            string stats = bm?.AllTagStats(extraStatistics);
            if (!string.IsNullOrEmpty(stats))
            {
                procMethod(prefix + " Performance: " + stats);
            }
        }

        public static MultiThreadLogger Logger
        {
            get
            {
                return ApplicationModel.logger;
            }
        }

        public static void CreateLogger(string applicationName)
        {
            if (logger == null)
            {
                ApplicationModel.logger = new MultiThreadLogger(applicationName);
            }
        }

        public static ICreateOrder OrderBuilderInstance
        {
            get
            {
                // SINGLETON SAFETY SECOND INNER CHECK WITHIN LOCK BLOCK, STOP COMPILER OPTIMIZER ORDERING
                lock (orderLock)
                {
                    if (orderBuilder == null)
                    {
                        orderBuilder = new OrderBuilder();
                    }
                }
                return orderBuilder;
            }

        }

        public static IAccountsManager AccountsManagerInstance
        {
            get
            {
                // SINGLETON SAFETY SECOND INNER CHECK WITHIN LOCK BLOCK, STOP COMPILER OPTIMIZER ORDERING
                lock (accountLock)
                {
                    if (accountsManager == null)
                    {
                        accountsManager = new AccountsManager();
                    }
                }
                return accountsManager;
            }
        }

        public static IFinancialDataFormats FinancialDataFormatsInstance
        {
            get
            {
                return FinancialDataFormats.Instance;
            }
        }

        public static IFinancialDataOptionsQuoteTooltip FinancialDataOptionsTooltipInstance
        {
            get
            {
                return FinancialDataOptionsQuoteTooltip.Instance;
            }
        }

        /// <summary>
        /// Get the strike decimal places for a given symbol and tenor combination.
        /// </summary>
        public static int GetStrikeDecimalPlaces(string symbol, string tenor)
        {
            if (string.IsNullOrEmpty(symbol) || string.IsNullOrEmpty(tenor))
            {
                return 0;
            }
            return GetStrikeDecimalPlaces(symbol, m_fxbRemote.GetOptionQuoteRange(symbol, tenor, FxBPricesInterfaces.fxbOptionType.OPTION_CALL));
        }

        /// <summary>
        /// Get the strike decimal places for a given symbol and an absolute expiry.
        /// </summary>
        public static int GetStrikeDecimalPlaces(string symbol, DateTime expiry)
        {
            if (string.IsNullOrEmpty(symbol))
            {
                return 0;
            }
            return GetStrikeDecimalPlaces(symbol, m_fxbRemote.GetOptionQuoteRange(symbol, expiry, FxBPricesInterfaces.fxbOptionType.OPTION_CALL));
        }

        public static int GetStrikeDecimalPlaces(string symbol, IOptionQuoteRange quoteRange)
        {
            if (string.IsNullOrEmpty(symbol) || quoteRange == null)
            {
                return 0;
            }
            double increment = quoteRange.StrikeIncrement;
            // Any numbers beyond decimal are for padding with zeroes. Use that as max.
            if (increment > 0 && increment % 1 == 0)
            {
                return 0;
            }
            uint precision = GetPrecision(symbol);
            if (quoteRange.StrikeIncrementPips % 1 != 0)
            {
                precision++;
            }

            return (int)precision;
        }

        private static uint GetPrecision(string symbol)
        {
            if (string.IsNullOrEmpty(symbol))
            {
                return 0;
            }
            int decimalPlaces = GetSymbolDecimalPlaces(symbol);
            double pipSize = ApplicationModel.SymbolsCompany[symbol].PipSize;
            return GetPrecision((uint)decimalPlaces, pipSize);
        }

        private static uint GetPrecision(uint decimalPlaces, double pipSize)
        {
            uint fractionalPrecision = GetFractionalPrecision(decimalPlaces, pipSize);
            return GetPrecision(decimalPlaces, fractionalPrecision);
        }

        internal static uint GetPrecision(uint decimalPlaces, uint fractionalPrecision)
        {
            return decimalPlaces > fractionalPrecision ? decimalPlaces - fractionalPrecision : 0;
        }

        internal static uint GetFractionalPrecision(uint decimalPlaces, double pipSize)
        {
            if (pipSize * Math.Pow(10, decimalPlaces) <= 1)
            {
                return 0;
            }
            return 1;
        }
    }
}
