' Connects this trader to its remoting server, sends quote, report, price and statistics calls to
' remote clients, and releases those clients in a fixed order when disposed. ConnectRemoting
' builds one tcp URI from the last segment of SiteURL and a port read from m_xmlResponses, then
' connects m_btRemote. Later calls such as RunReport, ServerDateTime and the quote methods go
' through m_btRemote, while price calls go through PricesRemote or m_PricesRemote. Login and the
' page-based IBTConnector members use HTTP requests through GetWebPage and IBridgeTrader_GetPage
' instead. Quote replies come back through OnQuoteResponse, which records timing before raising
' QuoteResponse.
Option Strict On
Option Explicit On

Imports System.Net.WebRequestMethods
Imports System.Web
Imports System.Web.HttpUtility

Imports System.Xml

Imports Prompt = BridgeTraderInterfaces.Prompt
Imports FxBPrices
Imports FxBPricesInterfaces

Imports BridgeTraderInterfaces

Imports Synchronizer
Imports ElsymLogger

Partial Public Class CBridgeTrader
    Implements System.IDisposable
    Implements BridgeTraderInterfaces.IBridgeTrader
    Implements IBTConnector

#Region "Properties"
    ''' <summary>
    ''' Released and set to Nothing in Dispose; AccountOptionQuote reads this field directly and
    ''' casts it to CPricesRemote, while the other price calls use the PricesRemote property.
    ''' </summary>
    Private m_PricesRemote As FxBPricesInterfaces.IFxBPricesRemote2
    ''' <summary>
    ''' Created lazily by Accounts and disposed and cleared in Dispose, so reading Accounts after
    ''' disposal builds a new collection.
    ''' </summary>
    Private m_AccountsCollection As BridgeTraderInterfaces.IBTAccounts

    Private m_ReportsRemote As IBTConnector
    ''' <summary>
    ''' Keeps the flag given to ConnectRemoting, and it is stored even when no connection is made.
    ''' </summary>
    Private blnIsReferer As Boolean

    ''' <summary>
    ''' Backs IBridgeTrader.QuoteResponse; OnQuoteResponse raises it through the generated
    ''' InternalQuoteResponseEvent delegate field.
    ''' </summary>
    Private Event InternalQuoteResponse As BridgeTraderInterfaces.QuoteResponseEventHandler Implements BridgeTraderInterfaces.IBridgeTrader.QuoteResponse
#End Region

    ''' <summary>
    ''' Does nothing when no logger is attached, so callers can report exceptions without checking
    ''' for a logger first.
    ''' </summary>
    Friend Sub LogException(ByVal message As String, ByVal ex As System.Exception, ByVal level As ElsymLogger.LogLevel)
        If mLogger IsNot Nothing Then
            mLogger.WriteExceptionEntry(message, ex, level)
        End If
    End Sub

    Private Sub ConnectRemoting(ByVal isReferer As Boolean)
        Dim pos As Integer
        Dim dateStart As DateTime
        Dim uris As List(Of Uri)
        Dim remoteUri As Uri
        Dim site As String
        ' The port defaults to 0 when the key is absent, and a port of 0 blocks the connection
        ' below.
        Dim port As Integer = modBridgeTraderHelper.GetXmlInteger(m_xmlResponses, modBridgeTraderHelper.REMOTING_PORT_KEY, 0)
        site = Me.SiteURL
        site = site.Trim(New Char() {"/"c})
        pos = site.LastIndexOf("/"c) + 1
        If pos > 0 Then
            site = site.Substring(pos)
        End If
        ' The remoting client gets the logger before it connects, so its connection messages go to
        ' the same log.
        If mLogger IsNot Nothing Then
            m_btRemote.ExternalLogger = mLogger
        End If
        blnIsReferer = isReferer
        ' A connection needs referer mode, a non-empty site and a non-zero port; non-referer
        ' callers return without connecting, and a referer missing the site or port gets an
        ' exception.
        If isReferer And Not String.IsNullOrEmpty(site) And port <> 0 Then
            dateStart = DateTime.UtcNow
            uris = New List(Of Uri)
            remoteUri = Nothing
            ' If the URI cannot be built, the list stays empty and Connect is still called with
            ' it.
            If Uri.TryCreate("tcp://" & site & ":" & CStr(port) & "/BridgeTrader", UriKind.Absolute, remoteUri) Then
                uris.Add(remoteUri)
            End If
            ' Connects with encryption and compression and passes the current SessionID to the
            ' server.
            CType(m_btRemote, FxBPricesInterfaces.IRemotingClient).Connect(uris, 300000, FxBPricesInterfaces.SecurityOptions.Encrypted, FxBPricesInterfaces.CompressionOptions.Compressed, Me.SessionID)
            ' Logs how many milliseconds the Connect call took.
            WriteLog("" & CStr(DateTime.UtcNow.Subtract(dateStart).TotalMilliseconds) & "", ElsymLogger.LogLevel.Normal, False)
            dateStart = DateTime.UtcNow
            WriteLog("" & CStr(DateTime.UtcNow.Subtract(dateStart).TotalMilliseconds) & "", ElsymLogger.LogLevel.Normal, False)
        ElseIf isReferer Then
            Throw New Exception("")
        End If
    End Sub

    Public ReadOnly Property RemotingClient As BridgeTraderInterfaces.IBTRemotingClient Implements BridgeTraderInterfaces.IBridgeTrader.RemotingClient
        Get
            Return m_btRemote
        End Get
    End Property

    ''' <summary>
    ''' The time comes from the server through the remoting client, not from the local clock, so
    ''' this throws when no client exists.
    ''' </summary>
    Public Function ServerDateTime() As DateTime Implements BridgeTraderInterfaces.IBridgeTrader.ServerDateTime
        If m_btRemote Is Nothing Then
            Throw New Exception("")
        End If
        Return m_btRemote.GetServerDateTime()
    End Function

    ''' <summary>
    ''' Both interface Dispose implementations route here, so either interface gives the same full
    ''' teardown followed by clearing the stats and reports references.
    ''' </summary>
    Public Sub Dispose()
        Dispose(True)
        m_ReportsRemote = Nothing
        m_Stats = Nothing
    End Sub

    Private Sub IDisposable_Dispose() Implements System.IDisposable.Dispose
        Me.Dispose()
    End Sub

    Private Sub IBridgeTrader_Dispose() Implements BridgeTraderInterfaces.IBridgeTrader.Dispose
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Logout runs first, while the remote clients are still alive, and the logger is disposed last
    ''' so every earlier step can still log; with disposing False, logout, handler removal,
    ''' m_btRemote.Dispose and logger disposal are skipped, but the accounts and the prices client
    ''' are still released.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        WriteLog("" & CStr(disposing) & "", ElsymLogger.LogLevel.Normal, False)
        If disposing Then
            WriteLog("", ElsymLogger.LogLevel.Normal, False)
            IBridgeTrader_Logout()
            WriteLog("", ElsymLogger.LogLevel.Normal, False)
            ' Unhooks the calendar's reload handler so the calendar stops calling back into this
            ' instance; Calendar must be a CFXCalendar for the cast to succeed.
            RemoveHandler CType(Calendar, FxBPrices.CFXCalendar).FXDays.DaysReloaded, AddressOf OnDaysReloaded
        End If
        If m_AccountsCollection IsNot Nothing Then
            ' Each release step has its own Try, so one failure is logged and the remaining
            ' clients are still released.
            Try
                WriteLog("", ElsymLogger.LogLevel.Normal, False)
                CType(m_AccountsCollection, System.IDisposable).Dispose()
            Catch ex As Exception
                LogException("", ex, ElsymLogger.LogLevel.Normal)
            End Try
            m_AccountsCollection = Nothing
        End If
        If m_btRemote IsNot Nothing Then
            Try
                ' The subscription is dropped even when disposing is False; the m_btRemote field
                ' itself is not cleared.
                If m_btRemote.Subscribed Then
                    WriteLog("", ElsymLogger.LogLevel.Normal, False)
                    m_btRemote.Unsubscribe()
                End If
                If disposing Then
                    WriteLog("", ElsymLogger.LogLevel.Normal, False)
                    m_btRemote.Dispose()
                End If
            Catch ex As Exception
                LogException("", ex, ElsymLogger.LogLevel.Normal)
            End Try
        End If
        If m_PricesRemote IsNot Nothing Then
            Try
                WriteLog("", ElsymLogger.LogLevel.Normal, False)
                CType(m_PricesRemote, FxBPricesInterfaces.IRemotingClient).Dispose()
            Catch ex As Exception
                LogException("", ex, ElsymLogger.LogLevel.Normal)
            End Try
            m_PricesRemote = Nothing
        End If
        WriteLog("", ElsymLogger.LogLevel.Normal, False)
        If disposing Then
            If mLogger IsNot Nothing Then
                CType(mLogger, ElsymLogger.GenericLogger).Dispose()
            End If
        End If
    End Sub

    Public ReadOnly Property Accounts As BridgeTraderInterfaces.IBTAccounts Implements BridgeTraderInterfaces.IBridgeTrader.Accounts
        Get
            If m_AccountsCollection Is Nothing Then
                m_AccountsCollection = New CBTAccounts(Me)
            End If
            Return m_AccountsCollection
        End Get
    End Property

    ''' <summary>
    ''' A non-empty SessionID takes priority, and then only ssid is posted and the credentials are
    ''' ignored; Len returns 0 for Nothing, so a Nothing SessionID falls back to posting uid and
    ''' pwd.
    ''' </summary>
    Public Function Login(ByVal UserID As String, ByVal Password As String, ByVal SessionID As String) As String Implements IBTConnector.Login
        Dim strData As String
        If Len(SessionID) > 0 Then
            strData = "ssid=" & SessionID
        Else
            strData = "uid=" & UserID & "&pwd=" & HttpUtility.UrlEncode(Password)
        End If
        Return GetWebPage(Me.SiteURL, modBridgeTraderHelper.LOGIN_PAGE, strData, modBridgeTraderHelper.btlGetPost.btlPOST, Me.Timeout, "", True)
    End Function

    Public Function Locales() As String Implements IBTConnector.Locales
        Return IBridgeTrader_GetPage(modBridgeTraderHelper.LOCALES_PAGE, "")
    End Function

    ''' <summary>
    ''' HostOut is passed by reference to GetWebPage, which can set it for the caller.
    ''' </summary>
    Public Function Version(ByVal Host As String, ByRef HostOut As String) As String Implements IBTConnector.Version
        Return GetWebPage(Host, modBridgeTraderHelper.VERSION_PAGE, "", modBridgeTraderHelper.btlGetPost.btlGET, Me.Timeout, HostOut, True)
    End Function

    Private Function Logoff() As String Implements IBTConnector.Logoff
        Return IBridgeTrader_GetPage(modBridgeTraderHelper.LOGOFF_PAGE, "ssid=" & Me.SessionID)
    End Function

    Private Function TabPrivs() As String Implements IBTConnector.TabPrivs
        Return IBridgeTrader_GetPage(modBridgeTraderHelper.TABPRIVS_PAGE, "ssid=" & Me.SessionID)
    End Function

    Private Function Reports() As String Implements IBTConnector.Reports
        Return IBridgeTrader_GetPage(modBridgeTraderHelper.REPORTS_PAGE, "ssid=" & Me.SessionID)
    End Function

    ''' <summary>
    ''' The coverage is converted to its string form and the date to a four-digit year with
    ''' two-digit month and day, and the report is always requested in XML format.
    ''' </summary>
    Friend Function RunReport(ByVal reportName As String, ByVal accountNumber As String, ByVal reportDate As DateTime, ByVal coverage As BridgeTraderInterfaces.BridgeTraderReportCoverages) As String
        Dim strCoverage As String = modBridgeTraderHelper.ReportCoverages_To_String(coverage)
        Dim strDate As String = Format(reportDate, "yyyy-MM-dd")
        Return m_btRemote.RunReport(reportName, accountNumber, strDate, strCoverage, BridgeTraderInterfaces.BridgeTraderReportFormats.Xml)
    End Function

    Private Function GetAllSymbols() As FxBPricesInterfaces.ISymbolCollection Implements IBTConnector.GetAllSymbols
        Return PricesRemote.GetAllSymbols()
    End Function

    Public Function GetExchangeRate(ByVal Symbol As String, ByVal BaseCurrency As String, ByVal dateRequest As DateTime) As FxBPricesInterfaces.IPrices Implements IBTConnector.GetExchangeRate
        Return PricesRemote.GetExchangeRate(Symbol, BaseCurrency, dateRequest)
    End Function

    Public Function AccountCompanyPrices(ByVal AccountNumber As String, ByVal Symbol As String) As FxBPricesInterfaces.ICompanyPrices Implements IBTConnector.AccountCompanyPrices
        ' PricesRemote must actually be a CPricesRemote, or the cast throws InvalidCastException.
        Return CType(PricesRemote, FxBPrices.CPricesRemote).AccountCompanyPrices(AccountNumber, Symbol)
    End Function

    ''' <summary>
    ''' Statistics are recorded first; a fatal exception then also disconnects the remoting client,
    ''' passing False.
    ''' </summary>
    Public Sub RecordException(ByVal ScreenName As String, ByVal exMessage As String, ByVal Fatal As Boolean)
        If m_Stats IsNot Nothing Then
            m_Stats.RecordException(ScreenName, exMessage, Fatal)
        End If
        If Fatal Then
            If m_btRemote IsNot Nothing Then
                m_btRemote.Disconnect(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Failures while recording are logged and not rethrown, so timing problems never reach the
    ''' caller.
    ''' </summary>
    Public Sub RecordTiming(ByVal ScreenName As String, ByVal Category As String, ByVal Variable As String, ByVal Label As String, ByVal Time_ms As Integer)
        If m_Stats IsNot Nothing Then
            Try
                m_Stats.RecordTiming(ScreenName, Category, Variable, Label, Time_ms)
            Catch ex As Exception
                LogException("" & Category & "", ex, ElsymLogger.LogLevel.Normal)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The interval becomes whole milliseconds through CInt; an interval longer than
    ''' Integer.MaxValue milliseconds overflows into the Catch and is logged, and an end before the
    ''' start gives a negative time.
    ''' </summary>
    Public Sub RecordTiming(ByVal ScreenName As String, ByVal Category As String, ByVal Variable As String, ByVal Label As String, ByVal dateStart As DateTime, ByVal dateEnd As DateTime)
        Try
            RecordTiming(ScreenName, Category, Variable, Label, CInt(dateEnd.Subtract(dateStart).TotalMilliseconds))
        Catch ex As Exception
            LogException("" & Category & "", ex, ElsymLogger.LogLevel.Normal)
        End Try
    End Sub

    Public Sub RecordScreenView(ByVal ScreenName As String, ByVal Width As Integer, ByVal Height As Integer)
        If m_Stats IsNot Nothing Then
            m_Stats.RecordScreenView(ScreenName, Width, Height)
        End If
    End Sub

    Public Sub RecordEvent(ByVal ScreenName As String, ByVal Category As String, ByVal Action As String, ByVal Label As String, ByVal Value As Integer)
        If m_Stats IsNot Nothing Then
            m_Stats.RecordEvent(ScreenName, Category, Action, Label, Value)
        End If
    End Sub

    ''' <summary>
    ''' Same as the overload below with no cut time (Nothing).
    ''' </summary>
    Public Function AccountOptionQuote(ByVal AccountNumber As String, ByVal Symbol As String, ByVal ExpirationDate As DateTime, ByVal Strike As Double, ByVal isPut As Boolean, ByVal Strategy As BridgeTraderInterfaces.OptionStrategies, ByVal Barrier As Double) As FxBPricesInterfaces.IOptionQuote Implements IBTConnector.AccountOptionQuote
        Return AccountOptionQuote(AccountNumber, Symbol, ExpirationDate, Nothing, Strike, isPut, Strategy, Barrier)
    End Function

    Public Function AccountOptionQuote(ByVal AccountNumber As String, ByVal Symbol As String, ByVal ExpirationDate As DateTime, ByVal CutTime As Nullable(Of TimeSpan), ByVal Strike As Double, ByVal isPut As Boolean, ByVal Strategy As BridgeTraderInterfaces.OptionStrategies, ByVal Barrier As Double) As FxBPricesInterfaces.IOptionQuote Implements IBTConnector.AccountOptionQuote
        ' isPut True maps to fxbPut and anything else to fxbCall.
        Dim optionType As FxBPricesInterfaces.fxbOptionType
        If isPut Then
            optionType = FxBPricesInterfaces.fxbOptionType.fxbPut
        Else
            optionType = FxBPricesInterfaces.fxbOptionType.fxbCall
        End If
        Return modBridgeTraderHelper.GetOptionQuote(CType(m_PricesRemote, FxBPrices.CPricesRemote), AccountNumber, Symbol, ExpirationDate, CutTime, optionType, Strike, Nothing, Strategy, Barrier)
    End Function

    Private Sub QuoteCancel(ByVal ClientOrdersID As Guid) Implements BridgeTraderInterfaces.IBridgeTrader.QuoteCancel
        m_btRemote.CancelQuote(ClientOrdersID)
    End Sub

    Private Sub QuoteRequest(ByVal orders As BridgeTraderInterfaces.IOrders) Implements BridgeTraderInterfaces.IBridgeTrader.QuoteRequest
        ' The typed Nothing sends the call to the two-argument overload, so a request without
        ' options uses the same path as one with options.
        QuoteRequest(orders, CType(Nothing, System.Collections.Hashtable))
    End Sub

    Private Sub QuoteRequest(ByVal orders As BridgeTraderInterfaces.IOrders, ByVal QuoteRequestOptions As System.Collections.Hashtable) Implements BridgeTraderInterfaces.IBridgeTrader.QuoteRequest
        m_btRemote.RequestQuote(orders, QuoteRequestOptions)
    End Sub

    ''' <summary>
    ''' Timing comes from the Performance fields on COrders, so e.Orders must be a COrders; the
    ''' Finally block makes sure subscribers are notified even when that cast or the timing call
    ''' fails.
    ''' </summary>
    Friend Sub OnQuoteResponse(ByRef e As BridgeTraderInterfaces.QuoteResponseEventArgs)
        Try
            RecordTiming("", "", CType(e.Orders, COrders).PerformanceVariable, CType(e.Orders, COrders).PerformanceLabel, CType(e.Orders, COrders).PerformanceStart, DateTime.UtcNow)
        Catch ex As Exception
            LogException("", ex, ElsymLogger.LogLevel.Normal)
        Finally
            modBridgeTraderHelper.ProcessDelegate(InternalQuoteResponseEvent, New Object() {Me, e})
        End Try
    End Sub

    Friend Sub OnQuoteStatus(ByRef e As BridgeTraderInterfaces.QuoteRequestStatusEventArgs)
        ' Passes this instance as the sender, together with the status arguments, to
        ' ProcessDelegate to notify subscribers.
        modBridgeTraderHelper.ProcessDelegate(QuoteRequestStatusEvent, New Object() {Me, e})
    End Sub
End Class
