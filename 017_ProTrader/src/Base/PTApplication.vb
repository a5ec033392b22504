' Holds the application-wide trading session. It owns the bridge trader object and its calendar,
' logs a user in, copies company and user preferences from the bridge trader, sets up the prices
' remote and runs a background price thread. After Login, that thread subscribes each symbol in
' the company list and then loops about twice a second: it raises server-time ticks, drains queued
' subscribe and unsubscribe requests and replays manually queued symbols. Price callbacks enter
' through OnReceivedUpdate; the first real update with a price for a pending symbol removes it
' from the pending table, and when that table empties, expiries and configuration are loaded and
' progress reaches 100. Dispose stops the price thread, waiting roughly eleven seconds before
' aborting it, then releases the remote objects.
Imports FxBPricesInterfaces
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports ProTrader.config
Imports ProTrader.Forms
Imports System.IO
Imports Models
Imports Models.Application
Imports Models.Application.ApplicationModel
Imports FxBPrices
Imports EvtaTro.ProTrader.Model.Interfaces
Imports System.Threading

Namespace Base
    Public Class PTApplication
        Implements IDisposable

        ''' <summary>
        ''' Evaluated once, when the class is first used, from the DebuggableAttribute of the
        ''' executable at Application.ExecutablePath. It reflects how that executable was built, not
        ''' the build of whichever assembly holds this type.
        ''' </summary>
        Private Shared mRunningDebugBuild As Boolean = WeAreRunningInDebugBuild()

        ''' <summary>
        ''' m_strAppName is set in the constructor. The other three, like the session, host, limit
        ''' and margin fields below, keep their default values until Login copies them from the
        ''' bridge trader.
        ''' </summary>
        Private m_strAppName As String
        Private m_strAppURL As String
        Private m_strBaseCurrency As String
        Private m_intCompID As Integer

        Private m_dtCOD As Date 'the date that our prices begin

        Private m_strSessionID As String

        Private m_strPricesHost1 As String
        Private m_strPricesHost2 As String
        Private m_blnUseExchangeRate As Boolean
        Private m_blnDisableOpenSellOptions As Boolean
        Private m_lngQuantityLimit As Long

        'margin calculations (buy/sell transactions)
        Private m_dblMarginMaintenancePercent As Double
        Private m_dblMarginMinimumPercent As Double

        'used for crypto based transactions, when showing cash amounts, uses amount of characters to assume when
        Private m_CashRoundingLength As Integer

        ''' <summary>
        ''' UTC time at which the bulk subscription began; the gap from here to the confirmation of
        ''' the last pending symbol is sent through RecordTiming.
        ''' </summary>
        Private m_dateSubscribeStart As Date
        ''' <summary>
        ''' Assigned in Login from bridgeTrader.RemotingClient and set to Nothing by Dispose.
        ''' CurrentAccountList, SetApplicationConfigs and setDefaultThrottle all read it, so those
        ''' only work between Login and Dispose.
        ''' </summary>
        Private WithEvents m_BTRemotingClient As BridgeTraderInterfaces.IBTRemotingClient
        ''' <summary>
        ''' Pending subscriptions: symbol to the UTC time its Subscribe call was made.
        ''' ProcessSymbolsSubscriptions and GetCurrentPrice add entries and ReceivedUpdate_hlpr
        ''' removes them once a price is seen. Writes take the table's SyncRoot because updates can
        ''' arrive on threads other than the price thread.
        ''' </summary>
        Private m_hashSubscribeTimes As New Hashtable


        Private mStrings As PTStrings = Main.Strings

        ''' <summary>
        ''' Created in the constructor but not started. BeginPriceUpdate starts it, or replaces it
        ''' when it has stopped or aborted, because a finished Thread object cannot be started
        ''' again.
        ''' </summary>
        Private mPriceThread As Thread
        Private mPriceThreadMethod As ThreadStart
        ''' <summary>
        ''' Master run flag, True from construction. StopPriceUpdate clears it, and the price loop,
        ''' both queue drains and ReceivedUpdate_hlpr check it to wind down. SubscribeSymbol and
        ''' UnsubscribeSymbol ignore requests while it is False.
        ''' </summary>
        Private mProcessing As Boolean = True
        ''' <summary>
        ''' True only while PriceThreadMethod is inside its main loop, which it enters after the
        ''' initial subscription pass.
        ''' </summary>
        Private m_blnInPricingLoop As Boolean = False
        ''' <summary>
        ''' Starts True. The invalid-session, invalid-version and session-expired raisers clear it,
        ''' and Login sets it back only when no invalid version has been flagged.
        ''' </summary>
        Private m_isValidSession As Boolean = True
        Private m_invalidVersion As Boolean = False

        ''' <summary>
        ''' Company symbol list that Login builds as (symbol, long name) items. It drives the bulk
        ''' subscription, the expiry loading and the symbol count in the timing record.
        ''' </summary>
        Private m_arrSymCompany As New List(Of PTListItem(Of String))  'public property company

        ''' <summary>
        ''' Holds the first thread that delivered a price update to ReceivedUpdate_hlpr, so Dispose
        ''' can abort it when the price thread had to be aborted too.
        ''' </summary>
        Public mReceiveUpdateThread As Thread  'for debugging purposes only (killing the app)


        Public reportsInfo As PTReports
        ''' <summary>
        ''' Filled from the executing assembly's file version in the constructor, then compared with
        ''' the server's minimum in ValidMinimumRequiredVersion.
        ''' </summary>
        Public version As New PTApplication.PTVersion

        ''' <summary>
        ''' Queue of pending subscribe and unsubscribe requests. Screens add to it through
        ''' SubscribeSymbol and UnsubscribeSymbol, and it is drained in ProcessSymbolsSubscriptions,
        ''' which the price thread calls.
        ''' </summary>
        Private mSymbolReference As New PTSymbolReferences

        ''' <summary>
        ''' Symbols queued by AddSymbolToRaise, keyed by short name and holding the server time of
        ''' the request. The price loop swaps the table out and replays each entry once as a manual
        ''' update.
        ''' </summary>
        Private m_hashSymbolsToRaise As New Hashtable
        ''' <summary>
        ''' While True, ReceivedUpdate_hlpr still does the subscription bookkeeping but raises no
        ''' OnApplicationUpdatePrice. The loop also leaves queued manual symbols in place until
        ''' updates resume.
        ''' </summary>
        Private mPriceUpdateIsSuspended As Boolean = False       'allow pausing of price broadcasts
        Private mIsUnsubcribed As Boolean = True	'are we unsubcribed from all currencies

        Private mDebugSyncCount As Integer = 0
        Private mDebugSyncTrace As Boolean = False

        Public priceAlertMger As New PTPriceAlertManager(Me)

        ''' <summary>
        ''' Field initializers run before the constructor body, so both managers already exist when
        ''' CreateBridgeTraderObject wires transactionListing.DealCreated to the remoting client.
        ''' </summary>
        Public transactionListing As New PTTransactionListing(Me)

        ''' <summary>
        ''' GetMinRequiredVersion treats this exact string, returned by the server as a version, as
        ''' a session failure.
        ''' </summary>
        Public Const INVALID_SESSION_MSG As String = "invalid session"
        Private mLastServerTime As DateTime
        Public Const ASYNC_ORDER_PROCESSING As Boolean = True
        Private Const RESUBSCRIBE_TIMEOUT_IN_MSEC As Integer = 500
        Private Const MonitorLock_TIMEOUT As Integer = 500
        ''' <summary>
        ''' Name given to the price thread and to every replacement made in BeginPriceUpdate.
        ''' </summary>
        Private Const PRICE_THREAD_NAME As String = "ProTrader.Price"

        ''' <summary>
        ''' Application name with the part from its last case-insensitive "traderplus" onward cut
        ''' off; set once in the constructor.
        ''' </summary>
        Private mAppID As String

#Region " BridgeTrader "

        Private m_objBridgeTrader As BridgeTraderInterfaces.IBridgeTrader
        ''' <summary>
        ''' One calendar instance is built in CreateBridgeTraderObject and handed to the bridge
        ''' trader, so both use the same object. Dispose releases it after the bridge trader.
        ''' </summary>
        Private m_calendar As FxBPricesInterfaces.IFXCalendar 'calendar for application (an ugly but unavoidable hack)
        '----------------------------------------------------------------
        Private mCurrentCulture As System.Globalization.CultureInfo
        ''' <summary>
        ''' Strings of the form language-country, such as "en-US". Each Login rebuilds them from the
        ''' bridge trader's supported locales, and CultureIsSupported searches them.
        ''' </summary>
        Public supportedCultures As New ArrayList
        ''' <summary>
        ''' Name chosen in SetCulture; CountryCode reads its country part.
        ''' </summary>
        Private mCurrentSupportedCulture As String
        '----------------------------------------------------------------
        Private mMaxCommission As Double

        ''' <summary>
        ''' Set by ValidMinimumRequiredVersion when the running version is below the server's
        ''' minimum; nothing in this class clears it.
        ''' </summary>
        Private mNewVersionAvailable As Boolean

#End Region

        ''' <summary>
        ''' If true, snap the form to edges of PTGrid
        ''' </summary>
        ''' <remarks></remarks>
        Public blnSnapFormToGrid As Boolean = True

        Public ReadOnly Property Copyright() As String
            Get
                ' Reads the site name from the bridge trader, so it needs m_objBridgeTrader to
                ' exist. The year range ends with the current local year.
                Return "Copyright © 2004-" & Today.Year.ToString.Trim & " " & siteName()
            End Get
        End Property

        '1= show vol instead of %pip for premium +/-

        Private m_price_in_vol As Integer = 0

        ''' <summary>
        ''' A stored value of 1 or more means on; 0 and negative values read as off. The same holds
        ''' for the other integer flags that SetApplicationConfigs loads.
        ''' </summary>
        Public ReadOnly Property PriceInVol() As Boolean
            Get
                Return Me.IntToBoolean(m_price_in_vol)
            End Get
        End Property

        '1 = show transaction bank names

        Private m_show_bank_names As Integer = 0

        Public ReadOnly Property ShowBankNames() As Boolean
            Get
                Return IntToBoolean(m_show_bank_names)
            End Get
        End Property

        '1 = use multileg ticket

        Private m_use_multileg_ticket As Integer = 0

        Public ReadOnly Property UseMultiLegTicket() As Boolean
            Get
                Return IntToBoolean(m_use_multileg_ticket)
            End Get
        End Property

        '1 = enable depth button

        Private m_show_depth As Integer = 0

        Public ReadOnly Property ShowDepth() As Boolean
            Get
                Return Me.IntToBoolean(m_show_depth)
            End Get
        End Property

        '1 = enable option map square

        Private m_show_option_map As Integer = 0

        Public ReadOnly Property ShowOptionMap() As Boolean
            Get
                Return IntToBoolean(m_show_option_map)
            End Get
        End Property

        Private m_optionquant_url As String = String.Empty

        ''' <summary>
        ''' Turns on only from a non-empty OPTIONQUANT_URL branding value; no integer flag exists
        ''' for it.
        ''' </summary>
        Public ReadOnly Property ShowOptionQuant() As Boolean
            Get
                If Not String.IsNullOrEmpty(m_optionquant_url) Then
                    Return True
                End If
                Return False
            End Get
        End Property

        '1 enable client order ID
        Private m_show_client_order_id As Integer = 0

        Public ReadOnly Property ShowClientOrderID() As Boolean
            Get
                Return IntToBoolean(m_show_client_order_id)
            End Get
        End Property

        ''' <summary>
        ''' Visibility per tool type, filled for every enum value by SetApplicationConfigs.
        ''' </summary>
        Private m_show_tools As New Dictionary(Of PTFormFXTools.FXToolTypes, Boolean)

        ''' <summary>
        ''' Default property, so ptApplication(toolType) works. Until SetApplicationConfigs fills
        ''' the dictionary, a missing key gives True, so tools start out visible.
        ''' </summary>
        Default Public ReadOnly Property ShowTool(fxToolType As PTFormFXTools.FXToolTypes) As Boolean
            Get
                Dim result As Boolean
                If Not m_show_tools.TryGetValue(fxToolType, result) Then
                    Return True
                End If
                Return result
            End Get
        End Property


        ''' <summary>
        ''' Only strictly positive input maps to True: 1 and 5 give True, 0 and -1 give False.
        ''' </summary>
        Private Shared Function IntToBoolean(input As Integer) As Boolean
            Dim result As Boolean = False
            If input > 0 Then
                result = True
            End If
            Return result
        End Function

        Public ReadOnly Property ApplicationName() As String
            Get
                Return m_strAppName
            End Get
        End Property

        Public ReadOnly Property ApplicationURL() As String
            Get
                Return m_strAppURL
            End Get
        End Property

        ''' <summary>
        ''' Maps each symbol to its expiry display list, which SetSymbolExpiries rebuilds one symbol
        ''' at a time.
        ''' </summary>
        Private m_hashExpiries As New Dictionary(Of String, List(Of PTListItem(Of Application.ExpiryDisplay)))

        ''' <summary>
        ''' Gets the expiry list for a specified symbol
        ''' </summary>
        ''' <param name="Symbol"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ExpiryList(Symbol As String) As List(Of PTListItem(Of Application.ExpiryDisplay))
            Get
                Dim expList As List(Of PTListItem(Of Application.ExpiryDisplay)) = Nothing
                ' A symbol with no entry yields Nothing. A loaded symbol with no configured tenors
                ' yields an empty list instead.
                If Not m_hashExpiries.TryGetValue(Symbol, expList) Then
                    Return Nothing
                End If
                Return expList
            End Get
        End Property

        ''' <summary>
        ''' Returns the date that our pricing are considered to begin (29/08/2001 16:10)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property DatePricesBegan() As Date
            Get
                Return m_dtCOD
            End Get
        End Property

        Public ReadOnly Property CompanyID() As Integer
            Get
                Return m_intCompID
            End Get
        End Property


        ''' <summary>
        ''' ID of the user session the app is running off of
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property SessionID() As String
            Get
                Return m_strSessionID
            End Get
        End Property

        ''' <summary>
        ''' Company's 3 letter currency Code
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property BaseCurrency() As String
            Get
                Return m_strBaseCurrency
            End Get
        End Property

        Public ReadOnly Property CashRoundingLength() As Integer
            Get
                Return m_CashRoundingLength
            End Get
        End Property

        '1 = disable the open/sell button

        Public ReadOnly Property DisableOpenSellOptions() As Boolean
            Get
                Return m_blnDisableOpenSellOptions
            End Get
        End Property

        ''' <summary>
        ''' The max quantity limit for the company's option transactions
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property QuantityLimit() As Long
            Get
                Return m_lngQuantityLimit
            End Get
        End Property

        ''' <summary>
        ''' Minimum margin to maintain
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property MarginMaintenancePercent() As Double
            Get
                Return m_dblMarginMaintenancePercent
            End Get
        End Property

        ''' <summary>
        ''' The percent amount used to calculate the minimum margin amount (option premium buyer pays the minimum)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property MarginMinimumPercent() As Double
            Get
                Return m_dblMarginMinimumPercent
            End Get
        End Property

        ''' <summary>
        ''' returns whether or not prices are in US or not
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property UseExchangeRate() As Boolean
            Get
                Return m_blnUseExchangeRate
            End Get
        End Property

        ''' <summary>
        ''' Returns the live list, not a copy. Login clears and refills it in place, so references
        ''' held elsewhere see the new contents.
        ''' </summary>
        Public ReadOnly Property companySymbols() As List(Of PTListItem(Of String))
            Get
                Return m_arrSymCompany
            End Get
        End Property


        ''' <summary>
        ''' Mirrors mProcessing: True from construction until StopPriceUpdate, and again after
        ''' BeginPriceUpdate.
        ''' </summary>
        Public ReadOnly Property running() As Boolean
            Get
                Return mProcessing
            End Get
        End Property

        ''' <summary>
        ''' returns true if we are actively pricing
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property isInMainPricingLoop() As Boolean
            Get
                Return m_blnInPricingLoop
            End Get
        End Property

        Public ReadOnly Property downloadURL() As String
            Get
                ' Example: with ApplicationURL "S" and name "App" this gives
                ' "S/download/App-Setup.exe". Before Login the URL part is empty, because the site
                ' URL is only set there.
                Return Me.ApplicationURL & "/download/" & Me.ApplicationName & "-Setup.exe"
            End Get
        End Property

        Public Property priceUpdateIsSuspended() As Boolean
            Get
                Return mPriceUpdateIsSuspended
            End Get
            Set(ByVal value As Boolean)
                mPriceUpdateIsSuspended = value
            End Set
        End Property

        Public ReadOnly Property AppID() As String
            Get
                Return Me.mAppID
            End Get
        End Property

        Public Shared ReadOnly Property runningDebugBuild() As Boolean
            Get
                'setting this to false for PRODUCTION from TEST
                Return mRunningDebugBuild
            End Get
        End Property

        ''' <summary>
        ''' The first prices host name
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property PricesHost1() As String
            Get
                Return m_strPricesHost1
            End Get
        End Property
        ''' <summary>
        ''' The second prices host name
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property PricesHost2() As String
            Get
                Return m_strPricesHost2
            End Get
        End Property


        Public ReadOnly Property bridgeTrader() As BridgeTraderInterfaces.IBridgeTrader
            Get
                Return m_objBridgeTrader
            End Get
        End Property

        ''' <summary>
        ''' Reference to the remote bridge trader, provides singleton access to ServerNotifications for all PTP screens
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property BTRemotingClient() As BridgeTraderInterfaces.IBTRemotingClient
            Get
                Return m_BTRemotingClient
            End Get
        End Property

        Public ReadOnly Property NewVersionAvailable() As Boolean
            Get
                Return mNewVersionAvailable
            End Get
        End Property

        ''' <summary>
        ''' This and the premium chart, group and site accessors below forward to the bridge trader
        ''' on every call, with no caching in this class.
        ''' </summary>
        Public Function CanViewPremiumCharts() As Boolean
            Return bridgeTrader.CanViewPremiumCharts
        End Function

        Public Function PremiumChartsDownloadURL() As String
            Return bridgeTrader.PremiumChartsDownloadURL
        End Function

        Public Function PremiumChartsLogin() As String
            Return bridgeTrader.PremiumChartsLogin
        End Function

        Public Function PremiumChartsPassword() As String
            Return bridgeTrader.PremiumChartsPassword
        End Function

        Public Function CanGroupTrade() As Boolean
            Return bridgeTrader.CanGroupTrade
        End Function

        Public Function siteName() As String
            Return bridgeTrader.SiteName
        End Function

        Public Function GroupNumber() As Integer
            Return bridgeTrader.GroupNumber
        End Function


        ''' <summary>
        ''' Spot transactions use the spot increment. Every other transaction type, forwards
        ''' included, falls to the option increment. The lookup is made for the current user ID and
        ''' the symbol.
        ''' </summary>
        Public Function AskIncrement(Symbol As String, txnType As BridgeTraderInterfaces.BridgeTraderTxnTypes) As Double
            Dim ask As Double
            If txnType = BridgeTraderInterfaces.BridgeTraderTxnTypes.LPTxnTypeSpot Then
                ask = bridgeTrader.RemotingClient.Spreads.SpotAskIncrement(bridgeTrader.UserID, Symbol)
            Else
                ask = bridgeTrader.RemotingClient.Spreads.OptionAskIncrement(bridgeTrader.UserID, Symbol)
            End If
            Return ask
        End Function


        ''' <summary>
        ''' Same split as AskIncrement, reading the bid-side increment instead.
        ''' </summary>
        Public Function BidIncrement(Symbol As String, txnType As BridgeTraderInterfaces.BridgeTraderTxnTypes) As Double
            Dim bid As Double
            If txnType = BridgeTraderInterfaces.BridgeTraderTxnTypes.LPTxnTypeSpot Then
                bid = bridgeTrader.RemotingClient.Spreads.SpotBidIncrement(bridgeTrader.UserID, Symbol)
            Else
                bid = bridgeTrader.RemotingClient.Spreads.OptionBidIncrement(bridgeTrader.UserID, Symbol)
            End If
            Return bid
        End Function


        Public ReadOnly Property maxCommission() As Double
            Get
                Return mMaxCommission
            End Get
        End Property

        Public Property isValidSession() As Boolean
            Get
                Return m_isValidSession
            End Get
            Set(ByVal value As Boolean)
                m_isValidSession = value
            End Set
        End Property

        Public ReadOnly Property isInvalidVersion() As Boolean
            Get
                Return m_invalidVersion
            End Get
        End Property


        ''' <summary>
        ''' returns the new culture after the login has been completed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property CurrentPTPCulture() As System.Globalization.CultureInfo
            Get
                Return mCurrentCulture
            End Get
        End Property

        ''' <summary>
        ''' Returns the current account list from BTL by computing the IAccountInfoList object
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property CurrentAccountList() As Dictionary(Of Integer, BridgeTraderInterfaces.accountInfoStruct)
            Get
                Dim accountsOutput As Dictionary(Of Integer, BridgeTraderInterfaces.accountInfoStruct)
                ' TryCast means a client that does not implement IAccountInfoList, or no client at
                ' all before Login, yields an empty dictionary rather than an error.
                Dim accountInfoList = TryCast(m_BTRemotingClient, BridgeTraderInterfaces.IAccountInfoList)
                If accountInfoList IsNot Nothing Then
                    ' GetAccounts returns a non-generic dictionary. Each key goes through CInt and
                    ' each value is cast to accountInfoStruct, so a key CInt cannot convert makes
                    ' the property throw.
                    accountsOutput = accountInfoList.GetAccounts().Cast(Of DictionaryEntry)().ToDictionary(Function(kvp) CInt(kvp.Key), Function(kvp) CType(kvp.Value, BridgeTraderInterfaces.accountInfoStruct))
                Else
                    accountsOutput = New Dictionary(Of Integer, BridgeTraderInterfaces.accountInfoStruct)
                End If
                Return accountsOutput
            End Get
        End Property

        ''' <summary>
        ''' Raised from the price thread with a string key and a percentage. The start uses 5, each
        ''' subscribe 1, the emptied subscribe queue 98, and completion 99 then 100.
        ''' </summary>
        Public Event OnPriceInitializationProgress(ptStrCaption As String, progress As Integer)

        ''' <summary>
        ''' ByRef lets a handler swap the prices object. RaiseEvent passes a local variable, so a
        ''' swap only changes that local, not the price store.
        ''' </summary>
        Public Delegate Sub PriceUpdateDelegate(ByRef companyPrice As ICompanyPrices)
        Public Event OnApplicationUpdatePrice As PriceUpdateDelegate
        Public Event OnApplicationUpdateSettings As PriceUpdateDelegate
        Public Delegate Sub OnTrafficStartsEventHandler(traffic As PTInternet.PTTraffic)
        Public Event OnTrafficStarts As OnTrafficStartsEventHandler
        Public Delegate Sub OnTrafficEndsEventHandler(traffic As PTInternet.PTTraffic)
        Public Event OnTrafficEnds As OnTrafficEndsEventHandler
        Public Delegate Sub OnStatusChangedEventHandler(status As FxBStatusCodes)
        Public Event OnStatusChanged As OnStatusChangedEventHandler

        Public Delegate Sub OnInvalidVersionEventHandler()
        Public Event OnInvalidVersion As OnInvalidVersionEventHandler

        ''' <summary>
        ''' Fires when a valid session is no longer present during application operation
        ''' </summary>
        ''' <remarks></remarks>
        Public Delegate Sub OnInvalidSessionEventHandler()
        Public Event OnInvalidSession As OnInvalidSessionEventHandler

        ''' <summary>
        ''' Fires to report percent progress within a given step.
        ''' If no step is active, fires with progress=0.
        ''' </summary>
        ''' <remarks></remarks>
        Public Delegate Sub OnDisposeProgressEventHandler(progress As Integer)
        Public Event OnDisposeProgress As OnDisposeProgressEventHandler

        ''' <summary>
        ''' Fires when the time on the server has changed
        ''' </summary>
        ''' <param name="dateTime">sender server time</param>
        ''' <remarks></remarks>
        Public Delegate Sub OnServerTimeEventHandler(dateTime As DateTime)
        Public Event OnServerTime As OnServerTimeEventHandler

        ''' <summary>
        ''' Fires when the pricing session has expired
        ''' </summary>
        ''' <remarks></remarks>
        Public Delegate Sub OnSessionExpiredEventHandler()
        Public Event OnSessionExpired As OnSessionExpiredEventHandler

        ''' <summary>
        ''' Fires when a change occurs to any LP configuration
        ''' </summary>
        ''' <remarks></remarks>
        Public Delegate Sub OnLPConfigurationUpdateEventHandler()
        Public Event OnLPConfigurationUpdate As OnLPConfigurationUpdateEventHandler

        ''' <summary>
        ''' Fired when a configuration change occurs
        ''' </summary>
        ''' <remarks></remarks>
        Public Delegate Sub OnConfigurationUpdateEventHandler()
        Public Event OnConfigurationUpdate As OnConfigurationUpdateEventHandler

        ''' <summary>
        ''' Fired when the account select changes on any pricing screen
        ''' </summary>
        ''' <remarks></remarks>
        Public Delegate Sub OnAccountInfoUpdateEventHandler()
        Public Event OnAccountInfoUpdate As OnAccountInfoUpdateEventHandler

        Private Delegate Function DlgGroupNumber() As Integer
        Private Delegate Function dlgFunctionBoolReturn() As Boolean
        Private Delegate Function dlgFunctionStringReturn() As String

        Public Enum LoginResult As Integer
            Successful = 0
            BadPassword = 1
            BadUserID = 2
            TechnicalDifficulties = 3
            RequestRefused = 4
        End Enum

        ''' <summary>
        ''' Build order: version from the file version, application ID, bridge trader with its
        ''' calendar, a blocking WebView2 environment, then the unstarted price thread and report
        ''' info. No price subscription happens here; Login starts that.
        ''' </summary>
        Public Sub New(ApplicationName As String)
            ' The file version must have four dot-separated numbers, or Parse throws and
            ' construction fails.
            version.Parse(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion)
            m_dtCOD = New DateTime(2001, 8, 29, 16, 10, 0)

            m_strAppName = ApplicationName

            'so that app naming is not as dependent on server
            Dim ptIndex As Integer = m_strAppName.ToLower.LastIndexOf("traderplus")
            If ptIndex >= 0 Then
                mAppID = m_strAppName.Substring(0, ptIndex)
            Else
                mAppID = m_strAppName
            End If
            CreateBridgeTraderObject()

            ' Blocks on Task.Result until WebView2 creates its environment, with the per-user app
            ' data folder as the user data folder. A failed creation throws out of the
            ' constructor.
            Dim Task1 = CoreWebView2Environment.CreateAsync(Nothing, getAppDataPath, Nothing)
            WV2Environment = Task1.Result

            ' Only BeginPriceUpdate, called at the end of Login, starts this thread.
            mPriceThreadMethod = New System.Threading.ThreadStart(AddressOf PriceThreadMethod)
            mPriceThread = New System.Threading.Thread(mPriceThreadMethod)
            mPriceThread.Name = PRICE_THREAD_NAME

            reportsInfo = New PTReports(Me)

            ' Relays PTInternet's request start and end as traffic events. Dispose removes these
            ' handlers so PTInternet's events stop referencing this instance.
            AddHandler PTInternet.OnBeforeGetURL, AddressOf PTInternet_OnBeforeGetURL
            AddHandler PTInternet.OnAfterGetURL, AddressOf PTInternet_OnAfterGetURL
        End Sub

        ''' <summary>
        ''' Handler exceptions are swallowed, so a failing progress listener cannot stop Dispose
        ''' partway through.
        ''' </summary>
        Private Sub RaiseOnDisposeProgress(progress As Integer)
            Try
                RaiseEvent OnDisposeProgress(progress)
            Catch ex As Exception
                'handle error
            End Try
        End Sub

        ''' <summary>
        ''' Closes all open connections and releases resources
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Teardown order: stop the loop, detach from PTInternet, wait for the price thread,
            ' abort it and the update thread if still alive, then dispose alerts, remoting client,
            ' bridge trader, calendar and listing, and release session objects. Progress reads 0,
            ' then 25 only if the wait lasts, then 50, 70, 90, 95 and 100.
            Try
                ' Clearing the run flag first lets the loop exit by itself within about one
                ' half-second sleep.
                StopPriceUpdate()
                'set a flag to see if the price thread is already stopped
                Dim abortPrice As Boolean = True

                'update porgress
                RaiseOnDisposeProgress(0)

                RemoveHandler PTInternet.OnBeforeGetURL, AddressOf PTInternet_OnBeforeGetURL
                RemoveHandler PTInternet.OnAfterGetURL, AddressOf PTInternet_OnAfterGetURL

                If Not mPriceThread Is Nothing Then
                    Try
                        'wait the thread to exit for 10 seconds, if the thread is not stopped in 10 seconds then
                        'we will kill it
                        Dim count As Integer = 0

                        ' Trace: count rises after each one-second sleep, and the loop exits once
                        ' it passes 10. A stuck thread therefore gets eleven checks over roughly
                        ' eleven seconds, and progress 25 is reported on the check after five
                        ' seconds.
                        Do While (True)
                            ' Unstarted counts as finished, which covers a Dispose before Login
                            ' ever started the thread.
                            If mPriceThread.ThreadState = ThreadState.Stopped Or mPriceThread.ThreadState = ThreadState.Unstarted Or mPriceThread.ThreadState = ThreadState.Aborted Then
                                abortPrice = False
                                Exit Do
                            End If

                            'lets notfy user we still running
                            If count = 5 Then
                                RaiseOnDisposeProgress(25)
                            End If

                            'sleep for 1 second
                            Thread.Sleep(1000)

                            count = count + 1
                            If count > 10 Then
                                Exit Do
                            End If

                        Loop
                    Catch
                    End Try

                End If


                RaiseOnDisposeProgress(50)

                'interrupt the thread if required
                If abortPrice Then
                    Try
                        If Not mPriceThread Is Nothing Then
                            ' Abort raises ThreadAbortException inside the loop, which
                            ' PriceThreadMethod catches.
                            mPriceThread.Abort()
                        End If
                    Catch ex As Exception
                        'handle error
                    End Try

                    mPriceThread = Nothing
                    mPriceThreadMethod = Nothing


                    If Not mReceiveUpdateThread Is Nothing Then
                        ' Only a thread that is still alive is aborted; otherwise just the
                        ' reference is dropped.
                        If Not mReceiveUpdateThread.ThreadState = ThreadState.Stopped And Not mReceiveUpdateThread.ThreadState = ThreadState.Unstarted And Not mReceiveUpdateThread.ThreadState = ThreadState.Aborted Then
                            Try
                                mReceiveUpdateThread.Abort()
                            Catch ex As Exception
                                'handle error
                            End Try
                        End If
                        mReceiveUpdateThread = Nothing
                    End If
                End If

                RaiseOnDisposeProgress(70)

                priceAlertMger.Dispose()

                ' The remoting client is disposed before the bridge trader that supplied it, and
                ' the calendar goes after the bridge trader that was built on it.
                If Not m_BTRemotingClient Is Nothing Then
                    m_BTRemotingClient.Dispose()
                    m_BTRemotingClient = Nothing
                End If

                If Not m_objBridgeTrader Is Nothing Then
                    bridgeTrader.Dispose()
                    m_objBridgeTrader = Nothing
                End If

                If Not m_calendar Is Nothing Then
                    m_calendar.Dispose()
                    m_calendar = Nothing
                End If

                transactionListing.Dispose()

                ' By this point m_objBridgeTrader is Nothing, so this call mainly clears the
                ' company symbols and disposes the prices remote.
                ReleaseSessionObjects(True)

                RaiseOnDisposeProgress(90)

                RaiseOnDisposeProgress(95)

                RaiseOnDisposeProgress(100)

            Catch ex As Exception
                ' Any failure ends teardown at that step and only shows a debug message; the
                ' resources after it are left as they were.
                AppMsgBox.DebugMsg(ex, "")
            End Try
        End Sub

        Private Shared Function WeAreRunningInDebugBuild() As Boolean
            Return IsAssemblyDebugBuild(System.Windows.Forms.Application.ExecutablePath)
        End Function

        Private Shared Function IsAssemblyDebugBuild(filepath As String) As Boolean
            ' LoadFile loads the executable by its full path so its attributes can be read.
            Return IsAssemblyDebugBuild(System.Reflection.Assembly.LoadFile(Path.GetFullPath(filepath)))
        End Function

        ''' <summary>
        ''' An assembly with JIT tracking enabled counts as a debug build; one without a
        ''' DebuggableAttribute counts as release.
        ''' </summary>
        Private Shared Function IsAssemblyDebugBuild(assemb As System.Reflection.Assembly) As Boolean
            For Each attribute As Object In assemb.GetCustomAttributes(False)
                If TypeOf attribute Is System.Diagnostics.DebuggableAttribute Then
                    Return DirectCast(attribute, System.Diagnostics.DebuggableAttribute).IsJITTrackingEnabled
                End If
            Next
            Return False
        End Function


        Private Function getSourceAssembly() As System.Reflection.Assembly
            ' GetEntryAssembly returns Nothing when the process has no managed entry point, hence
            ' the fallback to the executing assembly.
            Dim vsa As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly
            If vsa Is Nothing Then
                vsa = System.Reflection.Assembly.GetExecutingAssembly
            End If

            Return vsa
        End Function


        ''' <summary>
        ''' Result is the roaming ApplicationData folder, then the entry assembly's file name
        ''' without extension, then a trailing separator, such as "&lt;AppData&gt;\MyApp\". The
        ''' calendar and the WebView2 environment both use it.
        ''' </summary>
        Friend Function getAppDataPath() As String
            Dim vsa As System.Reflection.Assembly = getSourceAssembly()

            Dim path As String = ""
            If Not vsa Is Nothing Then
                path = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                       System.IO.Path.DirectorySeparatorChar & _
                       System.IO.Path.GetFileNameWithoutExtension(vsa.CodeBase) & _
                       System.IO.Path.DirectorySeparatorChar
            End If

            Return path
        End Function


        ''' <summary>
        ''' Runs once per instance from the constructor. These handlers stay attached for the life
        ''' of this bridge trader object, across Login and Logout.
        ''' </summary>
        Private Sub CreateBridgeTraderObject()
            Logger.WriteToLog("Creating BTL", LoggerConstants.LogLevel.DEBUG_LEVEL)
            m_calendar = New FxBPrices.CFXCalendar(True, getAppDataPath)
            m_objBridgeTrader = New CBridgeTrader(m_calendar)
            m_objBridgeTrader.Timeout = 90000
            Models.Application.ApplicationModel.Logger.BridgeTrader = m_objBridgeTrader
            Models.Application.ApplicationModel.Logger.LinkLoggerWithBTL()

            Logger.WriteToLog("Subscribing to ServerEvent", LoggerConstants.LogLevel.DEBUG_LEVEL)
            AddHandler m_objBridgeTrader.RemotingClient.ServerEvent, AddressOf OnServerEvent

            Logger.WriteToLog("Subscribing to DealCreated", LoggerConstants.LogLevel.DEBUG_LEVEL)
            ' Deal notifications go straight to transactionListing rather than through a handler
            ' in this class.
            AddHandler m_objBridgeTrader.RemotingClient.DealCreated, AddressOf transactionListing.DealCreated

            Logger.WriteToLog("Subscribing to LPConfigurationEvent", LoggerConstants.LogLevel.DEBUG_LEVEL)
            AddHandler m_objBridgeTrader.RemotingClient.LPConfigurationEvent, AddressOf OnLPConfigurationEvent

            Logger.WriteToLog("Subscribing to ConfigurationEvent", LoggerConstants.LogLevel.DEBUG_LEVEL)
            AddHandler m_objBridgeTrader.RemotingClient.ConfigurationEvent, AddressOf OnConfigurationEvent

            Logger.WriteToLog("Subscribing to AccountUpdateEvent", LoggerConstants.LogLevel.DEBUG_LEVEL)
            AddHandler m_objBridgeTrader.RemotingClient.AccountUpdateEvent, AddressOf OnAccountsUpdateEvent
        End Sub

        ''' <summary>
        ''' The Record* methods do nothing before the bridge trader exists or after Dispose.
        ''' Otherwise they need the concrete CBridgeTrader, since DirectCast throws for any other
        ''' implementation. Only the exception's message is forwarded here.
        ''' </summary>
        Public Sub RecordException(ScreenName As String, ex As Exception, Fatal As Boolean)
            If m_objBridgeTrader IsNot Nothing Then
                DirectCast(m_objBridgeTrader, CBridgeTrader).RecordException(ScreenName, ex.Message, Fatal)
            End If
        End Sub

        Public Sub RecordTiming(ScreenName As String, Category As String, Variable As String, Label As String, Time_ms As Integer)
            If m_objBridgeTrader IsNot Nothing Then
                DirectCast(m_objBridgeTrader, CBridgeTrader).RecordTiming(ScreenName, Category, Variable, Label, Time_ms)
            End If
        End Sub

        Public Sub RecordTiming(ScreenName As String, Category As String, Variable As String, Label As String, dateStart As Date, dateEnd As Date)
            If m_objBridgeTrader IsNot Nothing Then
                DirectCast(m_objBridgeTrader, CBridgeTrader).RecordTiming(ScreenName, Category, Variable, Label, dateStart, dateEnd)
            End If
        End Sub

        Public Sub RecordScreenView(ScreenName As String, Width As Integer, Height As Integer)
            If m_objBridgeTrader IsNot Nothing Then
                DirectCast(m_objBridgeTrader, CBridgeTrader).RecordScreenView(ScreenName, Width, Height)
            End If
        End Sub

        Public Sub RecordEvent(ScreenName As String, Category As String, Action As String, Label As String, Value As Integer)
            If m_objBridgeTrader IsNot Nothing Then
                DirectCast(m_objBridgeTrader, CBridgeTrader).RecordEvent(ScreenName, Category, Action, Label, Value)
            End If
        End Sub

        Public Sub RecordFormFocus(frm As Form)
            ' The Static local keeps the last reported screen for this instance across calls, so
            ' focusing A, A, then B records two screen views.
            Static lastScreen As String = ""
            Dim screenName As String = ""
            ' A PTForm reports its ScreenName; any other form reports its type name.
            If TypeOf frm Is PTForm Then
                screenName = DirectCast(frm, PTForm).ScreenName
            Else
                screenName = frm.GetType.Name
            End If
            If lastScreen <> screenName Then
                lastScreen = screenName
                Me.RecordScreenView(screenName, frm.Width, frm.Height)
            End If
        End Sub

        ''' <summary>
        ''' Sequence: connect, company preferences, user preferences, pricing hosts, locales, prices
        ''' remote, throttle, deal flow, company symbol list, model symbols, then the price thread.
        ''' Only the preference block catches its own errors; a failure in a later step propagates
        ''' to the caller and the steps after it do not run.
        ''' </summary>
        Public Sub Login(userId As String, password As String)
            Main.UpdateLoginProgress("status.connecting", 0, "(" & userId & ")")

            Try
                m_BTRemotingClient = bridgeTrader.RemotingClient
            Catch ex As Exception
                m_BTRemotingClient = Nothing
                Logger.WriteToLog("Error configuring BTRemotingClient: " & ex.Message, LoggerConstants.LogLevel.DEBUG_LEVEL)
            End Try

            ' Without a remoting client the bridge trader login is skipped, yet the rest of the
            ' sequence still runs.
            If Not m_BTRemotingClient Is Nothing Then
                bridgeTrader.Login(Me.ApplicationName(), userId, password)
            End If
            'be sure to update Preferences BEFORE calling InitializeLocales()
            Try
                Main.UpdateLoginProgress("status.initializing", 9, "Preferences")
                ' ApplicationModel receives the bridge trader before the other steps, so model
                ' code used later can reach it.
                ApplicationModel.BridgeTraderInstance = bridgeTrader
                m_strBaseCurrency = bridgeTrader.BaseCurrency
                m_intCompID = bridgeTrader.CompanyID
                m_strSessionID = bridgeTrader.SessionID
                m_strAppURL = bridgeTrader.SiteURL()
                m_blnUseExchangeRate = bridgeTrader.UseExchangeRate
                m_blnDisableOpenSellOptions = bridgeTrader.DisableOpenSellOptions
                m_lngQuantityLimit = bridgeTrader.MaxOrderQuantity
                m_dblMarginMaintenancePercent = bridgeTrader.MarginPercentMaintenance
                m_dblMarginMinimumPercent = bridgeTrader.MarginPercentMinimum
                m_CashRoundingLength = bridgeTrader.CashRoundingLength()
                mMaxCommission = bridgeTrader.MaxCommission
            Catch ex As Exception
                AppMsgBox.DebugMsg(ex, "Error getting Preferences")
            End Try

            Main.UpdateLoginProgress("status.initializing", 9, "User Prefs")
            'grab preferences post login
            PTUser.currentUser.SetFrom(bridgeTrader, False)

            m_strPricesHost1 = ""
            m_strPricesHost2 = ""
            ' Zero servers leave both hosts empty, one server fills only the first host, and any
            ' server after the second is ignored.
            If bridgeTrader.PricingServers().Length > 0 Then
                m_strPricesHost1 = bridgeTrader.PricingServers()(0)
                If bridgeTrader.PricingServers().Length > 1 Then
                    m_strPricesHost2 = bridgeTrader.PricingServers()(1)
                End If
            End If

            Main.UpdateLoginProgress("status.initializing", 9, "Configure Locales")
            ' Cleared first so that a repeated Login does not duplicate entries.
            supportedCultures.Clear()
            For Each locale As BridgeTraderInterfaces.IBridgeTraderLocale In bridgeTrader.SupportedLocales()
                supportedCultures.Add(locale.Language & "-" & locale.Country)
            Next
            ' Needs SetCulture to have run unless IsDevLang is on, because LanguageCode reads
            ' mCurrentCulture.
            UpdateBTLocale()

            Main.UpdateLoginProgress("status.initializing", 9, "setting up prices 1")
            ' Must run before setDefaultThrottle, which does nothing while no prices remote
            ' exists.
            InitializePricesRemote()

            setDefaultThrottle()

            Main.UpdateLoginProgress("status.initializing", 9, "setting up deal flow")
            transactionListing.StartDealFlow()

            Main.UpdateLoginProgress("status.loadingproducts", 9, "")
            ' Cleared and refilled in place. The symbol collection is indexed from 1, so i runs
            ' from 1 to Count.
            m_arrSymCompany.Clear()
            Dim TmpSymCol As ISymbolCollection
            TmpSymCol = ApplicationModel.SymbolsCompany
            Dim TmpSym As ISymbol
            For i As Integer = 1 To TmpSymCol.Count
                TmpSym = TmpSymCol.Item(i)
                m_arrSymCompany.Add(New PTListItem(Of String)(TmpSym.Symbol, TmpSym.SymbolLongName))
            Next
            Try
                ApplicationModel.InitializeSymbols()
            Catch ex As Exception
                ' Wrapped so the caller sees "InitializeSymbols" as the message, with the original
                ' exception as InnerException.
                Throw New Exception("InitializeSymbols", ex)
            End Try

            ' Comes last because the price thread begins by subscribing every entry of
            ' m_arrSymCompany, which is built just above.
            BeginPriceUpdate()

            ' An invalid version flagged during or before this login keeps the session marked
            ' invalid.
            If Not isInvalidVersion Then
                isValidSession = True
            End If
        End Sub


        'Function to initialize live data from FxB Prices remoting object
        'Currently initializes Stalker Prices and Branded Prices
        Private Sub InitializePricesRemote()
            ' Detaching before disposing stops the old remote from calling into this instance.
            ' With no current remote, the first setup goes straight to creation.
            If FxbRemoteCurrent IsNot Nothing Then
                RemoveHandler FxbRemoteCurrent.ReceivedUpdate, AddressOf Me.OnReceivedUpdate
                RemoveHandler FxbRemoteCurrent.SettingsUpdate, AddressOf OnSettingsUpdate
                ApplicationModel.DisposePricesRemote()
            End If

            ApplicationModel.SetPricesRemote(bridgeTrader.ConfigureFxBRemote())

            AddHandler FxbRemoteCurrent.ReceivedUpdate, AddressOf Me.OnReceivedUpdate
            AddHandler FxbRemoteCurrent.SettingsUpdate, AddressOf OnSettingsUpdate
        End Sub

        Public Function CanViewTab(TabId As Integer) As Boolean
            Dim result As Boolean = False
            Try
                ' True only for a non-empty tab URL; an error counts as not viewable.
                result = Me.GetTabURL(TabId) <> ""
            Catch ex As Exception
                AppMsgBox.ErrorMsg(ex)
            End Try

            Return result
        End Function

        Private Delegate Function dlgGetTabURL(TabID As Integer) As String

        ''' <summary>
        ''' Appends the session as a query string: tab URL "T" with session "S" becomes
        ''' "T?sessID=S". An empty URL stays empty, and an error shows a message and returns empty.
        ''' </summary>
        Public Function GetTabURL(TabId As Integer) As String
            Dim strURL As String = ""

            Try
                strURL = bridgeTrader.TabURL(TabId)
                If strURL <> "" Then
                    strURL = strURL & "?sessID=" & bridgeTrader.SessionID
                End If
            Catch ex As Exception
                AppMsgBox.ErrorMsg(ex)
            End Try

            Return strURL
        End Function


        Public Sub Logout()
            ' Order: the deal flow stops, the alert manager is updated with Nothing, the bridge
            ' trader logs out and the user is reset. The price thread keeps running.
            Try
                transactionListing.StopDealFlow()
                priceAlertMger.Update(Nothing)
                bridgeTrader.Logout()
                PTUser.currentUser.Reset()
            Catch ex As Exception
                AppMsgBox.DebugMsg(ex, "")
            End Try
        End Sub

        ''' <summary>
        ''' Errors are swallowed. With releaseBridgeTrader False, only the company symbols and the
        ''' prices remote are released.
        ''' </summary>
        Private Sub ReleaseSessionObjects(releaseBridgeTrader As Boolean)
            Try
                If Not ApplicationModel.SymbolsCompany Is Nothing Then
                    ApplicationModel.ClearCompanySymbols()
                End If
                ApplicationModel.DisposePricesRemote()
                If Not m_objBridgeTrader Is Nothing And releaseBridgeTrader Then
                    m_objBridgeTrader.Dispose()
                    m_objBridgeTrader = Nothing
                End If
            Catch ex As Exception

            End Try
        End Sub

        Private Function GetTime() As String
            Return GetServerTime().ToLongTimeString & " " & GetServerTime().Millisecond.ToString
        End Function


        ''' <summary>
        ''' Gets the current prices for the symbol (Symbol is always ShortName)
        ''' </summary>
        ''' <param name="Symbol"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetCurrentPrice(Symbol As String) As ICompanyPrices
            ' Returns Nothing, with no subscription attempt, while the main form is closing, for a
            ' blank symbol, or for a symbol that SymbolsCompany does not contain.
            Try
                If Main.mainForm IsNot Nothing AndAlso Main.mainForm.IsClosing Then
                    Return Nothing
                End If
                If Symbol Is Nothing OrElse Symbol.Trim.Length = 0 Then
                    Logger.WriteToLog("GetCurrentPrice: missing symbol", LoggerConstants.LogLevel.DEBUG_LEVEL)
                    Return Nothing
                End If
                ' Trimmed so that padded and unpadded forms of a symbol reach the same prices
                ' entry.
                Symbol = Symbol.Trim
                If Not SymbolsCompany.Contains(Symbol) Then
                    Logger.WriteToLog($"GetCurrentPrice: skipping symbol '{Symbol}', not in available symbol list", LoggerConstants.LogLevel.DEBUG_LEVEL)
                    Return Nothing
                End If
                Dim cpRet As ICompanyPrices = FxbRemoteCurrent.CompanyPrices(Symbol)
                ' Only a symbol with no prices and no pending subscription is retried, so repeated
                ' calls while a subscription is in flight do not subscribe again.
                If cpRet Is Nothing And Not m_hashSubscribeTimes.ContainsKey(Symbol) Then
                    'not subbed yet...(re)subscribe
                    Symbol = SymbolShortName(Symbol)
                    ' The direct subscribe runs only when no company list entry has this short
                    ' name as its value or display. Company list symbols are subscribed by the
                    ' price thread instead.
                    If m_arrSymCompany.Where(Function(c) c.value = Symbol Or c.display = Symbol).Select(Function(c) New With {c.value, c.display}).Count = 0 Then
                        FxbRemoteCurrent.Subscribe(Symbol)
                        SyncLock m_hashSubscribeTimes.SyncRoot
                            ' Marks the symbol as pending, so ReceivedUpdate_hlpr confirms it on
                            ' its first real update.
                            m_hashSubscribeTimes(Symbol) = DateTime.UtcNow
                        End SyncLock
                        cpRet = FxbRemoteCurrent.CompanyPrices(Symbol)
                    End If
                End If
                ' The log line tells a subscription still in flight apart from one that never
                ' registered.
                If cpRet Is Nothing Then 'log error
                    If m_hashSubscribeTimes.ContainsKey(Symbol) Then
                        Logger.WriteToLog($"GetCurrentPrice({SymbolLongName(Symbol)}) is subscribing...", LoggerConstants.LogLevel.DEBUG_LEVEL)
                    Else
                        Logger.WriteToLog($"GetCurrentPrice({SymbolLongName(Symbol)}) empty, failed to subscribe?", LoggerConstants.LogLevel.DEBUG_LEVEL)
                    End If
                End If
                Return cpRet
            Catch ex As Exception
                AppMsgBox.DebugMsg(ex, $"GetCurrentPrice Error ({SymbolLongName(Symbol)})")
            End Try
            Return Nothing
        End Function

        Public Function GetCurrentPricesSettings(companyPrices As ICompanyPrices, tenor As String) As IPricesSettings
            ' Uses the bridge trader's server time as the request date, so it needs the bridge
            ' trader to exist.
            Return GetPricesSettings(companyPrices, tenor, m_objBridgeTrader.ServerDateTime)
        End Function

        Public Function GetPricesSettings(companyPrices As ICompanyPrices, tenor As String, requestDate As Date) As IPricesSettings
            Try
                ' A tenor that parses as a date selects settings by that expiry date. A code such
                ' as "1M" is resolved against requestDate. Only the first settings model is
                ' consulted.
                If IsDate(tenor) Then
                    Return companyPrices.SettingsModels(0).PricesSettings(CDate(tenor))
                End If
                Return companyPrices.SettingsModels(0).PricesSettings(tenor, requestDate)
            Catch ex As Exception
                AppMsgBox.LogErrorMsg($"GetPricesSettings({companyPrices.Prices.Symbol}, {tenor}, {requestDate})", ex)
            End Try
            Return Nothing
        End Function

        Public Function GetHistoricPrice(Symbol As String, dateRequested As Date) As ICompanyPrices

            Try
                Return ApplicationModel.FxbRemoteCurrent.GetHistoryPrices(Symbol, dateRequested)
            Catch ex As Exception
                AppMsgBox.DebugMsg(ex, "GetHistoricPrice error (" & Symbol & ", " & dateRequested.ToShortDateString & ")")
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Runs on the price thread: it subscribes the company list, reports 99 percent, then loops
        ''' every 500 ms until mProcessing is cleared. Each pass raises OnServerTime once a second
        ''' has passed and drains the queues once more than a second has passed. It also fetches
        ''' reports while none are loaded and replays manual symbols unless updates are suspended.
        ''' </summary>
        Private Sub PriceThreadMethod()
            Try
                Dim updateTime As Date
                Dim resubscribeTime As Date


                RaiseEvent OnPriceInitializationProgress("status.initializing", 5)

                mIsUnsubcribed = False

                mSymbolReference.Reset()


                If mProcessing Then
                    SubscribeAllTheSymbols()
                End If

                ' If the server time cannot be read, GetServerTime returns one fixed fallback
                ' date. Both marks and later readings then match, so no tick or drain happens
                ' until real times arrive.
                updateTime = GetServerTime()
                resubscribeTime = GetServerTime()


                'some dangling from initialization, let ensure user is continute to go
                If Not mIsUnsubcribed Then
                    RaiseEvent OnPriceInitializationProgress("status.subscribed", 99)
                Else
                    RaiseEvent OnPriceInitializationProgress("", 99)
                End If


                'Do loop incase this thread is non pooled thread
                m_blnInPricingLoop = True

                Do While mProcessing
                    Try
                        ' Example: a mark of 10:00:00 and a reading of 10:00:01 give a difference
                        ' of 1, which raises the tick; the drain below needs a difference of 2.
                        If DateDiff(DateInterval.Second, updateTime, GetServerTime()) >= 1 And mProcessing Then  'timer tick interval in seconds
                            'signal a time update
                            RaiseEvent OnServerTime(GetServerTime())

                            'record the new time
                            updateTime = GetServerTime()
                        End If

                        ' Strictly greater than one, so queued requests are drained about every
                        ' two seconds. SubscribeSymbol calls therefore take effect after a short
                        ' delay.
                        If DateDiff(DateInterval.Second, resubscribeTime, GetServerTime()) > 1 And mProcessing Then
                            ProcessSymbolsSubscriptions()

                            'update time of first subscription for timeout assessment
                            resubscribeTime = GetServerTime()
                        End If

                        ' Checked again after each possibly slow step, so a stop request is
                        ' honoured before the next step begins.
                        If mProcessing = False Then
                            Logger.WriteToLog("Stop processing", LoggerConstants.LogLevel.DEBUG_LEVEL)
                            Exit Do
                        End If

                        ' Fetching is retried on every pass until at least one report category
                        ' exists.
                        If reportsInfo.categories.Count = 0 Then
                            reportsInfo.FetchReports()
                        End If


                        If mProcessing = False Then
                            Logger.WriteToLog("Stop processing", LoggerConstants.LogLevel.DEBUG_LEVEL)
                            Exit Do
                        End If

                        If Not priceUpdateIsSuspended AndAlso m_hashSymbolsToRaise.Count > 0 Then
                            RaiseManualPriceEvents()
                        End If

                        ' The half-second sleep sets the pace of the loop; ticks and drains depend
                        ' on elapsed server time, not on the number of passes.
                        Thread.Sleep(500)
                    Catch oie As ThreadInterruptedException
                        'this exception is intended
                    Catch oae As ThreadAbortException
                        'this exception is intended

                    Catch ex As Exception
                        ' Other errors are reported, and the loop carries on with the next pass.
                        AppMsgBox.DebugMsg(ex, "")
                    End Try
                Loop

                ' Skipped when the thread is aborted, because ThreadAbortException is raised again
                ' at the end of each catch block.
                m_blnInPricingLoop = False

            Catch oie As ThreadInterruptedException
                'this exception is intended
            Catch oae As ThreadAbortException
                'this exception is intended

            Catch ex As Exception
                AppMsgBox.DebugMsg(ex, "")
            End Try
        End Sub

        Private Delegate Sub dlgRaiseManualPriceEvents()
        ''' <summary>
        ''' Takes a snapshot and clears the table under the lock, then replays outside it.
        ''' AddSymbolToRaise callers are not blocked by price handlers, and symbols added during the
        ''' replay wait for the next pass.
        ''' </summary>
        Private Sub RaiseManualPriceEvents()
            Dim symbolsToRaise As Hashtable

            SyncLock m_hashSymbolsToRaise.SyncRoot
                symbolsToRaise = CType(m_hashSymbolsToRaise.Clone, Hashtable)

                'start a new hashtable instance for the next event
                m_hashSymbolsToRaise.Clear()
            End SyncLock

            Dim item As DictionaryEntry

            Dim iter As IDictionaryEnumerator = symbolsToRaise.GetEnumerator
            Do While (iter.MoveNext())
                item = CType(iter.Current, DictionaryEntry)
                Dim shortName As String = CStr(item.Key)
                Dim dateSet As Date = CDate(item.Value)

                Logger.WriteToLog("Manually raising '" & shortName & "' for init purposes", LoggerConstants.LogLevel.DEBUG_LEVEL)
                ' IsManual True skips the pending-subscription bookkeeping and only raises the
                ' current price again.
                ReceivedUpdate_hlpr(CStr(item.Key), True)

            Loop

        End Sub

        ''' <summary>
        ''' Drains the whole subscribe queue, then the unsubscribe queue. Traffic start and end
        ''' events wrap the work only when either queue had entries at the start. Both drains stop
        ''' early when mProcessing turns False, leaving the rest queued.
        ''' </summary>
        Private Sub ProcessSymbolsSubscriptions()
            Dim symbol As String
            Dim blnHasTraffic As Boolean = (mSymbolReference.symbolsToSubscribed > 0 Or mSymbolReference.symbolsToUnSubscribed > 0)
            If blnHasTraffic Then
                RaiseOnTrafficStarts(PTInternet.PTTraffic.uploadingDownloading)
            End If

            GetServerTime()
            Do While (mSymbolReference.symbolsToSubscribed > 0 And mProcessing)
                'get index entry to subscribe
                symbol = mSymbolReference.PopSymbolToSubscribe

                'add reference here
                If symbol <> "" Then
                    Dim startTime As DateTime, delta_ms As Double
                    RaiseEvent OnPriceInitializationProgress("status.subscribing", 1)
                    Try
                        startTime = GetServerTime()
                        ' The time recorded right after Subscribe marks the symbol pending until
                        ' ReceivedUpdate_hlpr sees its first price.
                        ApplicationModel.FxbRemoteCurrent.Subscribe(symbol)
                        SyncLock m_hashSubscribeTimes.SyncRoot
                            m_hashSubscribeTimes(symbol) = DateTime.UtcNow
                        End SyncLock
                        ' A tick is 100 ns, so dividing by 10000 gives milliseconds: 25,000,000
                        ' ticks become 2500 ms.
                        delta_ms = (GetServerTime.Ticks - startTime.Ticks) / 10000.0
                    Catch ex As Exception
                        AppMsgBox.LogErrorMsg("Subscribe (" & symbol & ")", ex)
                        ' A failed subscribe still reports a progress step of 1 with the
                        ' subscribed status.
                        RaiseEvent OnPriceInitializationProgress("status.subscribed", 1)
                    End Try


                End If

                ' 98 marks that the subscribe queue is empty; 99 and 100 come later from the
                ' pricing loop and ReceivedUpdate_hlpr.
                If mSymbolReference.symbolsToSubscribed = 0 Then
                    RaiseEvent OnPriceInitializationProgress("status.subscribed", 98)
                End If

            Loop

            Do While (mSymbolReference.symbolsToUnSubscribed > 0 And mProcessing)
                symbol = mSymbolReference.PopSymbolToUnSubscribe

                'add reference here
                If symbol <> "" Then
                    Logger.WriteToLog("Unsubscribing(" & CompanyID & symbol & ")", LoggerConstants.LogLevel.INFORMATION)
                    Try
                        ' Unsubscribing does not touch m_hashSubscribeTimes, so a symbol
                        ' unsubscribed before its first price still counts as pending.
                        ApplicationModel.FxbRemoteCurrent.Unsubscribe(symbol)
                    Catch ex As Exception
                        AppMsgBox.LogErrorMsg("Unsubscribe (" & symbol & ")", ex)
                    End Try
                End If
            Loop
            If blnHasTraffic Then
                RaiseOnTrafficEnds(PTInternet.PTTraffic.uploadingDownloading)
            End If
        End Sub

        Public Sub ThrottleRemove(symbol As String)
            Logger.WriteToLog("Remove throttle for " & symbol, LoggerConstants.LogLevel.DEBUG_LEVEL)
            ' Sets the symbol's throttle to 0 ms; ThrottleResetToDefault undoes it by copying
            ' ThrottleDefault_ms back. Both need the current remote to be a CPricesRemote.
            DirectCast(FxbRemoteCurrent, CPricesRemote).ThrottleSymbolUpdates_ms(symbol) = 0
        End Sub

        Public Sub ThrottleResetToDefault(Symbol As String)
            Logger.WriteToLog("Reset throttle for " & Symbol, LoggerConstants.LogLevel.DEBUG_LEVEL)
            DirectCast(FxbRemoteCurrent, CPricesRemote).ThrottleSymbolUpdates_ms(Symbol) = DirectCast(FxbRemoteCurrent, CPricesRemote).ThrottleDefault_ms
        End Sub

        ''' <summary>
        ''' Reads per-user settings from the configuration service and caches them in the fields
        ''' behind the Show* properties. It runs when the last pending subscription is confirmed and
        ''' on every ConfigurationEvent, so a server change reaches the properties without a new
        ''' login. It needs m_BTRemotingClient to be a BTRemotingClient.
        ''' </summary>
        Public Sub SetApplicationConfigs()
            Dim sett As BridgeTraderInterfaces.IConfiguration = CType(m_BTRemotingClient, BTRemotingClient).Configuration()
            Dim userID As Integer = CInt(bridgeTrader.UserID)
            m_use_multileg_ticket = sett.GetConfigurationInt(userID, Nothing, "PRODUCT_SETTINGS", "USE_MULTILEG_TICKET", 0)
            m_price_in_vol = sett.GetConfigurationInt(userID, Nothing, "PRODUCT_SETTINGS", "PRICE_IN_VOL", 0)
            m_show_bank_names = sett.GetConfigurationInt(userID, Nothing, "PRODUCT_SETTINGS", "SHOW_BANK_NAMES", 0)
            ' SHOW_DEPTH defaults to 1, so depth shows unless it is configured off; the other
            ' flags here default to off.
            m_show_depth = sett.GetConfigurationInt(userID, Nothing, "PRODUCT_SETTINGS", "SHOW_DEPTH", 1)
            m_show_option_map = sett.GetConfigurationInt(userID, Nothing, "BRANDING", "SHOW_OPTION_MAP", 0)
            ' An empty result leaves ShowOptionQuant False.
            m_optionquant_url = sett.GetConfigurationString(userID, String.Empty, "BRANDING", "OPTIONQUANT_URL", String.Empty)
            m_show_client_order_id = sett.GetConfigurationInt(userID, Nothing, "BRANDING", "SHOW_CLIENT_ORDER_ID", 0)
            Logger.WriteToLog("Setting up user", LoggerConstants.LogLevel.DEBUG_LEVEL)
            PTUser.currentUser.SetFrom(bridgeTrader, True)

            'toggle visibility of tools
            For Each FXToolType As PTFormFXTools.FXToolTypes In [Enum].GetValues(GetType(PTFormFXTools.FXToolTypes))
                Dim showTool As Boolean = False
                ' The integer is converted straight to Boolean, so any nonzero value, negative
                ' included, shows the tool, unlike IntToBoolean.
                If sett.GetConfigurationInt(userID, Nothing, "BRANDING", "PTP_SHOW_TOOL_" & CInt(FXToolType), 1) Then
                    showTool = True
                End If

                m_show_tools(FXToolType) = showTool
            Next

            Logger.WriteToLog("Configuring reports", LoggerConstants.LogLevel.DEBUG_LEVEL)
            If reportsInfo.categories.Count = 0 Then
                reportsInfo.FetchReports()
            End If
        End Sub

        ''' <summary>
        ''' Handler for the prices remote's ReceivedUpdate. It takes the same path as manual
        ''' replays, but with IsManual False so that pending subscriptions can be confirmed.
        ''' </summary>
        Public Sub OnReceivedUpdate(Symbol As String)
            ReceivedUpdate_hlpr(Symbol, False)
        End Sub

        Private Sub OnSettingsUpdate(Symbol As String)
            ' Settings changes are passed on only for symbols the remote currently holds prices
            ' for.
            Dim cp As ICompanyPrices = FxbRemoteCurrent.CompanyPrices(Symbol)
            If cp IsNot Nothing Then
                RaiseEvent OnApplicationUpdateSettings(cp)
            End If
        End Sub

        'this is the callback function that our pricing objects call when they need to send
        'us a price update.
        Public Sub ReceivedUpdate_hlpr(Symbol As String, IsManual As Boolean)
            Dim utcNow As Date = DateTime.UtcNow
            ' Only the first callback thread is remembered; later callbacks on other threads do
            ' not replace it.
            If mReceiveUpdateThread Is Nothing Then
                mReceiveUpdateThread = Thread.CurrentThread
            End If
            If mProcessing Then
                Try

                    'PV Bug 1916: set thread priority, set only if less important (at idle or below normal)
                    If CInt(Thread.CurrentThread.Priority) > CInt(ThreadPriority.BelowNormal) Then
                        Thread.CurrentThread.Priority = ThreadPriority.BelowNormal
                    End If

                    If mProcessing = False Then
                        Exit Sub
                    End If

                    ' The traffic start and end events wrap the whole update, including any expiry
                    ' and configuration loading set off by the last confirmed symbol.
                    RaiseOnTrafficStarts(PTInternet.PTTraffic.downloading)

                    'lets check just in case we missed the subscription
                    If m_hashSubscribeTimes.ContainsKey(Symbol) AndAlso Not IsManual Then
                        Dim subscribeTime As Date = CType(m_hashSubscribeTimes(Symbol), Date)
                        Dim removedLast As Boolean = False

                        'if the current price is already available then this is second attempt
                        Try
                            ' Expiries for this symbol are loaded as soon as it is confirmed; the
                            ' SetExpiries call at completion loads them all again.
                            SetSymbolExpiries(Symbol)
                            If Main.ptApplication.GetCurrentPrice(Symbol) IsNot Nothing Then
                                'ticket has auto subscribe, just remove the flag and mark expires for this symbol
                                ' Removed and counted under the lock, so of updates on several threads only
                                ' the one that takes out the last pending symbol sees the table empty.
                                SyncLock m_hashSubscribeTimes.SyncRoot
                                    removedLast = m_hashSubscribeTimes.ContainsKey(Symbol)
                                    m_hashSubscribeTimes.Remove(Symbol)
                                    removedLast = removedLast AndAlso m_hashSubscribeTimes.Count = 0
                                End SyncLock
                            Else
                                Logger.WriteToLog("ERROR null Subscription for '" & Symbol, LoggerConstants.LogLevel.DEBUG_LEVEL)
                            End If
                        Catch ex As Exception
                            Logger.WriteToLog($"ERROR in Subscription for '{Symbol}': {ex.Message}", LoggerConstants.LogLevel.DEBUG_LEVEL)
                        End Try

                        ' Only the callback that emptied the table finishes initialization: it
                        ' records timing from m_dateSubscribeStart, loads all expiries, then loads
                        ' configuration, with progress 99 before and 100 after.
                        If removedLast Then
                            Try
                                ' The label carries the symbol count, such as "symbol-count-40".
                                RecordTiming("Main", "Subscribe", "Pricing", "symbol-count-" & m_arrSymCompany.Count, m_dateSubscribeStart, DateTime.UtcNow)
                                SetExpiries()
                                Logger.WriteToLog("100% Loaded", LoggerConstants.LogLevel.DEBUG_LEVEL)
                            Catch ex As Exception
                                Logger.WriteToLog("FAILED Setting Expiries", LoggerConstants.LogLevel.DEBUG_LEVEL)
                            End Try

                            RaiseEvent OnPriceInitializationProgress("status.subscribed", 99)
                            SetApplicationConfigs()
                            RaiseEvent OnPriceInitializationProgress("status.subscribed", 100)
                        End If

                    End If

                    ' Price events are raised on the callback thread, so handlers that touch
                    ' WinForms controls must marshal to the UI thread.
                    If Not priceUpdateIsSuspended Then
                        Dim cp As ICompanyPrices = FxbRemoteCurrent.CompanyPrices(Symbol)
                        If cp IsNot Nothing Then
                            RaiseEvent OnApplicationUpdatePrice(cp)
                        End If
                    End If

                    'PV Bug 1916: only need to change priority when updates stop
                    'see Custom_PriceTmrManager.mPriceUpdateTimer_Tick()
                    RaiseOnTrafficEnds(PTInternet.PTTraffic.downloading)

                Catch ex As Exception
                    AppMsgBox.DebugMsg(ex, "ReceivedUpdate")
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Number of symbols subscribed but not yet confirmed. It drops to 0 once every pending
        ''' symbol has had its first priced update.
        ''' </summary>
        Public ReadOnly Property PendingSubscribeCount() As Integer
            Get
                Return m_hashSubscribeTimes.Count
            End Get
        End Property

        ''' <summary>
        ''' Precondition: the price thread must not be running, because Thread.Start throws
        ''' ThreadStateException on a live thread. An unstarted thread is started as it is, while a
        ''' stopped or aborted one is replaced; only replacements get BelowNormal priority.
        ''' </summary>
        Public Sub BeginPriceUpdate()
            mProcessing = True
            If mPriceThread.ThreadState = ThreadState.Aborted Or mPriceThread.ThreadState = ThreadState.Stopped Then
                'recreate the object structure
                mPriceThread = Nothing

                'recreate new thread and start processing
                mPriceThread = New System.Threading.Thread(AddressOf PriceThreadMethod)
                mPriceThread.Name = PRICE_THREAD_NAME
                'PV Bug 1916: set thread priority, below normal
                'N.B.: Directly manipulate price update thread priority is a very bad idea 
                'N.B. The callee Custom_PriceTmrManager.mPriceUpdateTimer_Tick() assumes that this priority is always "Normal."
                'N.B.: Callee (calls here) needs to protect priority adjustment code, if this needs to be changed
                mPriceThread.Priority = ThreadPriority.BelowNormal
            End If
            mPriceThread.Start()
        End Sub

        Public Sub StopPriceUpdate()
            ' Only clears the flag. The price thread notices within one pass and exits, and
            ' ReceivedUpdate_hlpr ignores further callbacks.
            mProcessing = False
        End Sub

        Public Sub RaiseOnInvalidSession()
            ' The flag is cleared before the event is raised, so handlers that check
            ' isValidSession already see False.
            isValidSession = False
            RaiseEvent OnInvalidSession()
        End Sub

        Public Sub RaiseOnInvalidVersion()
            ' Also marks the version invalid, which stops any later Login from setting the session
            ' valid again.
            m_invalidVersion = True
            isValidSession = False
            Logger.WriteToLog("Raising OnInvalidVersion", LoggerConstants.LogLevel.DEBUG_LEVEL)
            RaiseEvent OnInvalidVersion()
        End Sub

        Public Sub RaiseOnTrafficStarts(traffic As PTInternet.PTTraffic)
            RaiseEvent OnTrafficStarts(traffic)
        End Sub

        Public Sub RaiseOnTrafficEnds(traffic As PTInternet.PTTraffic)
            RaiseEvent OnTrafficEnds(traffic)
        End Sub

        Public Sub RaiseOnSessionExpired()
            isValidSession = False
            'IMPORTANT!!!!!!!!!!!!!!!!!!!!
            'Do NOT just raise the event below without calling the method above. Bug 1609
            'This ProTrader OnSessionExpired event is raised through 2 paths in addition to server appearing to be down after
            'logging in. Both paths should have been processed by BridgeTrader calling RaiseOnInvalidSession() before raising
            'the event. If they were not processed by RaiseOnInvalidSession() then there may be some logic circumventing
            'invalidating the ProTrader session that may need to be accomplished via RaiseOnInvalidSession().
            Logger.WriteToLog("Responding to ServerEvent, raising OnSessionExpired", LoggerConstants.LogLevel.DEBUG_LEVEL)
            RaiseEvent OnSessionExpired()
        End Sub

        Public Function ValidMinimumRequiredVersion() As Boolean
            Dim validVersion As Boolean = False
            Dim appVersion As New PTApplication.PTVersion

            Dim minRequiredVersion As String = GetMinRequiredVersion()
            If minRequiredVersion Is Nothing Then
                minRequiredVersion = String.Empty
            End If

            Try
                appVersion.Parse(minRequiredVersion)

                'check appVersion vs version
                validVersion = (version.CompareTo(appVersion) >= 0)

                'version someone a nice message 
                If Not validVersion Then
                    mNewVersionAvailable = True
                End If
            Catch ex As Exception
                'do nothing
                Logger.WriteToLog("PTApplication.ValidMinimumRequiredVersion Value: " & minRequiredVersion & " Exception: " & ex.Message, LoggerConstants.LogLevel.DEBUG_LEVEL)

                validVersion = True
            End Try

            Return validVersion
        End Function

        ''' <summary>
        ''' Every failure path returns an empty string, which ValidMinimumRequiredVersion treats as
        ''' no requirement. An invalid session is detected three ways: one specific COM error code,
        ''' an exception whose message is "InvalidSession", or the server returning
        ''' INVALID_SESSION_MSG as the version.
        ''' </summary>
        Private Function GetMinRequiredVersion() As String
            Dim version As [String] = ""
            Try
                Logger.WriteToLog("Getting version information", LoggerConstants.LogLevel.DEBUG_LEVEL)
                version = bridgeTrader.MinimumAppVersion(BridgeTraderInterfaces.BridgeTraderAppVersionType.lpTxnVersNative)
                Logger.WriteToLog("Minimum version: " & version, LoggerConstants.LogLevel.DEBUG_LEVEL)
            Catch e0 As System.Runtime.InteropServices.COMException
                Select Case e0.ErrorCode
                    Case -2147211501 'Session gives an error
                        Logger.WriteToLog("Invalid session", LoggerConstants.LogLevel.DEBUG_LEVEL)
                        RaiseOnInvalidSession()
                End Select
                version = ""
            Catch ex As Exception
                If ex.Message = "InvalidSession" Then
                    Logger.WriteToLog("Invalid session", LoggerConstants.LogLevel.DEBUG_LEVEL)
                    RaiseOnInvalidSession()
                End If
                version = ""
            Finally
                ' The Finally block also runs after either catch, but there version is already
                ' empty, so only a successful call that returned the marker reaches this branch.
                If version = INVALID_SESSION_MSG Then
                    RaiseOnInvalidSession()
                    version = ""
                End If
            End Try
            Return version
        End Function

        ''' <summary>
        ''' Gets the server time
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetServerTime() As Date
            ' Caches the last good reading in mLastServerTime. On failure the cache is left alone
            ' and a fixed old date is returned, which callers comparing times see as no time
            ' passing.
            Try
                mLastServerTime = FxbRemoteCurrent.ServerTime
                Return mLastServerTime
            Catch ex As Exception
                'handle errors
                Return New Date(1900, 1, 1)
            End Try
        End Function

        'Function adds Stalker symbol to subscription list
        Public Sub SubscribeSymbol(shortName As String)
            ' Only queues the request; the price thread makes the server call on its next drain,
            ' usually within about two seconds. Ignored while processing is stopped.
            If mProcessing Then
                mSymbolReference.AddReference(shortName)
            End If
        End Sub

        'Function removes Stalker symbol from subscription list
        Public Sub UnsubscribeSymbol(shortName As String)
            ' Queued like SubscribeSymbol; the unsubscribe runs on the next drain, after any
            ' pending subscribes.
            If mProcessing Then
                mSymbolReference.RemoveReference(shortName)
            End If
        End Sub

        'Function returns exchange rate between specified Currencies
        Public Function GetExchangeRate(symbol As String, baseCurrency As String,
                                        requestedDate As Date, historical As Boolean) As Double

            ' With exchange rates disabled every rate is 1. With them enabled, a missing rate
            ' gives 0, so callers that multiply by it get 0 rather than an error.
            If Not UseExchangeRate Then
                Return 1
            End If

            Dim prices As IPrices = ApplicationModel.FxbRemoteCurrent.GetExchangeRate(symbol, baseCurrency, requestedDate)
            If prices Is Nothing Then
                Return 0
            End If

            ' The bid side of the rate is used.
            Return prices.PriceData(PriceValueTypes.ltPriceValueBid)
        End Function

        Public Function GetPipValue(symbol As String, baseCurrency As String, requestedDate As Date, historical As Boolean) As Double
            Dim crossRate As Double
            If m_blnUseExchangeRate Then
                crossRate = GetExchangeRate(symbol, baseCurrency, requestedDate, historical)
            Else
                crossRate = 1
            End If

            Dim lr As Double
            If historical Then
                ' Historical requests take the contract size from history prices for that date;
                ' others take it from current prices.
                lr = ContractSize(symbol, requestedDate)
            Else
                lr = ContractSize(symbol, Nothing)
            End If
            ' The exponent drops an odd decimal place: 5 decimals give 10^-4, 3 give 10^-2, and 4
            ' stay 10^-4. Example: contract size 100000, rate 1 and 5 decimals give 100000 × 1 ×
            ' 0.0001 = 10.
            Return lr * crossRate * Math.Pow(10, -(GetSymbolDecimalPlaces(symbol) - (GetSymbolDecimalPlaces(symbol) Mod 2)))
        End Function

        Public Function ContractSize(symbol As String, requestedDate As DateTime?) As Double
            Dim sett As ICompanySettings

            ' Nothing selects current prices and a date selects history prices. Either way the lot
            ' ratio of the first settings model is returned, and a symbol without prices throws.
            If requestedDate Is Nothing Then
                sett = ApplicationModel.FxbRemoteCurrent.CompanyPrices(symbol).SettingsModels(0)
            Else
                sett = ApplicationModel.FxbRemoteCurrent.GetHistoryPrices(symbol, CDate(requestedDate)).SettingsModels(0)
            End If

            Return sett.GetSAMData(SAMDataValues.ltPrefSAMLotRatio)
        End Function

        Private Sub PTInternet_OnBeforeGetURL()
            RaiseOnTrafficStarts(PTInternet.PTTraffic.uploadingDownloading)
        End Sub

        Private Sub PTInternet_OnAfterGetURL()
            RaiseOnTrafficEnds(PTInternet.PTTraffic.uploadingDownloading)

        End Sub

        Private Sub Debug_CheckPriceObjects()
            If m_arrSymCompany.Count Then
                For Each sym As PTListItem(Of String) In m_arrSymCompany
                    Dim prices As ICompanyPrices = ApplicationModel.FxbRemoteCurrent.CompanyPrices(sym.value)
                Next
            End If
        End Sub

        Private Sub SubscribeAllTheSymbols()
            ' Stamps the start time used for the completion timing, queues every company symbol,
            ' then drains at once rather than waiting for the loop's next pass.
            m_dateSubscribeStart = DateTime.UtcNow
            Logger.WriteToLog("Subscribing to all prices", LoggerConstants.LogLevel.DEBUG_LEVEL)

            'add all the Stalker symbols to reference list
            For Each sym As PTListItem(Of String) In m_arrSymCompany
                mSymbolReference.AddReference(sym.value)
            Next

            ProcessSymbolsSubscriptions()
        End Sub

        Private Sub UnSubscribeAllTheSymbols()
            For Each sym As PTListItem(Of String) In m_arrSymCompany
                mSymbolReference.RemoveReference(sym.value)
            Next

            ProcessSymbolsSubscriptions()
        End Sub

        Private Sub UpdateCurrentCulture()
            'update thread culture
            If Not mCurrentCulture Is Nothing Then
                Logger.WriteToLog("Updating culture (" & mCurrentCulture.ToString & ")", LoggerConstants.LogLevel.DEBUG_LEVEL)
                ' DefaultThreadCurrentUICulture applies to threads that have not set their own UI
                ' culture, including threads started later. Reports are fetched again only once a
                ' user ID exists.
                System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = mCurrentCulture
                UpdateBTLocale()
                If Not String.IsNullOrEmpty(Me.bridgeTrader.UserID) Then
                    reportsInfo.FetchReports()
                End If
            End If
        End Sub

        Friend ReadOnly Property LanguageCode() As String
            Get
                If Main.Strings.IsDevLang Then
                    Return "zz"
                End If

                ' Outside IsDevLang this needs SetCulture to have run first; a "de-DE" culture,
                ' for example, gives "de".
                Return mCurrentCulture.TwoLetterISOLanguageName.ToLower
            End Get
        End Property

        Friend ReadOnly Property CountryCode() As String
            Get
                If Main.Strings.IsDevLang Then
                    Return "ZZ"
                End If

                ' Takes the two characters after "ll-", so "en-US" gives "US" and a bare language
                ' code such as "en" gives "".
                Return Mid(mCurrentSupportedCulture, 4, 2)
            End Get
        End Property

        Private Delegate Sub dlgUpdateBTLocale()
        Private Sub UpdateBTLocale()
            bridgeTrader.SetLocale(Me.LanguageCode(), Me.CountryCode())
        End Sub

        Public Sub SetCulture(ByRef culture As System.Globalization.CultureInfo, supportedCultureName As String)
            ' The ByRef culture is stored, not written back. It is applied to new threads and to
            ' the bridge trader locale at once.
            mCurrentCulture = culture
            mCurrentSupportedCulture = supportedCultureName
            UpdateCurrentCulture()
        End Sub

        Public Function CultureIsSupported(languageCountry As String) As Boolean
            Dim TmpSupportedCultures As ArrayList = supportedCultures

            ' Exact, case-sensitive match, so "en-US" matches but "en-us" and "en" do not.
            For Each Lang As String In TmpSupportedCultures
                If Lang = languageCountry Then
                    Return True
                End If
            Next

            Return False
        End Function


        ''' <summary>
        ''' Created once in the constructor and shared by each WebView2 control passed to
        ''' InitializeWebView2.
        ''' </summary>
        Public ReadOnly WV2Environment As CoreWebView2Environment

        ''' <summary>
        ''' Call only after the control's CoreWebView2 exists. It sets session, language and country
        ''' cookies for the host taken from ApplicationURL, so pages in the control get the app's
        ''' session and locale. All three cookies are HttpOnly and Secure.
        ''' </summary>
        Friend Sub InitializeWebView2(wb As WebView2)
            Dim cookie As CoreWebView2Cookie

            wb.CoreWebView2.Settings.IsStatusBarEnabled = False

            cookie = wb.CoreWebView2.CookieManager.CreateCookie("SessionID", Main.ptApplication.bridgeTrader.SessionID, Main.ptApplication.ApplicationURL.Replace("https://", ""), "/")
            cookie.IsHttpOnly = True
            cookie.IsSecure = True
            wb.CoreWebView2.CookieManager.AddOrUpdateCookie(cookie)

            cookie = wb.CoreWebView2.CookieManager.CreateCookie("language", Main.ptApplication.LanguageCode, Main.ptApplication.ApplicationURL.Replace("https://", ""), "/")
            cookie.IsHttpOnly = True
            cookie.IsSecure = True
            wb.CoreWebView2.CookieManager.AddOrUpdateCookie(cookie)

            cookie = wb.CoreWebView2.CookieManager.CreateCookie("country", Main.ptApplication.CountryCode, Main.ptApplication.ApplicationURL.Replace("https://", ""), "/")
            cookie.IsHttpOnly = True
            cookie.IsSecure = True
            wb.CoreWebView2.CookieManager.AddOrUpdateCookie(cookie)
        End Sub

        Public Sub AddSymbolToRaise(SymbolShortName As String)
            ' Blank names are ignored. A name already queued only has its time updated, so it is
            ' replayed once per batch.
            If Len(SymbolShortName) > 0 Then
                SyncLock m_hashSymbolsToRaise.SyncRoot
                    m_hashSymbolsToRaise(SymbolShortName) = GetServerTime()
                End SyncLock
            End If
        End Sub


        Public Function GetTradingCurrency(accountNumber As String) As String
            Dim tradingCurrency As String = String.Empty
            ' An empty account number and any lookup failure both give an empty string; failures
            ' are only logged.
            If String.IsNullOrEmpty(accountNumber) Then
                Return tradingCurrency
            Else
                Try
                    tradingCurrency = bridgeTrader.Accounts.GetAccount(accountNumber).BalanceInfo(accountNumber).BaseCurrency
                Catch ex As Exception
                    Logger.WriteToLog(ex.ToString, LoggerConstants.LogLevel.DEBUG_LEVEL)
                End Try
                Return tradingCurrency
            End If
        End Function


        ''' <summary>
        ''' Fires when a new event occurs from the server
        ''' </summary>
        ''' <param name="eventType"></param>
        ''' <remarks></remarks>
        Private Sub OnServerEvent(eventType As BridgeTraderInterfaces.BridgeTraderServerEvents)
            ' Only session expiry is handled; other server event types are ignored.
            Select Case eventType
                Case BridgeTraderInterfaces.BridgeTraderServerEvents.lpSessionExpired
                    'raise the event
                    RaiseOnSessionExpired()
            End Select
        End Sub


        ''' <summary>
        ''' Signals that an LP configuration update has occurred
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub OnLPConfigurationEvent()
            Logger.WriteToLog("Responding to LPConfigurationEvent, raising OnLPConfigurationUpdate", LoggerConstants.LogLevel.DEBUG_LEVEL)
            RaiseEvent OnLPConfigurationUpdate()
        End Sub


        ''' <summary>
        ''' Builds one display entry per configured tenor, with day counts measured from the
        ''' remote's server time for the symbol's two currencies. Tenors ending in "F" show days to
        ''' expiry when they expire this month or next, and the month abbreviation otherwise; other
        ''' tenors show their code.
        ''' </summary>
        Public Function GetSymbolExpiries(ByRef compPrices As ICompanyPrices) As List(Of PTListItem(Of Application.ExpiryDisplay))
            If compPrices Is Nothing Then Return Nothing
            Dim tmpList As ICompanySettings = compPrices.ConfiguredTenors()
            Dim newList As New List(Of PTListItem(Of Application.ExpiryDisplay))
            For Each time As IPricesSettings In tmpList
                Dim expiry As New Models.Application.ExpiryDisplay
                expiry.tenor = time.Tenor()
                expiry.expiryDate = time.ExpirationDate()
                expiry.expiryDateString = Utilities.Conversion.DateTimeToStr(expiry.expiryDate, Main.Strings.GetValue("other.format.option.sheet.date.pattern"))
                expiry.detailString = Utilities.Conversion.DateTimeToStr(time.ExpirationDate, Main.Strings.GetValue("other.format.option.date.time.pattern.short"))
                With compPrices.Symbol()
                    expiry.FractionalDTE = FxbRemoteCurrent.Calendar.CalendarDaysFractional(FxbRemoteCurrent.ServerTime, expiry.expiryDate, .CCY1, .CCY2)
                    expiry.CalDTE = CDbl(FxbRemoteCurrent.Calendar.CalendarDaysCount(FxbRemoteCurrent.ServerTime, expiry.expiryDate, .CCY1, .CCY2))
                End With
                expiry.shortTitle = Utilities.Conversion.DateTimeToStr(expiry.expiryDate, Main.Strings.GetValue("other.format.option.sheet.date.pattern"))
                If Microsoft.VisualBasic.Right(expiry.tenor, 1) = "F" Then
                    ' Only month numbers are compared, not years. Example: with the server in
                    ' March, an "F" tenor expiring in April shows its day count, and one expiring
                    ' in July shows the MMM month name.
                    If FxbRemoteCurrent.ServerTime.Month = expiry.expiryDate.Month Or FxbRemoteCurrent.ServerTime.AddMonths(1).Month = expiry.expiryDate.Month Then
                        expiry.unselectedDisplay = CStr(expiry.CalDTE) & " " & Main.Strings.GetValue("lbl.dte")
                    Else
                        expiry.unselectedDisplay = Utilities.Conversion.DateTimeToStr(expiry.expiryDate, "MMM")
                    End If
                    expiry.selectedDisplay = CStr(expiry.CalDTE) & " " & Main.Strings.GetValue("lbl.dte")
                Else
                    expiry.unselectedDisplay = expiry.tenor
                    expiry.selectedDisplay = expiry.tenor
                End If

                ' The selected text ends up as the tenor or day count, then the date in brackets,
                ' the expiry time as HH:mm and the GMT suffix, such as "1M (date) 16:00 GMT".
                expiry.selectedDisplay &= " (" & Utilities.Conversion.DateTimeToStr(expiry.expiryDate, Main.Strings.GetValue("other.format.option.sheet.date.pattern"))
                expiry.selectedDisplay &= ") " & Utilities.Conversion.DateTimeToStr(expiry.expiryDate, "HH:mm")
                expiry.selectedDisplay &= " " & Main.Strings.GetValue("other.format.time.sufix.gmt").Trim 'pv bug 1531 add "GMT" to match Load view (DatGrid)
                ' Localised tenor description, falling back to the tenor code itself.
                expiry.descriptionTitle = Main.Strings.GetValueWithDefault(time.Tenor, time.Tenor)

                newList.Add(New PTListItem(Of Application.ExpiryDisplay)(expiry, Utilities.Conversion.DateTimeToStr(time.ExpirationDate, Main.Strings.GetValue("other.format.option.sheet.date.pattern"))))
            Next
            Return newList
        End Function

        Private Sub SetSymbolExpiries(symbol As String)
            ' When no price is available, any list already stored for the symbol is left in place.
            Dim compPrices As ICompanyPrices = Main.ptApplication.GetCurrentPrice(symbol)
            If compPrices Is Nothing Then
                Logger.WriteToLog("ERROR Could not get price when loading Expiries for " & symbol, LoggerConstants.LogLevel.DEBUG_LEVEL)
                Return
            End If
            m_hashExpiries(symbol) = GetSymbolExpiries(compPrices)
        End Sub

        Public Sub SetExpiries()
            ' Reloads expiries for every company symbol. It runs when the last subscription is
            ' confirmed and on configuration events.
            For Each sym As PTListItem(Of String) In Me.m_arrSymCompany
                SetSymbolExpiries(sym.value)
            Next
        End Sub

        ''' <summary>
        ''' Signals that an account update has occurred
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub OnAccountsUpdateEvent()
            Logger.WriteToLog("Responding to AccountUpdateEvent, building office listing", LoggerConstants.LogLevel.DEBUG_LEVEL)
            ' The office listing is rebuilt before the event, so handlers read the updated
            ' accounts.
            reportsInfo.buildOfficeListing()

            Logger.WriteToLog("Raising OnAccountInfoUpdate", LoggerConstants.LogLevel.DEBUG_LEVEL)
            RaiseEvent OnAccountInfoUpdate()
        End Sub

        Private Sub OnConfigurationEvent()
            ' Order: configuration flags, then expiries when a prices remote exists, then a
            ' version check that may raise OnInvalidVersion, and last OnConfigurationUpdate for
            ' listeners.
            Logger.WriteToLog("Responding to ConfigurationEvent, updating global price/expiry settings", LoggerConstants.LogLevel.DEBUG_LEVEL)
            SetApplicationConfigs()
            If ApplicationModel.FxbRemoteCurrent IsNot Nothing Then
                SetExpiries()
            End If
            If ValidMinimumRequiredVersion() = False Then
                RaiseOnInvalidVersion()
            End If

            Logger.WriteToLog("Raising OnConfigurationUpdate", LoggerConstants.LogLevel.DEBUG_LEVEL)
            RaiseEvent OnConfigurationUpdate()
        End Sub


        Private Sub setDefaultThrottle()
            ' Reads PTP_THROTTLE_UPDATES_MS for the current user, default 0, and writes it to the
            ' prices remote only when it differs. Does nothing while no prices remote exists.
            If FxbRemoteCurrent IsNot Nothing Then
                Dim msSetting As Integer
                msSetting = CType(Me.m_BTRemotingClient, BTRemotingClient).Configuration().GetConfigurationInt(CInt(bridgeTrader.UserID), Nothing, "PRODUCT_SETTINGS", "PTP_THROTTLE_UPDATES_MS", 0)
                If DirectCast(FxbRemoteCurrent, CPricesRemote).ThrottleDefault_ms <> msSetting Then
                    DirectCast(FxbRemoteCurrent, CPricesRemote).ThrottleDefault_ms = msSetting
                    Logger.WriteToLog("Default throttle set to " & DirectCast(FxbRemoteCurrent, CPricesRemote).ThrottleDefault_ms & " ms", LoggerConstants.LogLevel.DEBUG_LEVEL)
                End If
            End If
        End Sub


        Public Function getLPTxnTypeString(txnType As Integer) As String
            Dim txtString As String = ""

            ' 0, 1 and 2 map to the spot, option and forward label keys; any other value gives an
            ' empty key.
            If txnType = 0 Then
                txtString = "lbl.spot"
            ElseIf txnType = 1 Then
                txtString = "lbl.option"
            ElseIf txnType = 2 Then
                txtString = "lbl.forward"
            End If

            Return txtString
        End Function


        Public Function GetDefaultLotSize() As Integer
            Return Main.Config.GetAccountInfo(PTUser.currentUser).tradingDefaults.orderSize
        End Function

        Public Function GetLotSizeList(showEditList As Boolean) As List(Of PTListItem(Of Long))
            Dim accountInfo As PTConfiguration.PTAccountWorkspaces = Main.Config.GetAccountInfo(PTUser.currentUser)
            Dim lotSizeList As New List(Of PTListItem(Of Long))

            ' Uses the account's saved presets when any exist, otherwise every value of the
            ' factory preset enum; all of these are right-aligned.
            If accountInfo.tradingDefaults.lotsSizePresets.Count > 0 Then
                For Each lotSize As UInt32 In accountInfo.tradingDefaults.lotsSizePresets
                    Dim ptItem = CType(New PTListItem(Of Long)(lotSize, lotSize.ToString), PTListItem(Of Long))
                    ptItem.WPFTextAlignment = Windows.TextAlignment.Right
                    lotSizeList.Add(ptItem)
                Next
            Else
                For Each lotSize As PTLotSizeEditDialog.LotSizeFactoryPresets In [Enum].GetValues(GetType(PTLotSizeEditDialog.LotSizeFactoryPresets))
                    Dim ptItem = CType(New PTListItem(Of Long)(CType(lotSize, ULong), CType(lotSize, UInt32).ToString), PTListItem(Of Long))
                    ptItem.WPFTextAlignment = Windows.TextAlignment.Right
                    lotSizeList.Add(ptItem)
                Next
            End If

            ' The edit entry is appended last, left-aligned, with the value -9999 so callers can
            ' tell it apart from a real size.
            If showEditList Then
                Dim editItem = CType(New PTListItem(Of Long)(-9999, Main.Strings.GetValue("lbl.lot.edit.items.titlecase")), PTListItem(Of Long))
                editItem.WPFTextAlignment = Windows.TextAlignment.Left
                lotSizeList.Add(editItem)
            End If
            Return lotSizeList
        End Function

        Public Function GetFxBTraderService() As EvtaTro.Tools.Common.Services.EvtaTroTrader.IEvtaTroTraderService
            ' Builds a new service on every call from the current bridge trader, prices remote and
            ' model singletons; nothing is cached.
            Return New EvtaTro.Tools.Common.Services.EvtaTroTrader.EvtaTroTraderService(m_objBridgeTrader, FxbRemoteCurrent, SymbolsCompany, Logger, OrderBuilderInstance, AccountsManagerInstance, FinancialDataFormatsInstance)
        End Function

        Public Function GetSymbolId(ByRef companyPrice As ICompanyPrices, product As String) As String
            Dim prices As IPrices = GetPrices(companyPrice, product)

            If prices IsNot Nothing Then
                Return prices.Symbol
            Else
                Return String.Empty
            End If
        End Function


        Public Function GetSymbolName(ByRef companyPrice As ICompanyPrices, product As String) As String
            Dim prices As IPrices = GetPrices(companyPrice, product)

            If prices IsNot Nothing Then
                Return prices.SymbolLongName
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' ByRef: when the caller's variable holds Nothing, the fetched prices are written back
        ''' into it. Returns Nothing when there is no price or no Prices object.
        ''' </summary>
        Private Function GetPrices(ByRef companyPrice As ICompanyPrices, product As String) As IPrices

            If companyPrice Is Nothing Then
                companyPrice = GetCurrentPrice(product)
            End If
            If companyPrice IsNot Nothing AndAlso companyPrice.Prices IsNot Nothing Then
                Return companyPrice.Prices
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the current ContractSize data after an optional account specific customization
        ''' </summary>
        ''' <param name="accountNumber"></param>
        ''' <param name="product"></param>
        ''' <returns></returns>
        ''' <remarks>bug 7057</remarks>
        Public Function GetContractSize(accountNumber As String, product As String) As Long
            If String.IsNullOrEmpty(product) Then
                Return -1
            End If

            ' Both calls look up current prices for the product. The symbol ID keys the prices
            ' below, and the long name keys the configuration.
            Dim symbol As String = GetSymbolId(Nothing, product)
            Dim name As String = GetSymbolName(Nothing, product)

            ' A product with no price yet has an empty symbol and no known size: -1, as for an empty product.
            If String.IsNullOrEmpty(symbol) Then
                Return -1
            End If
            Dim companySettings As ICompanySettings = FxbRemoteCurrent.CompanyPrices(symbol).Settings
            Dim defaultSize = companySettings.GetSAMData(SAMDataValues.ltPrefSAMLotRatio)

            Dim userID As Integer = -1
            ' A numeric account number serves as the configuration user ID, so "12345" gives
            ' 12345; otherwise the logged-in user's ID is used.
            If IsNumeric(accountNumber) Then
                userID = CInt(accountNumber)
            Else
                userID = CInt(m_objBridgeTrader.UserID)
            End If

            ' The product's lot ratio is the default, so without a CONTRACT_SIZE entry the
            ' standard size comes back.
            Dim customSize = m_objBridgeTrader.RemotingClient().Configuration.GetConfigurationDouble(userID, name, "PRODUCT_SETTINGS", "CONTRACT_SIZE", defaultSize)
            ' Convert.ToUInt32 rounds to the nearest integer, with halves to even, and throws
            ' OverflowException for negative values or values above UInt32.MaxValue.
            Return Convert.ToUInt32(customSize)
        End Function

        Public Shared Function FindName(ByVal instrument As Models.Instrument, ByVal symbol As String) As Boolean
            ' Ordinal and case-insensitive, so "eurusd" matches an ID of "EURUSD".
            If instrument.ID.Equals(symbol, StringComparison.OrdinalIgnoreCase) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Four-part version number, compared part by part in major, minor, build, revision order.
        ''' </summary>
        Public Class PTVersion
            Public Sub New()
            End Sub

            Public major As Integer
            Public minor As Integer
            Public build As Integer
            Public revision As Integer

            Public Sub Parse(value As String)
                Dim versionDetails() As String = Split(value, ".")

                Me.major = CInt(versionDetails(0))
                Me.minor = CInt(versionDetails(1))
                Me.build = CInt(versionDetails(2))
                Me.revision = CInt(versionDetails(3))
            End Sub

            Public Function CompareTo(other As PTApplication.PTVersion) As Integer
                'return 1 if current version is greater than other version
                'return 0 if equal
                'return -1 is current version is less

                If Me.major > other.major Then
                    Return 1
                ElseIf Me.major < other.major Then
                    Return -1
                Else '//MAJOR version matches, check who is higher

                    If Me.minor > other.minor Then
                        Return 1
                    ElseIf Me.minor < other.minor Then
                        Return -1
                    Else '// MINOR version matches, check higher build

                        If Me.build > other.build Then
                            Return 1
                        ElseIf Me.build < other.build Then
                            Return -1
                        Else '// BUILD matches, check who is higher on the release

                            If Me.revision > other.revision Then
                                Return 1
                            ElseIf Me.revision < other.revision Then
                                Return -1
                            Else
                                'everything matches set it to equal
                                Return 0
                            End If
                        End If
                    End If
                End If
            End Function
        End Class
    End Class
End Namespace
