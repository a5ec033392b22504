Imports System.Xml
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports FxBRemotingClient

''' <summary>
''' Client of the BridgeTrader remoting service (FxBRemotingClient.IBridgeTraderService). Signing
''' in and off go through the site pages of the connector; once connected, the client subscribes
''' for the server's pushed events and raises them, and hands order and quote results back to
''' the CBridgeTrader that created it.
''' </summary>
Public Class BTRemotingClient
    Inherits FxBRemotingClient.FxBRemotingClient
    Implements IBTRemotingClient, IAccountInfoList, IRemotingClient

    ''' <summary>
    ''' Handles signing in and off on the site. The BridgeTrader property casts it to CBridgeTrader,
    ''' and ExecuteAsync and the quote callbacks reach it that way.
    ''' </summary>
    Private ReadOnly m_connector As IBTConnector
    ''' <summary>
    ''' The live callback sink, or Nothing when there is no subscription. It is set only after the
    ''' server's Subscribe call returns, so a failed subscribe leaves it as it was.
    ''' </summary>
    Private m_sink As CallbackSink
    ''' <summary>
    ''' Lazily filled caches for configuration, spreads and accounts. They are cleared on each
    ''' connect and when the server reports a change to them, so the next read fetches fresh data.
    ''' </summary>
    Private m_configuration As CConfiguration
    Private m_spreads As CSpreads
    Private m_accounts As CAccountInfoList
    ''' <summary>
    ''' Lives as long as the client. LiquidityProviders refreshes it from the server on every call
    ''' rather than caching a result.
    ''' </summary>
    Private ReadOnly m_liquidityProviders As New CLiquidityProviders

    Public Event DealCreated(ByVal xml As String) Implements IBTRemotingClient.DealCreated
    Public Event ServerEvent(ByVal eventType As BridgeTraderServerEvents) Implements IBTRemotingClient.ServerEvent
    Public Event PersonMarginUpdate(ByVal personNumber As Integer) Implements IBTRemotingClient.PersonMarginUpdate
    Public Event OpenPositionsUpdated(ByVal accounts As IEnumerable(Of String), ByVal reason As String) Implements IBTRemotingClient.OpenPositionsUpdated
    Public Event ConfigurationEvent As ConfigurationEventHandler Implements IBTRemotingClient.ConfigurationEvent
    Public Event SpreadsEvent As SpreadsEventHandler Implements IBTRemotingClient.SpreadsEvent
    Public Event LPConfigurationEvent As LPConfigurationEventHandler Implements IBTRemotingClient.LPConfigurationEvent
    Public Event AccountUpdateEvent() Implements IBTRemotingClient.AccountUpdateEvent

    Public Sub New(ByVal connector As IBTConnector)
        m_connector = connector
    End Sub

    Private ReadOnly Property BridgeTrader As CBridgeTrader
        Get
            ' TryCast returns Nothing when the connector is some other IBTConnector type.
            Return TryCast(m_connector, CBridgeTrader)
        End Get
    End Property

    Public ReadOnly Property Subscribed As Boolean
        Get
            Return m_sink IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Connects to the first reachable service and subscribes for its events.
    ''' </summary>
    Private Sub ConnectAndSubscribe(ByVal uris As List(Of Uri), ByVal timeout As Integer, ByVal security As SecurityOptions, ByVal compression As CompressionOptions, ByVal sessionId As String) Implements IRemotingClient.Connect
        ' If the base Connect throws, the caches and the sink keep their earlier values.
        Connect(uris, timeout, security, compression, sessionId)
        ' The caches are cleared so that data fetched under an earlier session is not served after
        ' connecting again.
        m_configuration = Nothing
        m_spreads = Nothing
        m_accounts = Nothing
        Dim sink As New CallbackSink(Me)
        [Call](Of IBridgeTraderService)(Sub(s) s.Subscribe(Me.SessionID, sink))
        ' The sink is stored only once Subscribe has succeeded, so Subscribed is never True for a
        ' sink the server rejected.
        m_sink = sink
    End Sub

    Public Sub Unsubscribe()
        Dim sink = m_sink
        ' The field is cleared before the remote call. If Unsubscribe throws, the client still
        ' counts as unsubscribed, and a second call does no remote work.
        m_sink = Nothing
        ' With no connection, only the local state is dropped and the server is not called.
        If sink IsNot Nothing AndAlso IsConnected Then [Call](Of IBridgeTraderService)(Sub(s) s.Unsubscribe(Me.SessionID, sink))
    End Sub

    ''' <summary>
    ''' Stops the server's pushed events; with reconnect the subscription is made again.
    ''' </summary>
    Public Sub Disconnect(ByVal reconnect As Boolean)
        Unsubscribe()
        ' Subscribing needs a live connection. When disconnected, reconnect is ignored and
        ' Subscribed stays False.
        If reconnect AndAlso IsConnected Then
            Dim sink As New CallbackSink(Me)
            [Call](Of IBridgeTraderService)(Sub(s) s.Subscribe(Me.SessionID, sink))
            m_sink = sink
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Unsubscribe errors are logged instead of thrown, so the base Dispose always runs.
            ' With no ExternalLogger set, the error is dropped.
            Unsubscribe()
        Catch ex As Exception
            ExternalLogger?.WriteExceptionEntry("BTRemotingClient.Dispose", ex, ElsymLogger.LogLevel.Error)
        End Try
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Signs in on the site; the reply is the login XML.
    ''' </summary>
    Public Function Login(ByVal userID As String, ByVal password As String, ByVal sessionID As String) As String
        ' Goes only through the connector. The remoting service is not called here.
        Return m_connector.Login(userID, password, sessionID)
    End Function

    Public Sub Logoff()
        ' If the server Logoff throws, the connector's Logoff on the next line is skipped.
        If IsConnected Then [Call](Of IBridgeTraderService)(Sub(s) s.Logoff(Me.SessionID))
        m_connector.Logoff()
    End Sub

    Public Sub RefreshCalendar()
        [Call](Of IBridgeTraderService)(Sub(s) s.RefreshCalendar(Me.SessionID))
    End Sub

    Public Function GetServerDateTime() As DateTime
        ' Server time needs no session ID.
        Return [Call](Of IBridgeTraderService, Date)(Function(s) s.GetServerTime())
    End Function

    Public Function RunReport(ByVal reportName As String, ByVal accountNumber As String, ByVal reportDate As String, ByVal coverage As String, ByVal format As BridgeTraderReportFormats) As String
        ' The report format enum is sent as its integer value.
        Return [Call](Of IBridgeTraderService, String)(Function(s) s.RunReport(Me.SessionID, reportName, accountNumber, reportDate, coverage, CInt(format)))
    End Function

    ''' <summary>
    ''' Executes the order set on a worker thread; the results are read into the orders and handed
    ''' to CBridgeTrader.ExecuteAsyncCompleted, failures included.
    ''' </summary>
    Public Sub ExecuteAsync(ByVal orders As IOrders) Implements IBTRemotingClient.ExecuteAsync
        ' Serializing happens on the caller's thread before queuing, so the XML reflects the
        ' orders as they were at the time of the call.
        Dim xml As String = orders.Serialize(True)
        Threading.ThreadPool.QueueUserWorkItem(
            Sub()
                ' Stays empty when Execute throws, so DeserializeResults receives an empty string
                ' together with the exception.
                Dim results As String = ""
                Dim failure As Exception = Nothing
                Try
                    results = [Call](Of IBridgeTraderService, String)(Function(s) s.Execute(Me.SessionID, xml))
                Catch ex As Exception
                    failure = ex
                End Try
                orders.DeserializeResults(results, failure, False)
                ' Runs on the thread-pool thread, not on the thread that called ExecuteAsync.
                BridgeTrader.ExecuteAsyncCompleted(orders, orders.UnknownResults)
            End Sub)
    End Sub

    Public Sub RequestQuote(ByVal orders As IOrders, ByVal options As Hashtable)
        Dim xml As String = orders.Serialize(True)
        ' Returns nothing. Replies come later through the sink's QuoteResponse and QuoteStatus,
        ' which forward them to CBridgeTrader.
        [Call](Of IBridgeTraderService)(Sub(s) s.RequestQuote(Me.SessionID, xml, options))
    End Sub

    Public Sub CancelQuote(ByVal clientOrdersID As Guid)
        [Call](Of IBridgeTraderService)(Sub(s) s.CancelQuote(Me.SessionID, clientOrdersID))
    End Sub

    Public Function Configuration() As IConfiguration Implements IBTRemotingClient.Configuration
        If m_configuration Is Nothing Then
            ' Fetched once and reused until RaiseConfigurationEvent or a new connect clears it.
            m_configuration = New CConfiguration([Call](Of IBridgeTraderService, ConfigurationRow())(Function(s) s.GetConfiguration(Me.SessionID)))
        End If
        Return m_configuration
    End Function

    Public Function GetConfigRows(ByVal tag As String) As IEnumerable Implements IBTRemotingClient.GetConfigRows
        ' The cast holds because Configuration only ever stores a CConfiguration.
        Return DirectCast(Configuration(), CConfiguration).GetRows(tag)
    End Function

    Public Function GetAccounts() As Hashtable Implements IAccountInfoList.GetAccounts
        If m_accounts Is Nothing Then
            Dim list As New CAccountInfoList
            Dim xml As String = [Call](Of IBridgeTraderService, String)(Function(s) s.GetAccounts(Me.SessionID))
            ' The reader is disposed even if Initialize throws.
            Using reader As XmlReader = XmlReader.Create(New IO.StringReader(xml))
                list.Initialize(reader)
            End Using
            ' Cached only after parsing succeeds, so bad XML leaves the cache empty and the next
            ' call fetches again.
            m_accounts = list
        End If
        ' The Hashtable comes from the cached list on each call.
        Return m_accounts.GetAccounts()
    End Function

    Public ReadOnly Property Spreads As ISpreads Implements IBTRemotingClient.Spreads
        Get
            If m_spreads Is Nothing Then
                Dim s As New CSpreads(Me)
                s.ImportXML([Call](Of IBridgeTraderService, String)(Function(svc) svc.GetSpreads(Me.SessionID)))
                ' Cached only after ImportXML succeeds. A failed import is retried on the next
                ' read.
                m_spreads = s
            End If
            Return m_spreads
        End Get
    End Property

    Public Function LiquidityProviders() As Hashtable Implements IBTRemotingClient.LiquidityProviders
        ' Fetched from the server on every call, even with no change event.
        m_liquidityProviders.RefreshLiquidityProviders([Call](Of IBridgeTraderService, String)(Function(s) s.GetLiquidityProviders(Me.SessionID)))
        Return m_liquidityProviders.GetLiquidityProviders()
    End Function

    Private Sub RaiseDealCreated(ByVal xml As String)
        RaiseEvent DealCreated(xml)
    End Sub

    Private Sub RaiseServerEvent(ByVal eventType As BridgeTraderServerEvents)
        RaiseEvent ServerEvent(eventType)
    End Sub

    Private Sub RaisePersonMarginUpdate(ByVal personNumber As Integer)
        RaiseEvent PersonMarginUpdate(personNumber)
    End Sub

    Private Sub RaiseOpenPositionsUpdated(ByVal accounts As IEnumerable(Of String), ByVal reason As String)
        RaiseEvent OpenPositionsUpdated(accounts, reason)
    End Sub

    Private Sub RaiseConfigurationEvent()
        ' The cache is cleared before the event, so handlers that read Configuration get fresh
        ' rows.
        m_configuration = Nothing
        RaiseEvent ConfigurationEvent()
    End Sub

    Private Sub RaiseSpreadsEvent()
        ' The cache is cleared first, so SpreadsEvent handlers reading Spreads trigger a new
        ' fetch.
        m_spreads = Nothing
        RaiseEvent SpreadsEvent()
    End Sub

    Private Sub RaiseLPConfigurationEvent()
        ' No cache is cleared here, since LiquidityProviders always fetches anyway.
        RaiseEvent LPConfigurationEvent()
    End Sub

    Private Sub RaiseAccountUpdateEvent()
        ' The cache is cleared first, so AccountUpdateEvent handlers calling GetAccounts reload
        ' the list from the server.
        m_accounts = Nothing
        RaiseEvent AccountUpdateEvent()
    End Sub

    Private Sub OnQuoteResponse(ByVal ordersXml As String)
        Dim e As New QuoteResponseEventArgs
        ' The orders are rebuilt from the pushed XML before being handed to CBridgeTrader.
        e.Orders = DirectCast(New COrders().Deserialize(ordersXml), IOrders)
        BridgeTrader.OnQuoteResponse(e)
    End Sub

    Private Sub OnQuoteStatus(ByVal clientOrdersID As String, ByVal status As Integer)
        Dim e As New QuoteRequestStatusEventArgs
        e.ClientOrdersID = clientOrdersID
        ' The integer is cast to QuoteRequestStatus without a range check, so an unknown code
        ' passes through as an undefined enum value.
        e.Status = CType(status, QuoteRequestStatus)
        BridgeTrader.OnQuoteStatus(e)
    End Sub

    ''' <summary>
    ''' Receives the server's calls and raises the matching client events.
    ''' </summary>
    Private Class CallbackSink
        Inherits FxBRemotingClient.CallbackSink
        Implements IBridgeTraderCallback

        ''' <summary>
        ''' All callbacks are forwarded to this client. The sink keeps no state of its own.
        ''' </summary>
        Private ReadOnly m_owner As BTRemotingClient

        Public Sub New(ByVal owner As BTRemotingClient)
            m_owner = owner
        End Sub

        Public Sub DealCreated(ByVal xml As String) Implements IBridgeTraderCallback.DealCreated
            m_owner.RaiseDealCreated(xml)
        End Sub

        Public Sub ServerEvent(ByVal eventCode As Integer) Implements IBridgeTraderCallback.ServerEvent
            ' The server sends a plain integer, which is cast to BridgeTraderServerEvents without
            ' checking.
            m_owner.RaiseServerEvent(CType(eventCode, BridgeTraderServerEvents))
        End Sub

        Public Sub PersonMarginUpdate(ByVal personNumber As Integer) Implements IBridgeTraderCallback.PersonMarginUpdate
            m_owner.RaisePersonMarginUpdate(personNumber)
        End Sub

        Public Sub OpenPositionsUpdated(ByVal accounts() As String, ByVal reason As String) Implements IBridgeTraderCallback.OpenPositionsUpdated
            ' The string array is passed on as an IEnumerable(Of String).
            m_owner.RaiseOpenPositionsUpdated(accounts, reason)
        End Sub

        Public Sub ConfigurationChanged() Implements IBridgeTraderCallback.ConfigurationChanged
            m_owner.RaiseConfigurationEvent()
        End Sub

        Public Sub SpreadsChanged() Implements IBridgeTraderCallback.SpreadsChanged
            m_owner.RaiseSpreadsEvent()
        End Sub

        Public Sub LPConfigurationChanged() Implements IBridgeTraderCallback.LPConfigurationChanged
            m_owner.RaiseLPConfigurationEvent()
        End Sub

        Public Sub AccountUpdated() Implements IBridgeTraderCallback.AccountUpdated
            m_owner.RaiseAccountUpdateEvent()
        End Sub

        Public Sub QuoteResponse(ByVal ordersXml As String) Implements IBridgeTraderCallback.QuoteResponse
            ' Quote replies go to CBridgeTrader through the owner rather than being raised as
            ' client events.
            m_owner.OnQuoteResponse(ordersXml)
        End Sub

        Public Sub QuoteStatus(ByVal clientOrdersID As String, ByVal status As Integer) Implements IBridgeTraderCallback.QuoteStatus
            m_owner.OnQuoteStatus(clientOrdersID, status)
        End Sub
    End Class
End Class
