/*
 * Base view model that subscribes to trader and language service events, builds symbol lists
 * through SetupHelper and runs order placement. ExecuteOrders asks a subclass for an order placer
 * and lets it create orders. It then fills each order's requested price from the current spot
 * price or option quote by side and sends the batch in one call. Failures are reported through
 * ShowMessage or the application's message box. Events let the view show messages and a working
 * screen, and Dispose removes the subscriptions the constructor made.
 */
using System;
using System.ComponentModel;
using BridgeTraderInterfaces;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.Interfaces;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Calculations;
using System.Collections.Generic;
using FxBPricesInterfaces;

using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.Common.ViewModel
{
    public class ViewModelBase : INotifyPropertyChanged, IDisposable
    {
        #region Protected Readonly Fields

        /// <summary>
        /// Null is tolerated by the constructor and MaxOrderQuantity, but CurrentUserID, the strike
        /// and tenor helpers and order execution dereference it.
        /// </summary>
        protected readonly IEvtaTroTraderService m_EvtaTroTraderService;

        #endregion
        
        #region Constants

        public const string ExecuteEnabledProperty = "ExecuteEnabled";

        #endregion

        #region Fields

        private readonly SetupHelper m_SetupHelper;
        /// <summary>
        /// Kept so Dispose unsubscribes from the same client the constructor subscribed to.
        /// </summary>
        private readonly IBTRemotingClient m_RemotingClient;
        private readonly ILanguageService m_LanguageService;
        private SymbolData[] m_Symbols;
        private SymbolData m_SelectedSymbol;
        private bool m_ExecuteEnabled;
        /// <summary>
        /// Makes Dispose(bool) run its unsubscribing only once.
        /// </summary>
        private bool m_Disposed = false;

        /// <summary>
        /// Cached on the first read of MaxOrderQuantity; null means it has not been read yet.
        /// </summary>
        private decimal? m_MaxOrderQuantity = null;

        #endregion

        #region Events

        /// <summary>
        /// Raised before orders are created; HideWorkingScreen is raised on every exit from
        /// execution, and both do nothing when no handler is attached.
        /// </summary>
        public event EventHandler ShowWorkingScreen;
        public event EventHandler HideWorkingScreen;
        /// <summary>
        /// Raised by InvokeShowMessage; with no handler attached, the message is neither shown nor
        /// logged.
        /// </summary>
        public event EventHandler<ShowMessageEventArgs> ShowMessage;
        public event PropertyChangedEventHandler PropertyChanged;

        #endregion

        #region Protected Constructors

        /// <summary>
        /// Each subscription is made only when its source is non-null, matching the checks in
        /// Dispose. SetupHelper is always created, even with null services, and symbols are not
        /// loaded here: subclasses call SetupSymbols.
        /// </summary>
        protected ViewModelBase(IEvtaTroTraderService evtaTroTraderService, ILanguageService languageService)
        {
            m_EvtaTroTraderService = evtaTroTraderService;

            if (m_EvtaTroTraderService != null && m_EvtaTroTraderService.BridgeTrader != null)
            {
                m_RemotingClient = m_EvtaTroTraderService.BridgeTrader.RemotingClient;
                if (m_RemotingClient != null)
                {
                    m_RemotingClient.ConfigurationEvent += OnConfigurationEvent;
                    m_RemotingClient.AccountUpdateEvent += OnAccountUpdateEvent;
                }
            }

            m_LanguageService = languageService;
            if(m_LanguageService != null)
            {
                m_LanguageService.CultureChanged += m_LanguageService_CultureChanged;
            }
            m_SetupHelper = new SetupHelper(m_EvtaTroTraderService, m_LanguageService);
        }

        /// <summary>
        /// Forwards each culture change to the overridable UpdateOnCultureChange hook.
        /// </summary>
        private void m_LanguageService_CultureChanged(object sender, EventArgs e)
        {
            UpdateOnCultureChange();
        }
        #endregion

        #region Public

        #region Properties

        #region Symbols

        /// <summary>
        /// Gets a list of symbols.
        /// </summary>
        public SymbolData[] Symbols
        {
            get
            {
                // Null until SetupSymbols runs.
                return m_Symbols;
            }
        }

        /// <summary>
        /// Gets the currently selected symbol.
        /// </summary>
        public SymbolData SelectedSymbol
        {
            get
            {
                // Set by SetupSymbols to the first entry and replaced by OnSymbolSelected.
                return m_SelectedSymbol;
            }
        }

        #endregion

        protected ILanguageService LanguageService
        {
            get { return m_LanguageService; }
        }
        #region EvtaTroTraderService

        /// <summary>
        /// Gets the EvtaTro Trader Service.
        /// </summary>
        public IEvtaTroTraderService EvtaTroTraderService
        {
            get
            {
                return m_EvtaTroTraderService;
            }
        }

        #endregion

        protected SetupHelper SetupHelper
        {
            get { return m_SetupHelper; }
        }


        /// <summary>
        /// Empty here; subclasses override it to refresh culture-dependent data after the language
        /// service changes culture.
        /// </summary>
        protected virtual void UpdateOnCultureChange()
        {

        }
        #region ExecuteEnabled

        /// <summary>
        /// Gets/Sets whether or not the execute is enabled and visible to the user.
        /// </summary>
        public bool ExecuteEnabled
        {
            get
            {
                return m_ExecuteEnabled;
            }
            set
            {
                // The change notification is raised even when the value is the same.
                m_ExecuteEnabled = value;
                OnPropertyChanged(ExecuteEnabledProperty);
            }
        }

        #endregion

		#region WindowTitle

		/// <summary>
		/// Used as the caption of each message shown from ExecuteOrders and
		/// ShowMessageAfterOrdersPlaced.
		/// </summary>
		public string WindowTitle { get; protected set; }

		#endregion

        #endregion

        #region Events

        #region OnSymbolSelected

        /// <summary>
        /// Called by the control that has a selector of symbols when a symbol gets selected.
        /// </summary>
        /// <param name="symbol">The selected symbol.</param>
        public virtual void OnSymbolSelected(SymbolData symbol)
        {
            // No check is made; a null symbol makes the strike helpers return null, and
            // GetTenorEditMode needs a selected symbol.
            m_SelectedSymbol = symbol;
        }
        #endregion
        #region OnConfigurationEvent

        /// <summary>
        /// Called when a configuration event occurs.
        /// This requires the subscription of the BridgeTrader remoting client.
        /// </summary>
        protected virtual void OnConfigurationEvent()
        {
            
        }

        #endregion

        #region OnAccountUpdateEvent

        /// <summary>
        /// Called when an account update event occurs.
        /// This requires the subscription of the BridgeTrader remoting client.
        /// </summary>
        protected virtual void OnAccountUpdateEvent()
        {
            
        }

        #endregion
        #endregion

        #region ExecuteOrders

        /// <summary>
        /// Executes the orders.
        /// Gets the order placer and executes the orders it creates.
        /// </summary>
        public void ExecuteOrders()
        {
            // Exceptions from getting the placer or executing are logged and shown as a message
            // with the exception text; they do not reach the caller.
            try
            {
                IOrderPlacer orderPlacer = GetOrderPlacer();

                // The base GetOrderPlacer returns null, so a subclass that does not override it
                // gets the not-supported message.
                if (orderPlacer == null)
                {
                    InvokeShowMessage(LanguageService.GetString("tools.message.orderplacementnotsupported"), WindowTitle);
                    return;
                }

                ExecuteOrdersCore(orderPlacer);
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
                InvokeShowMessage(ex.Message, WindowTitle);
            }
        }
        #endregion

        /// <summary>
        /// Gets the maximum allowable order quantity.
        /// </summary>
        public decimal MaxOrderQuantity
        {
            get
            {
                // Read once and cached, so later changes on the service are not picked up.
                if (!m_MaxOrderQuantity.HasValue)
                {
                    // use a BT value that is (virtually) unlimited.
                    m_MaxOrderQuantity = 1000000000;
                    
                    // Without a service or BridgeTrader, the one-billion placeholder stays.
                    if(m_EvtaTroTraderService != null &&
                       m_EvtaTroTraderService.BridgeTrader != null)
                    {
                        m_MaxOrderQuantity = Convert.ToDecimal(m_EvtaTroTraderService.BridgeTrader.MaxOrderQuantity);
                    }
                }

                return m_MaxOrderQuantity.Value;
            }
        }

        #region CurrentUserID

        /// <summary>
        /// Gets the user identifier.
        /// </summary>
        public int CurrentUserID
        {
            get
            {
                int id = -1;
                // A missing or unparsable account id yields 0, not -1, because TryParse writes 0
                // to id when it fails.
                int.TryParse(m_EvtaTroTraderService.AccountsManager.GetDefaultAccountId, out id);
                return id;
            }
        }

        #endregion

        #region GetMaxStrike

        /// <summary>
        /// Uses the selected symbol and returns null when nothing is selected.
        /// </summary>
        protected StrikeRangeProperties GetStrikeProperties(string tenor, Types type, long quantity, double? selectedStrike)
        {
            if (SelectedSymbol != null)
            {
                return GetStrikeProperties(SelectedSymbol.Symbol, tenor, type, quantity, selectedStrike);
            }

            return null;
        }

		protected StrikeRangeProperties GetStrikeProperties(DateTime expiry, Types type, long quantity, double? selectedStrike)
		{
			if (SelectedSymbol != null)
			{
				return GetStrikeProperties(SelectedSymbol.Symbol, expiry, type, quantity, selectedStrike);
			}

			return null;
		}

		/// <summary>
		/// Each call builds a new StrikeCalculator for the symbol and tenor; the DateTime overload
		/// does the same with an expiry date.
		/// </summary>
		protected StrikeRangeProperties GetStrikeProperties(string symbol, string tenor, Types type, long quantity, double? selectedStrike)
        {
			return GetStrikePropertiesCore(new StrikeCalculator(m_EvtaTroTraderService, symbol, tenor),
	                                           type,
	                                           quantity,
	                                           selectedStrike);
		}

		protected StrikeRangeProperties GetStrikeProperties(string symbol, DateTime expiry, Types type, long quantity, double? selectedStrike)
		{
			return GetStrikePropertiesCore(new StrikeCalculator(m_EvtaTroTraderService, symbol, expiry),
										   type,
										   quantity,
										   selectedStrike);
		}
		
        #endregion

        #region GetTenorEditMode

        /// <summary>
        /// Gets the tenor edit mode based off of the quantity.
        /// </summary>
        /// <param name="Quantity">The quantity used to determine if custom expiry should be used.</param>
        protected LookUpDateEditMode GetTenorEditMode(long Quantity)
        {
            // Date entry is chosen when the calculator allows custom expiry for this user and
            // quantity, otherwise the lookup list; SelectedSymbol must be set.
            ExpiryCalculator ec = new ExpiryCalculator(m_EvtaTroTraderService, SelectedSymbol.Symbol);

            LookUpDateEditMode editMode;
            if (ec.IsCustomExpiryEnabled(CurrentUserID, Quantity))
            {
                editMode = LookUpDateEditMode.Date;
            }
            else
            {
                editMode = LookUpDateEditMode.Lookup;
            }

            return editMode;
        }

        #endregion

        #region INotifyPropertyChanged

        protected void OnPropertyChanged(string propertyName)
        {
            // ExecuteEnabled raises this with ExecuteEnabledProperty as the name.
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        #endregion

        protected void SetupSymbols()
        {
            SetupSymbols(null, null);
        }
        /// <summary>
        /// Fills m_Symbols and sets m_SelectedSymbol to the first entry in one step through the out
        /// parameter; either bracketing symbol may be null.
        /// </summary>
        protected void SetupSymbols(SymbolData firstSymbol, SymbolData lastSymbol)
        {
            m_Symbols = m_SetupHelper.SetupSymbols(firstSymbol, lastSymbol, out m_SelectedSymbol);
        }

        #region ShowMessage

        protected void InvokeShowMessage(string message, string title)
        {
            InvokeShowMessage(message, title, true);
        }

        protected void InvokeShowMessageWithoutLogging(string message, string title)
        {
            InvokeShowMessage(message, title, false);
        }

        private void InvokeShowMessage(string message, string title, bool logMessage)
        {
            // Logging is inside the subscriber check, so with no ShowMessage handler the message
            // is neither logged nor shown.
            if (ShowMessage != null)
            {
                if (logMessage)
                {
                    LoggingService.Instance.Log(message, true);
                }
                ShowMessage(this, new ShowMessageEventArgs(message, title));
            }
        }
        #endregion

        #region ShowWorking

        protected void ShowWorking()
        {
            if (ShowWorkingScreen != null)
            {
                ShowWorkingScreen(this, EventArgs.Empty);
            }
        }
        #endregion

        #region HideWorking

        protected void HideWorking()
        {
            if (HideWorkingScreen != null)
            {
                HideWorkingScreen(this, EventArgs.Empty);
            }
        }
        #endregion

        /// <summary>
        /// Gets an instance of IOrderPlacer to use to execute orders.
        /// </summary>
        /// <returns></returns>
        protected virtual IOrderPlacer GetOrderPlacer()
        {
            return null;
        }

        #region IDisposable

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// With disposing false the unsubscribing is skipped, but the object is still marked
        /// disposed, so a later Dispose(true) does nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!m_Disposed)
            {
                if (disposing)
                {
                    if (m_LanguageService != null)
                    {
                        m_LanguageService.CultureChanged -= m_LanguageService_CultureChanged;
                    }

                    if (m_RemotingClient != null)
                    {
                        m_RemotingClient.ConfigurationEvent -= OnConfigurationEvent;
                        m_RemotingClient.AccountUpdateEvent -= OnAccountUpdateEvent;
                    }
                }
            }

            m_Disposed = true;
        }

        #endregion

        #endregion

        #region Private

        #region ExecuteOrders

        /// <summary>
        /// Attempts to execute orders
        /// </summary>
        /// <param name="orderPlacer"></param>
        private void ExecuteOrdersCore(IOrderPlacer orderPlacer)
        {
            try
            {
                // Shown before orders are created so the busy screen covers the price reads; the
                // finally block hides it on every exit, including early returns and exceptions.
                ShowWorking();

                #region create orders

                Order[] orders = orderPlacer.CreateOrders();

                // No orders means nothing is sent and no message is shown.
                if (orders == null || orders.Length == 0)
                {
                    return;
                }

                #endregion
                #region set the current price

                foreach (Order order in orders)
                {
                    // Spot orders are priced from the company price for the symbol; all others are
                    // priced from the option quote for symbol, expiry, put or call, and strike.
                    if (order.IsSpotOrder)
                    {
                        ICompanyPrices prices = m_EvtaTroTraderService.GetCurrentPrice(order.Symbol);
                        if (prices != null)
                        {
                            try
                            {
                                // Buy takes the ask and sell takes the bid; any other BuySell
                                // value leaves RequestedPrice untouched.
                                switch (order.BuySell)
                                {
                                    case Data.BuySell.Buy:
                                        order.RequestedPrice = prices.Prices.get_PriceData(PriceValueTypes.Ask);
                                        break;
                                    case Data.BuySell.Sell:
                                        order.RequestedPrice = prices.Prices.get_PriceData(PriceValueTypes.Bid);
                                        break;
                                }

                            }
                            catch (Exception ex)
                            {
                                LoggingService.Instance.Log(ex);
                                Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, LanguageService.GetString("error.technical.difficulties") );
                                // After a failed price read, the batch is not sent and ExecuteOrders
                                // shows the error.
                                throw;
                            }                            
                        }
                        else
                        {
                            // The user is told the price is missing, and the batch is not
                            // sent.
                            string msg = LanguageService.GetString("error.price.unavailable.titlecase");

                            Models.Application.ApplicationModel.Logger.WriteToLog("[" + GetType().Name + "]" + msg + "(" + order.Symbol + ")", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Error);
                            Models.Application.ApplicationModel.AppMsgBox.ErrorMsg(msg + "(" + order.Symbol + ")");
                            // One missing price stops the whole batch, so orders already priced
                            // are not sent either.
                            return;
                        }
                    }

                    else
                    {
                        // Every type other than Types.PUT is quoted as a call.
                        fxbOptionType type = fxbOptionType.Call;
                        if (order.Type == Types.PUT)
                            type = fxbOptionType.Put;

                        IOptionQuote priceData = m_EvtaTroTraderService.GetOptionQuote(order.Symbol, order.Expiry, type, order.Strike);
                        if (priceData != null)
                        {
                            try
                            {
                                switch (order.BuySell)
                                {
                                    case Data.BuySell.Buy:
                                        order.RequestedPrice = priceData.PriceData(PriceValueTypes.Ask);
                                        break;
                                    case Data.BuySell.Sell:
                                        order.RequestedPrice = priceData.PriceData(PriceValueTypes.Bid);
                                        break;
                                }

                            }
                            catch (Exception ex)
                            {
                                LoggingService.Instance.Log(ex);
                                Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, LanguageService.GetString("error.technical.difficulties"));
                                throw;
                            }

                        }
                        else
                        {
                            string msg = LanguageService.GetString("error.strategy.not.available.sentencecase");

                            Models.Application.ApplicationModel.Logger.WriteToLog("[" + GetType().Name + "]" + msg + "(" + order.Symbol + ")", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Error);
                            // The message box shows only the text, while the log line also carries
                            // the symbol.
                            Models.Application.ApplicationModel.AppMsgBox.ErrorMsg(msg);
                            return;

                          
                        }
                    }

                                      
       
                }

                #endregion

                // The whole array is sent in one call, once every price above has been read.
                m_EvtaTroTraderService.ExecuteOrders(orders);
            }
            finally
            {
                HideWorking();
            }
        }

        #endregion

        #region ShowMessageAfterOrdersPlaced

        /// <summary>
        /// Show a message dialog based off of the success of the orders.
        /// </summary>
        /// <param name="result">The result of placing the orders.</param>
        private void ShowMessageAfterOrdersPlaced(OrderPlacementResult result)
        {
            if (result.Successful)
            {
                InvokeShowMessage(LanguageService.GetString("tools.message.ordersplacedsuccessfully"), WindowTitle);
            }
            else
            {
                string template = LanguageService.GetString("tools.message.someorderswerenotplaced");
                // The template receives the failed count as argument 0 and the total number of
                // orders as argument 1.
                InvokeShowMessage(string.Format(template, result.Failed.Count, result.NumberOfOrders), WindowTitle);
            }
        }

        #endregion

		#region GetStrikePropertiesCore

		private StrikeRangeProperties GetStrikePropertiesCore(StrikeCalculator calculator, Types type, long quantity, double? selectedStrike)
		{
			StrikeRangeProperties strikeProperties = null;
			if (calculator != null)
			{
				int userID = this.CurrentUserID;
				// A null selectedStrike is passed to NearestValidStrike as 0, and the strike it
				// returns, not the requested one, is what StrikeProperties receives.
				double selected = calculator.NearestValidStrike(CurrentUserID, selectedStrike.GetValueOrDefault(), quantity, type);
				strikeProperties = calculator.StrikeProperties(CurrentUserID, quantity, type, selected);
			}

			return strikeProperties;
		}

		#endregion

        #endregion
    }
}
