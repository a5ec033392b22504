Namespace FxBRemotingClient

    ''' <summary>
    ''' The BridgeTrader remoting service that BTRemotingClient calls, served at
    ''' tcp://host:RemotingPort/BridgeTrader. Every call names the session that signed in on the site.
    ''' Order sets travel as the DataContract XML of COrders; results come back in the site's order
    ''' result format (results/order/transactions/transaction).
    ''' </summary>
    Public Interface IBridgeTraderService
        Inherits IRemotingService
        Sub Logoff(sessionId As String)
        Sub RefreshCalendar(sessionId As String)
        ''' <summary>A report ("POSIT", "POSSTMT", ...) in the given format (0 = XML).</summary>
        Function RunReport(sessionId As String, reportName As String, accountNumber As String, reportDate As String, coverage As String, format As Integer) As String
        ''' <summary>Executes an order set; returns the order results.</summary>
        Function Execute(sessionId As String, ordersXml As String) As String
        ''' <summary>Asks for quotes on an order set; the answer comes later through QuoteResponse.</summary>
        Sub RequestQuote(sessionId As String, ordersXml As String, options As Hashtable)
        Sub CancelQuote(sessionId As String, clientOrdersId As Guid)
        Function GetConfiguration(sessionId As String) As ConfigurationRow()
        ''' <summary>Account list XML: root element with one element per account.</summary>
        Function GetAccounts(sessionId As String) As String
        ''' <summary>Spreads XML: SpreadList of Spread elements.</summary>
        Function GetSpreads(sessionId As String) As String
        ''' <summary>Liquidity providers XML: root with rows of lpid, lpname, active, ServiceReady, type, prefsettingsfeed, dealerenabled.</summary>
        Function GetLiquidityProviders(sessionId As String) As String
        Sub Subscribe(sessionId As String, sink As IBridgeTraderCallback)
        Sub Unsubscribe(sessionId As String, sink As IBridgeTraderCallback)
    End Interface

    ''' <summary>Pushed by the BridgeTrader service to a subscribed client.</summary>
    Public Interface IBridgeTraderCallback
        ''' <summary>Position XML (queryresults rows) of the deal just made.</summary>
        Sub DealCreated(xml As String)
        ''' <summary>A BridgeTraderServerEvents value.</summary>
        Sub ServerEvent(eventCode As Integer)
        Sub PersonMarginUpdate(personNumber As Integer)
        Sub OpenPositionsUpdated(accounts As String(), reason As String)
        Sub ConfigurationChanged()
        Sub SpreadsChanged()
        Sub LPConfigurationChanged()
        Sub AccountUpdated()
        ''' <summary>The quoted order set, as COrders XML.</summary>
        Sub QuoteResponse(ordersXml As String)
        ''' <summary>A QuoteRequestStatus value for the order set.</summary>
        Sub QuoteStatus(clientOrdersId As String, status As Integer)
    End Interface

    ''' <summary>One configuration value; empty Account or Symbol means it applies to all.</summary>
    <Serializable>
    Public Class ConfigurationRow
        Public Account As String
        Public Symbol As String
        Public Category As String
        Public Tag As String
        Public Value As String
    End Class

End Namespace
