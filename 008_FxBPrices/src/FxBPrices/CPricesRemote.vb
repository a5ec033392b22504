Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports FxBRemotingClient

Namespace FxBPrices
    ''' <summary>
    ''' Client of the prices service: symbols, company prices (spot and settings) per symbol and account,
    ''' option quotes priced here from them, price history and pushed updates.
    ''' </summary>
    Public Class CPricesRemote
        Inherits FxBRemotingClient.FxBRemotingClient
        Implements IFxBPricesRemote2

        ''' <summary>Receives the service's pushes and hands them to its client.</summary>
        Private Class PricesSink
            Inherits CallbackSink
            Implements IFxBPricesCallback

            ''' <summary>
            ''' This back-reference lets pushes from the service run the owner's refresh and raise
            ''' its events.
            ''' </summary>
            Private ReadOnly _owner As CPricesRemote

            Public Sub New(owner As CPricesRemote)
                _owner = owner
            End Sub

            ' A failure stays here: the service drops a sink whose call fails.
            Public Sub ReceivedUpdate(symbol As String) Implements IFxBPricesCallback.ReceivedUpdate
                Try
                    _owner.OnReceivedUpdate(symbol)
                Catch ex As Exception
                    ' The logger is read with a null-conditional, so without an ExternalLogger the
                    ' failure is dropped silently.
                    _owner.ExternalLogger?.WriteExceptionEntry("ReceivedUpdate " & symbol, ex, ElsymLogger.LogLevel.Error)
                End Try
            End Sub

            Public Sub SettingsUpdate(symbol As String) Implements IFxBPricesCallback.SettingsUpdate
                Try
                    _owner.OnSettingsUpdate(symbol)
                Catch ex As Exception
                    _owner.ExternalLogger?.WriteExceptionEntry("SettingsUpdate " & symbol, ex, ElsymLogger.LogLevel.Error)
                End Try
            End Sub
        End Class

        ''' <summary>
        ''' This is passed to updateCache with every snapshot recorded into _history.
        ''' </summary>
        Private Const HistoryMinutes As Integer = 60

        Private ReadOnly _connector As IBTConnector
        Private ReadOnly _calendar As IFXCalendar
        Private ReadOnly _sink As PricesSink
        ''' <summary>
        ''' Holds one live CCompanyPrices per short symbol name, matched without regard to case.
        ''' Every access takes a lock on the dictionary.
        ''' </summary>
        Private ReadOnly _prices As New Dictionary(Of String, CCompanyPrices)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _history As New modSharedFunctions.symbolCacheContainer
        ''' <summary>
        ''' Holds per-symbol overrides set through ThrottleSymbolUpdates_ms. A symbol with no entry
        ''' uses ThrottleDefault_ms.
        ''' </summary>
        Private ReadOnly _throttle As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' Holds the UTC time at which ReceivedUpdate was last raised for each symbol, read and
        ''' written under its own lock.
        ''' </summary>
        Private ReadOnly _lastRaised As New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)
        Private _symbols As ISymbolCollection
        Private _clockOffset As TimeSpan
        ''' <summary>
        ''' Starting at MinValue makes the first ServerTime read ask the server.
        ''' </summary>
        Private _clockRead As Date = Date.MinValue

        Public Property AskAboveBidIsMinimumSpread As Boolean
        Public Property ThrottleDefault_ms As Integer

        Public Event ReceivedUpdate(ByVal Symbol As String) Implements IFxBPricesRemote2.ReceivedUpdate
        Public Event SettingsUpdate(ByVal Symbol As String) Implements IFxBPricesRemote2.SettingsUpdate

        ''' <summary>Connects to the first reachable pricing server; an unreachable list is retried on the first call.</summary>
        Public Sub New(ByVal uris As List(Of Uri), ByVal timeout As Integer, ByVal connector As IBTConnector, ByVal calendar As IFXCalendar)
            ' The connector is stored before Connect because SessionKey reads it to supply the
            ' session passed to Connect.
            _connector = connector
            _calendar = calendar
            _sink = New PricesSink(Me)
            Try
                ' A failed connect is only logged. The object is still built, so a failure
                ' surfaces later, on the first service call.
                Connect(uris, timeout, SecurityOptions.Encrypted, CompressionOptions.Compressed, SessionKey)
            Catch ex As Exception
                ExternalLogger?.WriteExceptionEntry("CPricesRemote", ex, ElsymLogger.LogLevel.Error)
            End Try
        End Sub

        Private ReadOnly Property SessionKey As String
            Get
                ' This is Nothing when the connector is not an IBridgeTrader.
                Return BridgeTraderLink?.SessionID
            End Get
        End Property

        Public ReadOnly Property BridgeTraderLink As IBridgeTrader Implements IFxBPricesRemote2.BridgeTraderLink
            Get
                Return TryCast(_connector, IBridgeTrader)
            End Get
        End Property

        Public ReadOnly Property Calendar As IFXCalendar Implements IFxBPricesRemote2.Calendar
            Get
                Return _calendar
            End Get
        End Property

        Private ReadOnly Property IFxBPricesRemote2_HostUsed As String Implements IFxBPricesRemote2.HostUsed
            Get
                Return HostUsed
            End Get
        End Property

        ''' <summary>The server's clock (UTC), read from the server once a minute and run on locally in between.</summary>
        Public ReadOnly Property ServerTime As Date Implements IFxBPricesRemote2.ServerTime
            Get
                If Date.UtcNow.Subtract(_clockRead).TotalSeconds > 60 Then
                    ' The offset is the server time minus local UTC. Example: the server answers
                    ' t+5 s when the local clock reads t, so later reads return local UTC plus 5 s
                    ' until more than 60 s have passed since the last server read.
                    _clockOffset = [Call](Of IFxBPricesService, Date)(Function(s) s.GetServerTime()).Subtract(Date.UtcNow)
                    _clockRead = Date.UtcNow
                End If
                Return Date.UtcNow.Add(_clockOffset)
            End Get
        End Property

        ''' <summary>Least time between two ReceivedUpdate events of a symbol (0: every update).</summary>
        Public Property ThrottleSymbolUpdates_ms(ByVal symbol As String) As Integer
            Get
                Dim v As Integer
                SyncLock _throttle
                    ' A stored 0 raises every update; a missing entry takes the default.
                    If Not _throttle.TryGetValue(symbol, v) Then v = ThrottleDefault_ms
                End SyncLock
                Return v
            End Get
            Set(value As Integer)
                SyncLock _throttle
                    _throttle(symbol) = value
                End SyncLock
            End Set
        End Property

        Public Function GetAllSymbols() As ISymbolCollection Implements IFxBPricesRemote2.GetAllSymbols
            ' _symbols is assigned only after the import finishes, so a failed service call leaves
            ' it Nothing and the next call tries again. Once loaded, the collection is never
            ' reloaded.
            If _symbols Is Nothing Then
                Dim c As ISymbolCollection = New CSymbolCollection
                c.ImportXML([Call](Of IFxBPricesService, String)(Function(s) s.GetSymbols(SessionKey)))
                _symbols = c
            End If
            Return _symbols
        End Function

        Public Function GetConfiguredSymbols() As ISymbolCollection Implements IFxBPricesRemote2.GetConfiguredSymbols
            Return GetAllSymbols()
        End Function

        ''' <summary>The live company prices of a symbol, loaded on first use and kept current by the pushes, under the short name they give (the long name reads the same); each load and refresh is a snapshot of its own GUID.</summary>
        Public ReadOnly Property CompanyPrices(ByVal Symbol As String) As ICompanyPrices Implements IFxBPricesRemote2.CompanyPrices
            Get
                ' The name is normalised through the symbol list, so both spellings map to one
                ' dictionary key. A name the list does not resolve is used as given.
                Symbol = If(GetAllSymbols().Item(Symbol)?.Symbol, Symbol)
                Dim cp As CCompanyPrices = Nothing
                SyncLock _prices
                    If _prices.TryGetValue(Symbol, cp) Then Return cp
                End SyncLock
                ' The service call runs outside the lock, so one slow load does not block other
                ' symbols. Two threads may therefore both load the same symbol.
                cp = New CCompanyPrices(Me, True) With {.ExportOptions = ExportOptionValues.All, .GUID = Guid.NewGuid()}
                cp.ImportXml([Call](Of IFxBPricesService, String)(Function(s) s.GetCompanyPrices(SessionKey, "", Symbol)))
                SyncLock _prices
                    ' When another thread stored the symbol first, its instance is returned and
                    ' this load is discarded, so every caller shares one live object.
                    If _prices.ContainsKey(Symbol) Then Return _prices(Symbol)
                    _prices(Symbol) = cp
                End SyncLock
                ' History is recorded only for the instance that was actually stored.
                modSharedFunctions.updateCache(Symbol, ServerTime, cp.Prices, cp.SettingsModels, _history, HistoryMinutes)
                Return cp
            End Get
        End Property

        Public Function AccountCompanyPrices(ByVal AccountNumber As String, ByVal Symbol As String) As ICompanyPrices
            ' The symbol's live prices are loaded first if needed, then cloned for the account.
            Return CompanyPrices(Symbol).CloneForAccount(AccountNumber)
        End Function

        ''' <summary>Company prices as they stood at a time: from the recent history kept here, else from the server.</summary>
        Public Function GetHistoryPrices(ByVal symbol As String, ByVal dateRequested As Date) As ICompanyPrices Implements IFxBPricesRemote2.GetHistoryPrices
            Dim cp As New CCompanyPrices(Me) With {.GUID = Guid.NewGuid()}
            Dim saved As modSharedFunctions.cacheData = modSharedFunctions.getCache(symbol, dateRequested, _history)
            ' A history hit needs both prices and settings. The new CPrices wraps the stored
            ' snapshot object itself, because PriceData returns the snapshot and not a copy.
            If saved.prices IsNot Nothing AndAlso saved.settings IsNot Nothing Then
                cp.Prices = New CPrices(cp, CType(saved.prices, CPrices).PriceData)
                cp.SettingsModels = saved.settings
            Else
                cp.ImportXml([Call](Of IFxBPricesService, String)(Function(s) s.GetHistoryPrices(SessionKey, symbol, dateRequested)))
            End If
            Return cp
        End Function

        Public Function GetExchangeRate(ByVal Symbol As String, ByVal BaseCurrency As String, ByVal dateRequest As Date) As IPrices Implements IFxBPricesRemote2.GetExchangeRate
            ' Without company prices, SymbolLongName of this result falls back to the symbol.
            Dim p As New CPrices(Nothing)
            p.ImportXml([Call](Of IFxBPricesService, String)(Function(s) s.GetExchangeRate(SessionKey, Symbol, BaseCurrency, dateRequest)))
            Return p
        End Function

        Public Function getTimeSeries(ByVal symbol As String, ByVal period As TimePeriods, ByVal bars As Integer) As ICompanyPricesCollection Implements IFxBPricesRemote2.getTimeSeries
            Dim col As ICompanyPricesCollection = New CCompanyPricesCol(Me, False)
            For Each bar In [Call](Of IFxBPricesService, TimeSeriesBar())(Function(s) s.GetTimeSeries(SessionKey, symbol, period, bars))
                Dim cp As New CCompanyPrices(Me)
                ' Each bar writes its values straight into the snapshot behind a fresh
                ' CCompanyPrices, which relies on cp.Prices being a CPrices.
                Dim snapshot As FxOptionCache.PriceSnapshot = CType(cp.Prices, CPrices).PriceData
                snapshot.Symbol = symbol
                snapshot.QuoteTime = bar.Time
                snapshot(PriceValueTypes.Open) = bar.Open
                snapshot(PriceValueTypes.High) = bar.High
                snapshot(PriceValueTypes.Low) = bar.Low
                snapshot(PriceValueTypes.Close) = bar.Close
                ' Writing the close into Last and Mid as well makes GetPrice for Last, Mid and
                ' Theoretical return the bar's close.
                snapshot(PriceValueTypes.Last) = bar.Close
                snapshot(PriceValueTypes.Mid) = bar.Close
                col.Add(cp)
            Next
            Return col
        End Function

#Region "Option quotes"
        Private Shared Function NewQuote(ByVal cp As ICompanyPrices, ByVal dateRequested As Date?, ByVal strategy As OptionStrategies, ByVal barrier As Double) As COptionQuote
            ' Only KnockOut has its own quote class. Every other strategy gets a plain quote, and
            ' the barrier is ignored.
            If strategy = OptionStrategies.KnockOut Then Return New COptionQuoteKnockout(cp, dateRequested, barrier)
            Return New COptionQuote(cp, dateRequested)
        End Function

        Private Shared Function Quote(ByVal cp As ICompanyPrices, ByVal dateRequested As Date?, ByVal expiry As Date, ByVal optionType As fxbOptionType, ByVal strike As Double, ByVal strategy As OptionStrategies, ByVal barrier As Double) As IOptionQuote
            Dim q As IOptionQuote = NewQuote(cp, dateRequested, strategy, barrier)
            q.ExpirationDate = expiry
            q.OptionType = optionType
            q.StrikePrice = strike
            Return q
        End Function

        Public Function GetOptionQuote(ByVal symbol As String, ByVal tenor As String, ByVal optionType As fxbOptionType, ByVal strike As Double) As IOptionQuote Implements IFxBPricesRemote2.GetOptionQuote
            ' The tenor is set instead of an expiry date, and there is no historical time.
            Dim q As IOptionQuote = New COptionQuote(CompanyPrices(symbol), Nothing)
            q.ExpirationTenor = tenor
            q.OptionType = optionType
            q.StrikePrice = strike
            Return q
        End Function

        Public Function GetOptionQuote(ByVal symbol As String, ByVal expiry As Date, ByVal optionType As fxbOptionType, ByVal strike As Double, Optional ByVal strategy As OptionStrategies = OptionStrategies.Vanilla, Optional ByVal barrier As Double? = Nothing) As IOptionQuote Implements IFxBPricesRemote2.GetOptionQuote
            ' A missing barrier is passed as 0.
            Return Quote(CompanyPrices(symbol), Nothing, expiry, optionType, strike, strategy, barrier.GetValueOrDefault())
        End Function

        Public Function GetHistoryOptionQuote(ByVal symbol As String, ByVal expiry As Date, ByVal optionType As fxbOptionType, ByVal strike As Double, ByVal dateHistory As Date, ByVal strategy As OptionStrategies, ByVal barrier As Double?) As IOptionQuote Implements IFxBPricesRemote2.GetHistoryOptionQuote
            ' The historical prices and dateHistory go together, so the quote is priced as of that
            ' time.
            Return Quote(GetHistoryPrices(symbol, dateHistory), dateHistory, expiry, optionType, strike, strategy, barrier.GetValueOrDefault())
        End Function

        ''' <summary>A quote for an account (its own configuration and spreads), at a past time when one is given.</summary>
        Public Function AccountOptionQuote(ByVal AccountNumber As String, ByVal Symbol As String, ByVal putInd As fxbOptionType, ByVal StrikePrice As Double, ByVal ExpirationDate As Date, Optional ByVal ExpirationTenor As String = Nothing, Optional ByVal DateRequested As Date? = Nothing, Optional ByVal Strategy As OptionStrategies = OptionStrategies.Vanilla, Optional ByVal Barrier As Double = 0) As IOptionQuote
            ' With a date, the historical prices are cloned for the account. Without one, the
            ' clone is taken from the live prices.
            Dim cp As ICompanyPrices = If(DateRequested.HasValue, GetHistoryPrices(Symbol, DateRequested.Value).CloneForAccount(AccountNumber), AccountCompanyPrices(AccountNumber, Symbol))
            Dim q As IOptionQuote = Quote(cp, DateRequested, ExpirationDate, putInd, StrikePrice, Strategy, Barrier)
            ' The tenor is assigned after the expiry date that Quote set, so when given it is the
            ' last expiry setting made.
            If ExpirationTenor IsNot Nothing Then q.ExpirationTenor = ExpirationTenor
            Return q
        End Function

        Private Shared Function Range(ByVal cp As ICompanyPrices, ByVal dateRequested As Date?, ByVal optionType As fxbOptionType) As IOptionQuoteRange
            Dim r As IOptionQuoteRange = New COptionQuoteRange(cp, dateRequested)
            r.OptionType = optionType
            Return r
        End Function

        Public Function GetOptionQuoteRange(ByVal symbol As String, ByVal tenor As String, ByVal optionType As fxbOptionType) As IOptionQuoteRange Implements IFxBPricesRemote2.GetOptionQuoteRange
            Dim r As IOptionQuoteRange = Range(CompanyPrices(symbol), Nothing, optionType)
            r.ExpirationTenor = tenor
            Return r
        End Function

        Public Function GetOptionQuoteRange(ByVal symbol As String, ByVal expiry As Date, ByVal optionType As fxbOptionType) As IOptionQuoteRange Implements IFxBPricesRemote2.GetOptionQuoteRange
            Dim r As IOptionQuoteRange = Range(CompanyPrices(symbol), Nothing, optionType)
            r.ExpirationDate = expiry
            Return r
        End Function

        Public Function GetHistoryOptionQuoteRange(ByVal symbol As String, ByVal expiry As Date, ByVal optionType As fxbOptionType, ByVal dateHistory As Date) As IOptionQuoteRange Implements IFxBPricesRemote2.GetHistoryOptionQuoteRange
            ' Works as the live range does, but over the prices at dateHistory, with that time
            ' passed to the range.
            Dim r As IOptionQuoteRange = Range(GetHistoryPrices(symbol, dateHistory), dateHistory, optionType)
            r.ExpirationDate = expiry
            Return r
        End Function
#End Region

#Region "Pushed updates"
        Public Sub Subscribe(ByVal symbol As String) Implements IFxBPricesRemote2.Subscribe
            ' The sink passed here is where the service delivers ReceivedUpdate and SettingsUpdate
            ' for the symbol.
            [Call](Of IFxBPricesService)(Sub(s) s.Subscribe(SessionKey, symbol, _sink))
        End Sub

        Public Sub Unsubscribe(ByVal symbol As String) Implements IFxBPricesRemote2.Unsubscribe
            [Call](Of IFxBPricesService)(Sub(s) s.Unsubscribe(SessionKey, symbol, _sink))
        End Sub

        ''' <summary>Merges the symbol's new prices into the live company prices and tells the listeners (throttled).</summary>
        Private Sub OnReceivedUpdate(ByVal symbol As String)
            ' Refresh returns True only for symbols already loaded through CompanyPrices, so only
            ' those are throttled. Any other push raises the event every time without a refresh.
            If Refresh(symbol) Then
                Dim now As Date = Date.UtcNow, last As Date
                SyncLock _lastRaised
                    ' The prices are merged before this check, so a dropped event loses no data.
                    ' Example with a 500 ms throttle: pushes at 0, 200 and 600 ms raise events at
                    ' 0 and 600, because 200 < 500 but 600 − 0 ≥ 500.
                    If _lastRaised.TryGetValue(symbol, last) AndAlso now.Subtract(last).TotalMilliseconds < ThrottleSymbolUpdates_ms(symbol) Then Exit Sub
                    _lastRaised(symbol) = now
                End SyncLock
            End If
            RaiseEvent ReceivedUpdate(symbol)
        End Sub

        Private Sub OnSettingsUpdate(ByVal symbol As String)
            ' Unlike price pushes, settings pushes raise their event every time.
            Refresh(symbol)
            RaiseEvent SettingsUpdate(symbol)
        End Sub

        Private Function Refresh(ByVal symbol As String) As Boolean
            Dim cp As CCompanyPrices = Nothing
            SyncLock _prices
                ' A symbol never loaded here causes no service call.
                If Not _prices.TryGetValue(symbol, cp) Then Return False
            End SyncLock
            ' The update merges into the existing object, so references handed out earlier see the
            ' new values.
            cp.ImportXmlMerge([Call](Of IFxBPricesService, String)(Function(s) s.GetCompanyPrices(SessionKey, "", symbol)))
            ' Each refresh is a new snapshot: the readers that cache per snapshot (PricesDataProvider) read it again.
            cp.GUID = Guid.NewGuid()
            ' Each refresh also adds the new state to the recent history that GetHistoryPrices
            ' reads.
            modSharedFunctions.updateCache(symbol, ServerTime, cp.Prices, cp.SettingsModels, _history, HistoryMinutes)
            Return True
        End Function
#End Region

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                Dim symbols As String()
                SyncLock _prices
                    ' The keys are copied inside the lock so that unsubscribing, which calls the
                    ' service, can run after the lock is released.
                    symbols = _prices.Keys.ToArray()
                    For Each cp In _prices.Values
                        cp.Dispose()
                    Next
                    _prices.Clear()
                End SyncLock
                For Each symbol In symbols
                    Try
                        ' Each failure is logged on its own, so one failed unsubscribe does not
                        ' stop the rest.
                        Unsubscribe(symbol)
                    Catch ex As Exception
                        ExternalLogger?.WriteExceptionEntry("CPricesRemote", ex, ElsymLogger.LogLevel.Error)
                    End Try
                Next
                ' Disconnecting the sink after unsubscribing stops any further calls from the
                ' service to this client.
                Runtime.Remoting.RemotingServices.Disconnect(_sink)
            End If
            ' The base class is disposed whether or not disposing is True.
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
