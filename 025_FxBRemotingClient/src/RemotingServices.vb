Namespace FxBRemotingClient

    ''' <summary>What every remoting service answers; used to find a reachable server.</summary>
    Public Interface IRemotingService
        Function GetServerTime() As Date
    End Interface

    ''' <summary>The prices service that FxBPrices.CPricesRemote calls (served at the pricing server URI).</summary>
    Public Interface IFxBPricesService
        Inherits IRemotingService
        ''' <summary>Symbols as CSymbolCollection XML.</summary>
        Function GetSymbols(sessionId As String) As String
        ''' <summary>Company prices (prices and settings) as CCompanyPrices XML; accountNumber empty for the site's.</summary>
        Function GetCompanyPrices(sessionId As String, accountNumber As String, symbol As String) As String
        ''' <summary>Company prices as they stood at a past time (CCompanyPrices XML).</summary>
        Function GetHistoryPrices(sessionId As String, symbol As String, dateRequested As Date) As String
        ''' <summary>The rate between a currency and the base currency on a date, as CPrices XML.</summary>
        Function GetExchangeRate(sessionId As String, symbol As String, baseCurrency As String, valueDate As Date) As String
        ''' <summary>The last bars of a symbol's price history, oldest first.</summary>
        Function GetTimeSeries(sessionId As String, symbol As String, period As FxBPricesInterfaces.TimePeriods, bars As Integer) As TimeSeriesBar()
        Sub Subscribe(sessionId As String, symbol As String, sink As IFxBPricesCallback)
        Sub Unsubscribe(sessionId As String, symbol As String, sink As IFxBPricesCallback)
    End Interface

    ''' <summary>Pushed by the prices service to a subscribed client.</summary>
    Public Interface IFxBPricesCallback
        Sub ReceivedUpdate(symbol As String)
        Sub SettingsUpdate(symbol As String)
    End Interface

    <Serializable>
    Public Structure TimeSeriesBar
        Public Time As Date
        Public Open As Double
        Public High As Double
        Public Low As Double
        Public Close As Double
    End Structure

End Namespace
