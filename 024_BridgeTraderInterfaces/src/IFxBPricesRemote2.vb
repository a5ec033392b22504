Namespace FxBPricesInterfaces
    ''' <summary>
    ''' Lives in the FxBPricesInterfaces namespace and refers to BridgeTraderInterfaces types by
    ''' their qualified names. BridgeTraderLink reaches back to the IBridgeTrader.
    ''' </summary>
    Public Interface IFxBPricesRemote2
        ''' <summary>
        ''' Parameterised read-only property: CompanyPrices(symbol) is read like an indexer and
        ''' cannot be assigned.
        ''' </summary>
        ReadOnly Property CompanyPrices(ByVal Symbol As String) As ICompanyPrices
        ''' <summary>
        ''' One overload names the expiry by a tenor String, the other by a Date.
        ''' </summary>
        Function GetOptionQuote(ByVal symbol As String, ByVal tenor As String, ByVal optionType As fxbOptionType, ByVal strike As Double) As IOptionQuote
        ''' <summary>
        ''' The Optional defaults (Vanilla strategy and a Nothing barrier) are compiled into each
        ''' calling site. Changing them here does not affect callers until those callers are
        ''' rebuilt.
        ''' </summary>
        Function GetOptionQuote(ByVal symbol As String, ByVal expiry As Date, ByVal optionType As fxbOptionType, ByVal strike As Double, Optional ByVal strategy As BridgeTraderInterfaces.OptionStrategies = BridgeTraderInterfaces.OptionStrategies.Vanilla, Optional ByVal barrier As Double? = Nothing) As IOptionQuote
        ''' <summary>
        ''' Unlike GetOptionQuote, this history variant requires both strategy and barrier.
        ''' dateHistory picks the past date.
        ''' </summary>
        Function GetHistoryOptionQuote(ByVal symbol As String, ByVal expiry As Date, ByVal optionType As fxbOptionType, ByVal strike As Double, ByVal dateHistory As Date, ByVal strategy As BridgeTraderInterfaces.OptionStrategies, ByVal barrier As Double?) As IOptionQuote
        Function GetHistoryOptionQuoteRange(ByVal symbol As String, ByVal expiry As Date, ByVal optionType As fxbOptionType, ByVal dateHistory As Date) As IOptionQuoteRange
        Function GetHistoryPrices(ByVal symbol As String, ByVal dateRequested As Date) As ICompanyPrices
        ''' <summary>
        ''' bars is an Integer count of entries wanted at the given TimePeriods granularity.
        ''' </summary>
        Function getTimeSeries(ByVal symbol As String, ByVal period As TimePeriods, ByVal bars As Integer) As ICompanyPricesCollection
        ''' <summary>
        ''' Subscriptions are per symbol. ReceivedUpdate and SettingsUpdate pass only the symbol
        ''' name, so a handler must fetch the new values itself, for example through
        ''' CompanyPrices(symbol).
        ''' </summary>
        Sub Subscribe(ByVal symbol As String)
        Sub Unsubscribe(ByVal symbol As String)
        Event ReceivedUpdate(ByVal Symbol As String)
        Event SettingsUpdate(ByVal Symbol As String)
        Function GetExchangeRate(ByVal Symbol As String, ByVal BaseCurrency As String, ByVal dateRequest As Date) As IPrices
        ReadOnly Property BridgeTraderLink As BridgeTraderInterfaces.IBridgeTrader
        ReadOnly Property Calendar As IFXCalendar
        ReadOnly Property ServerTime As Date
        Function GetAllSymbols() As ISymbolCollection
        ''' <summary>
        ''' Both symbol lookups return an ISymbolCollection. IBTConnector declares a GetAllSymbols
        ''' of the same shape.
        ''' </summary>
        Function GetConfiguredSymbols() As ISymbolCollection
        ReadOnly Property HostUsed As String
        ''' <summary>
        ''' The range lookups take no strike, unlike GetOptionQuote. As above, the expiry is given
        ''' either as a tenor String or as a Date.
        ''' </summary>
        Function GetOptionQuoteRange(ByVal symbol As String, ByVal tenor As String, ByVal optionType As fxbOptionType) As IOptionQuoteRange
        Function GetOptionQuoteRange(ByVal symbol As String, ByVal expiry As Date, ByVal optionType As fxbOptionType) As IOptionQuoteRange
    End Interface
End Namespace
