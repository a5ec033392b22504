''' <summary>
''' Declares the server operations the trading layer relies on: session login and logoff, reference
''' and symbol lookups, order execution, and per-account price queries. CBTOpenPosition values
''' positions through GetExchangeRate, AccountCompanyPrices and the cut-time AccountOptionQuote
''' overload.
''' </summary>
Public Interface IBTConnector
    Function Version(ByVal Host As String, ByRef HostOut As String) As String
    Function Login(ByVal UserID As String, ByVal Password As String, ByVal SessionID As String) As String
    Function Locales() As String
    Function TabPrivs() As String
    Function Reports() As String
    Sub ExecuteOrders(ByVal Orders As BridgeTraderInterfaces.IOrders)
    Function GetPerson(ByVal personNumber As String) As String
    Function Logoff() As String
    Function GetAllSymbols() As FxBPricesInterfaces.ISymbolCollection
    ''' <summary>
    ''' Callers pass a position's product as Symbol and read the Mid price of the result.
    ''' </summary>
    Function GetExchangeRate(ByVal Symbol As String, ByVal BaseCurrency As String, ByVal dateRequest As Date) As FxBPricesInterfaces.IPrices
    Function AccountCompanyPrices(ByVal AccountNumber As String, ByVal Symbol As String) As FxBPricesInterfaces.ICompanyPrices
    Function AccountOptionQuote(ByVal AccountNumber As String, ByVal Symbol As String, ByVal ExpirationDate As Date, ByVal Strike As Double, ByVal isPut As Boolean, ByVal Strategy As BridgeTraderInterfaces.OptionStrategies, ByVal Barrier As Double) As FxBPricesInterfaces.IOptionQuote
    ''' <summary>
    ''' This matches the previous overload plus a nullable cut time, and CBTOpenPosition passes the
    ''' expiry's time of day here.
    ''' </summary>
    Function AccountOptionQuote(ByVal AccountNumber As String, ByVal Symbol As String, ByVal ExpirationDate As Date, ByVal CutTime As TimeSpan?, ByVal Strike As Double, ByVal isPut As Boolean, ByVal Strategy As BridgeTraderInterfaces.OptionStrategies, ByVal Barrier As Double) As FxBPricesInterfaces.IOptionQuote
End Interface
