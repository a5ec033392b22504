Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Session-wide object covering sign-in, the user's permissions and settings, order execution,
    ''' quote requests and the events that report their outcomes.
    ''' </summary>
    Public Interface IBridgeTrader
        Function ServerDateTime() As Date
        ''' <summary>
        ''' RemotingClient exposes the IBTRemotingClient declared in Types.vb, which carries
        ''' configuration, spreads and server events.
        ''' </summary>
        ReadOnly Property RemotingClient As IBTRemotingClient
        ''' <summary>
        ''' Returns a non-generic ArrayList, so each element comes back as Object and must be cast.
        ''' </summary>
        Function GetConfiguredTenors(ByVal assetType As Data.BridgeTrader.CSymbol.AssetTypeEnum, ByVal tenorType As Data.BridgeTrader.CSymbol.TenorTypeEnum) As ArrayList
        ''' <summary>
        ''' QuoteRequestStatusEventArgs.ClientOrdersID is a String, while QuoteCancel and
        ''' IOrders.ClientOrdersID use Guid. Convert one side before matching a status to its order
        ''' set.
        ''' </summary>
        Event QuoteRequestStatus As QuoteRequestStatusEventHandler
        ReadOnly Property Calendar As IFXCalendar
        Function OpeningDateTime(ByVal referenceDate As Date) As Date
        Function ClosingDateTime(ByVal referenceDate As Date) As Date
        Event QuoteResponse As QuoteResponseEventHandler
        ''' <summary>
        ''' Dispose is declared as a plain Sub, and this interface does not inherit IDisposable. A
        ''' Using block cannot take an IBridgeTrader, so call Dispose explicitly.
        ''' </summary>
        Sub Dispose()
        Sub QuoteCancel(ByVal ClientOrdersID As Guid)
        Sub QuoteRequest(ByVal orders As IOrders)
        ''' <summary>
        ''' This overload takes options as a Hashtable. Keys and values are untyped, so their names
        ''' and meanings are set by the implementation.
        ''' </summary>
        Sub QuoteRequest(ByVal orders As IOrders, ByVal QuoteRequestOptions As Hashtable)
        ReadOnly Property ChatURL As String
        ReadOnly Property ChatSupportID As String
        ReadOnly Property PricingServers As String()
        ReadOnly Property ReportCategories As IReportCategoryCollection
        ReadOnly Property ServerVersion As String
        ReadOnly Property SessionID As String
        ReadOnly Property SiteName As String
        ReadOnly Property SiteURL As String
        ''' <summary>
        ''' Each supported locale is an IBridgeTraderLocale. SetLocale takes its Language and
        ''' Country as two separate strings.
        ''' </summary>
        ReadOnly Property SupportedLocales As IBridgeTraderLocale()
        Property Timeout As Integer
        Property TimeoutReports As Integer
        ReadOnly Property TraderType As BridgeTraderTraderTypes
        ReadOnly Property UseExchangeRate As Boolean
        ReadOnly Property UserID As String
        ReadOnly Property Accounts As IBTAccounts
        ReadOnly Property OptionsWorksURL As String
        ReadOnly Property OptionsWorksName As String
        ''' <summary>
        ''' ConfigureFxBRemote returns the IFxBPricesRemote2. The ByRef variant below writes it into
        ''' the caller's variable and can also read that variable's current value first.
        ''' </summary>
        Function ConfigureFxBRemote() As IFxBPricesRemote2
        Sub ConfigureFxBRemoteByRef(ByRef FxBRemote As IFxBPricesRemote2)
        Function CustomerList(ByVal OfficeNumber As String) As String()
        ''' <summary>
        ''' Returns a typed IBridgeTraderPerson, whereas IBTConnector.GetPerson with the same String
        ''' parameter returns a String.
        ''' </summary>
        Function GetPerson(ByVal personNumber As String) As IBridgeTraderPerson
        Function GetPage(ByVal URI As String, ByVal queryString As String) As String
        Sub Login(ByVal AppName As String, ByVal UserID As String, ByVal Password As String)
        Sub LoginWithSession(ByVal AppName As String, ByVal SessionID As String)
        ''' <summary>
        ''' ExecutionStatusEventArgs carries the IOrders and a list of UnknownResults. ExecuteAsync,
        ''' being a Sub, has no return value for its orders.
        ''' </summary>
        Event ExecutionStatus As ExecutionStatusEventHandler
        Sub PlaceOrder(ByVal Order As IOrder)
        ''' <summary>
        ''' Execute takes an IOrders and returns an IOrders, while PlaceOrder takes a single IOrder
        ''' and returns nothing.
        ''' </summary>
        Function Execute(ByVal orders As IOrders) As IOrders
        Sub ExecuteAsync(ByVal orders As IOrders)
        ReadOnly Property AppPrefix As String
        ReadOnly Property ClientID As String
        ''' <summary>
        ''' ExeVersion is a System.Version, while MinimumServerVersion and MinimumAppVersion are
        ''' Strings. Comparing them needs parsing first, for example with System.Version.Parse.
        ''' </summary>
        ReadOnly Property ExeVersion As System.Version
        ReadOnly Property AppName As String
        ReadOnly Property BaseCurrency As String
        ReadOnly Property CanViewPremiumCharts As Boolean
        ''' <summary>
        ''' GroupNumber is Integer here, but IOrdersGroupOpen and IOrdersGroupClose hold GroupNumber
        ''' as a String.
        ''' </summary>
        ReadOnly Property GroupNumber As Integer
        ReadOnly Property CanGroupTrade As Boolean
        ReadOnly Property CanOverrideCommission As Boolean
        ReadOnly Property CanTradeCash As Boolean
        ReadOnly Property CanTradeForOthers As Boolean
        ReadOnly Property CanTradeOptions As Boolean
        ReadOnly Property CashRoundingLength As Integer
        ReadOnly Property CompanyID As Integer
        ReadOnly Property CurrentLocale As IBridgeTraderLocale
        ReadOnly Property DisableOpenSellOptions As Boolean
        ReadOnly Property IsDealer As Boolean
        ReadOnly Property IsDemo As Boolean
        ReadOnly Property MarginPercentMaintenance As Double
        ReadOnly Property MarginPercentMinimum As Double
        ReadOnly Property MaxCommission As Double
        ReadOnly Property MaxOrderQuantity As Integer
        ''' <summary>
        ''' Alongside Timeout and TimeoutReports, this is one of only three settable properties on
        ''' IBridgeTrader.
        ''' </summary>
        Property MinimumServerVersion As String
        ReadOnly Property OfficeNumber As String
        ReadOnly Property PersonLevel As Integer
        ReadOnly Property PersonType As BridgeTraderPersonTypes
        ReadOnly Property PremiumChartsDownloadURL As String
        ReadOnly Property PremiumChartsLogin As String
        ReadOnly Property PremiumChartsPassword As String
        Sub Logout()
        Function MinimumAppVersion(appType As BridgeTraderAppVersionType) As String
        Sub RefreshSession()
        Sub SetLocale(ByVal Language As String, ByVal Country As String)
        ''' <summary>
        ''' TabURL takes an Integer id, which is the same key type as the dictionary returned by
        ''' TabNames.
        ''' </summary>
        Function TabURL(ByVal tab_id As Integer) As String
        Function TabNames() As Dictionary(Of Integer, String)
    End Interface
End Namespace
