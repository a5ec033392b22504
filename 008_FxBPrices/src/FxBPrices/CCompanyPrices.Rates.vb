' Builds and serves a per-company snapshot of liquidity-provider rate settings, and tears down a
' company's price objects and remote event subscriptions. CachedConfigSet copies the provider
' table once in its constructor, stores one rate per provider and feed for four settings, and
' stores minimum and maximum values across eligible providers; its properties then answer only
' from that dictionary. AccountCache creates that set lazily under its SyncRoot so callers on
' different threads share one instance. Dispose releases account prices, settings models and
' prices, resets the caches and detaches the remote handlers when live.
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces

Namespace FxBPrices
Partial Public Class CCompanyPrices
    Implements ICompanyPrices, IDisposable

    Friend Class CachedConfigSet

        ' Methods
        Public Sub New(ByRef r As CCompanyPrices)
            Me._rates = New Dictionary(Of String, Double)
            Dim x As String = Nothing
            Dim y As ISymbol = Nothing
            ' If r is Nothing or ValidateAccount returns False, the dictionary stays empty and
            ' every lookup returns the default that its caller passes. x and y go to
            ' ValidateAccount and then to every configuration read below.
            If If(r IsNot Nothing, r.ValidateAccount(x, y, False), False) Then
                ' The provider table is cloned, so the loops below enumerate this object's own
                ' copy rather than the table held by the remoting client.
                MyClass._liquidityProviders = CType(r._remote.BridgeTraderLink.RemotingClient.LiquidityProviders().Clone, Hashtable)
                Dim enumerator As IEnumerator
                Try
                    enumerator = MyClass._liquidityProviders.Values.GetEnumerator
                    Do While enumerator.MoveNext
                        Dim current As lpRowStruct = CType(enumerator.Current, lpRowStruct)
                        ' Each provider writes four rates keyed by its prefSettingsFeed, each with
                        ' its own fallback. Two providers sharing a feed overwrite each other's
                        ' entries, and Hashtable enumeration order decides which value remains.
                        MyClass.StoreRate(r, x, y, RateKey, current, 0)
                        MyClass.StoreRate(r, x, y, CeilingRateKey, current, 9999999999.0)
                        MyClass.StoreRate(r, x, y, FloorRateKey, current, 0)
                        MyClass.StoreRate(r, x, y, MaximumRateKey, current, 99999999999.0)
                    Loop
                Finally
                    If (TypeOf enumerator Is IDisposable) Then
                        CType(enumerator, IDisposable).Dispose
                    End If
                End Try
                ' The A and B keys are aggregated separately across eligible providers: lowest
                ' values with a fallback of 0, highest values with a fallback of Double.MaxValue.
                MyClass.StoreMinimumRate(r, x, y, LowestRateKeyA, MyClass._liquidityProviders, 0)
                MyClass.StoreMinimumRate(r, x, y, LowestRateKeyB, MyClass._liquidityProviders, 0)
                MyClass.StoreMaximumRate(r, x, y, HighestRateKeyA, MyClass._liquidityProviders, [Double].MaxValue)
                MyClass.StoreMaximumRate(r, x, y, HighestRateKeyB, MyClass._liquidityProviders, [Double].MaxValue)
            End If
        End Sub

        ''' <summary>
        ''' Stores the smallest configured z across eligible providers under MinimumRatePrefix + z.
        ''' Double.MaxValue marks that nothing was found yet. For example, readings of 1.5 and 0.8
        ''' store 0.8.
        ''' </summary>
        Private Sub StoreMinimumRate(ByRef r As CCompanyPrices, ByVal x As String, ByVal y As ISymbol, ByVal z As String, ByRef aa As Hashtable, ByVal u As Double)
            Dim key As String = (MinimumRatePrefix + z)
            Dim num As Double = Double.MaxValue
            Dim enumerator As IEnumerator
            Try
                enumerator = aa.Values.GetEnumerator
                Do While enumerator.MoveNext
                    Dim z0 As lpRowStruct = CType(enumerator.Current, lpRowStruct)
                    ' A provider counts only if txnType is 1 and active, serviceReady and
                    ' dealerEnabled are all nonzero. And evaluates all four tests without
                    ' short-circuiting.
                    If If((z0.txnType = 1) And (z0.active <> 0) And (z0.serviceReady <> 0) And (z0.dealerEnabled <> 0), True, False) Then
                        ' An eligible provider with no configured value contributes the default 0,
                        ' and that 0 then becomes the minimum.
                        Dim num2 As Double = r.GetConfigurationDouble(x, y, z, z0.lpID.ToString, 0, New DateTime(3155280480000000000L))
                        If (num2 < num) Then
                            num = num2
                        End If
                    End If
                Loop
            Finally
                If (TypeOf enumerator Is IDisposable) Then
                    CType(enumerator, IDisposable).Dispose
                End If
            End Try
            ' With no eligible provider, num is still the sentinel and u is stored. A real reading
            ' of exactly Double.MaxValue is also replaced by u.
            If (num = Double.MaxValue) Then
                num = u
            End If
            MyClass._rates(key) = num
        End Sub

        ''' <summary>
        ''' Mirrors StoreMinimumRate with Double.MinValue as the sentinel and MaximumRatePrefix + z
        ''' as the key. For example, readings of 1.5 and 0.8 store 1.5.
        ''' </summary>
        Private Sub StoreMaximumRate(ByRef r As CCompanyPrices, ByVal x As String, ByVal y As ISymbol, ByVal z As String, ByRef aa As Hashtable, ByVal u As Double)
            Dim key As String = (MaximumRatePrefix + z)
            Dim num As Double = Double.MinValue
            Dim enumerator As IEnumerator
            Try
                enumerator = aa.Values.GetEnumerator
                Do While enumerator.MoveNext
                    Dim z0 As lpRowStruct = CType(enumerator.Current, lpRowStruct)
                    If If((z0.txnType = 1) And (z0.active <> 0) And (z0.serviceReady <> 0) And (z0.dealerEnabled <> 0), True, False) Then
                        ' The default here is Double.MaxValue, so one unconfigured eligible
                        ' provider pushes the stored maximum to Double.MaxValue.
                        Dim num2 As Double = r.GetConfigurationDouble(x, y, z, z0.lpID.ToString, Double.MaxValue, New DateTime(3155280480000000000L))
                        If (num2 > num) Then
                            num = num2
                        End If
                    End If
                Loop
            Finally
                If (TypeOf enumerator Is IDisposable) Then
                    CType(enumerator, IDisposable).Dispose
                End If
            End Try
            If (num = Double.MinValue) Then
                num = u
            End If
            MyClass._rates(key) = num
        End Sub

        Private Sub StoreRate(ByRef r As CCompanyPrices, ByVal x As String, ByVal y As ISymbol, ByVal z As String, ByRef aa As lpRowStruct, ByVal u As Double)
            ' The key joins the setting name and the provider's feed with RateKeySeparator. The
            ' feed is text, not the provider id, so different providers on the same feed share a
            ' key.
            Dim key As String = (z + RateKeySeparator + CStr(aa.prefSettingsFeed))
            ' u is returned by the configuration read when the provider has no value, so
            ' unconfigured providers are stored with the same defaults the properties use.
            Dim num As Double = r.GetConfigurationDouble(x, y, z, aa.lpID.ToString, u, New DateTime(3155280480000000000L))
            MyClass._rates(key) = num
        End Sub

        ''' <summary>
        ''' Builds the key from the setting name, LookupKeySeparator and the feed number. For
        ''' example, r = 3 gives RateKey + LookupKeySeparator + "3".
        ''' </summary>
        Private Function LookupRate(ByVal r As Integer, ByVal x As String, ByVal y As Double) As Double
            Dim str As String = (x + LookupKeySeparator + CStr(r))
            Return MyClass.ReadRate(str, y)
        End Function

        ''' <summary>
        ''' Missing keys never throw. The caller's default x is returned instead.
        ''' </summary>
        Private Function ReadRate(ByVal r As String, ByVal x As Double) As Double
            Dim num As Double
            If Not MyClass._rates.TryGetValue(r, num) Then
                num = x
            End If
            Return num
        End Function

        ' Properties
        Default Friend ReadOnly Property Rate(ByVal r As Integer) As Double
            Get
                ' The default indexer returns the base rate for feed r, or 0 when it was never
                ' stored.
                Return MyClass.LookupRate(r, RateKey, 0)
            End Get
        End Property

        Friend ReadOnly Property GetCeilingRate(ByVal r As Integer) As Double
            Get
                ' The fallbacks in these properties match the defaults passed to StoreRate in the
                ' constructor. A missing entry therefore reads the same as an unconfigured
                ' provider.
                Return MyClass.LookupRate(r, CeilingRateKey, 9999999999.0)
            End Get
        End Property

        Friend ReadOnly Property GetMaximumRate(ByVal r As Integer) As Double
            Get
                Return MyClass.LookupRate(r, MaximumRateKey, 99999999999.0)
            End Get
        End Property

        Friend ReadOnly Property GetFloorRate(ByVal r As Integer) As Double
            Get
                Return MyClass.LookupRate(r, FloorRateKey, 0)
            End Get
        End Property

        ''' <summary>
        ''' The bid prefix falls back to 0 and the ask prefix falls back to Double.MaxValue when the
        ''' key is absent.
        ''' </summary>
        Friend Function GetRateWithBidPrefix(ByVal r As String) As Double
            Return MyClass.ReadRate((BidRatePrefix + r), 0)
        End Function

        Friend Function GetRateWithAskPrefix(ByVal r As String) As Double
            Return MyClass.ReadRate((AskRatePrefix + r), [Double].MaxValue)
        End Function

        ' Fields
        Private _rates As Dictionary(Of String, Double)
        ''' <summary>
        ''' Holds the cloned provider table. It is assigned only in the constructor and stays
        ''' Nothing when validation fails.
        ''' </summary>
        Friend ReadOnly _liquidityProviders As Hashtable

    End Class

    Partial Private Class AccountCache
        ' Fields
        Public SyncRoot As Object
        ''' <summary>
        ''' Created on first demand by GetOrCreateRateCache and guarded by SyncRoot.
        ''' </summary>
        Private _rateCache As CachedConfigSet
        ''' <summary>
        ''' Nothing in these nullable fields means the value is not yet known, as distinct from a
        ''' real False or zero.
        ''' </summary>
        Public IsStale As Boolean?
        Public ContractStyle As OptionContractStyle?
        Public PendingIds As List(Of Integer)
        Public ExpiredIds As List(Of Integer)
        Public Bid As Double?
        Public Ask As Double?
        Public Last As Double?
        Public Open As Double?
        Public High As Double?
        Public Low As Double?
        Public QuotesByKey As Dictionary(Of COptionQuote.DateOrTextKey, PriceEntry)
        Public RetiredIds As List(Of Integer)
        Public IdsByName As Dictionary(Of String, List(Of Integer))
        Public Version As Integer?
        Public FeedType As AggregateFeedType?
        Public IsLoaded As Boolean?
        Public PricesById As Dictionary(Of Integer, Double)
        Public LastRefreshUtc As Date

        ' Methods
        Public Sub New()
            MyClass.SyncRoot = New Object
            MyClass._rateCache = Nothing
            MyClass.IsStale = Nothing
            MyClass.ContractStyle = Nothing
            ' The list fields are left Nothing, unlike the dictionaries below, so callers must
            ' check them before use.
            MyClass.PendingIds = Nothing
            MyClass.ExpiredIds = Nothing
            MyClass.Bid = Nothing
            MyClass.Ask = Nothing
            MyClass.Last = Nothing
            MyClass.Open = Nothing
            MyClass.High = Nothing
            MyClass.Low = Nothing
            MyClass.QuotesByKey = New Dictionary(Of COptionQuote.DateOrTextKey, PriceEntry)
            MyClass.IdsByName = New Dictionary(Of String, List(Of Integer))
            MyClass.Version = Nothing
            MyClass.FeedType = Nothing
            MyClass.IsLoaded = Nothing
            ' Stamped with the creation time, so a freshly built cache reports a refresh time
            ' rather than an empty date.
            MyClass.LastRefreshUtc = Date.UtcNow
        End Sub

        ''' <summary>
        ''' Double-checked under SyncRoot, so concurrent first callers build one CachedConfigSet and
        ''' all receive the same instance. Later calls ignore r.
        ''' </summary>
        Public Function GetOrCreateRateCache(ByRef r As CCompanyPrices) As CachedConfigSet
            Dim obj2 As Object = MyClass.SyncRoot
            SyncLock obj2
                If (MyClass._rateCache Is Nothing) Then
                    MyClass._rateCache = New CachedConfigSet(r)
                End If
                Return MyClass._rateCache
            End SyncLock
        End Function

        ''' <summary>
        ''' Takes the same lock as GetOrCreateRateCache, so a reset cannot interleave with cache
        ''' creation.
        ''' </summary>
        Public Sub Reset()
            Dim obj2 As Object = MyClass.SyncRoot
            SyncLock obj2
                MyClass.ResetQuotes()
                MyClass.ResetAll()
            End SyncLock
        End Sub

    End Class

#Region "IDisposable Support"
    ''' <summary>
    ''' Runs the managed cleanup path, then suppresses finalization because that work is already
    ''' done.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._isDisposed Then
            If disposing Then
                If Me._accountPrices IsNot Nothing Then
                    ' Locks the dictionary's SyncRoot while each account's prices are disposed and
                    ' the dictionary is emptied, so other holders of that lock do not see a
                    ' half-cleared collection.
                    SyncLock DirectCast(Me._accountPrices, ICollection).SyncRoot
                        For Each accountPrices As ICompanyPrices In Me._accountPrices.Values
                            CType(accountPrices, IDisposable).Dispose()
                        Next
                        Me._accountPrices.Clear()
                    End SyncLock
                End If
                If Me._settingsModels IsNot Nothing Then
                    CType(Me._settingsModels, IDisposable).Dispose()
                End If
                If Me._prices IsNot Nothing Then
                    CType(Me._prices, IDisposable).Dispose()
                End If
                Me._accountCache.Reset()
                Me._sharedCache.ClearCaches()
                ' Handlers are detached only for live instances, and each detach is skipped when
                ' its remote object is Nothing.
                If Me._isLive Then
                    If Me._remote IsNot Nothing AndAlso Me._remote.Calendar IsNot Nothing Then
                        ' RemoveHandler with a new delegate still matches the one added, because
                        ' delegates on the same target and method compare equal.
                        RemoveHandler CType(Me._remote.Calendar, CFXCalendar).FXDays.DaysReloaded, New CFXDays.DaysReloadedEventHandler(AddressOf ClearFeedCache)
                    End If
                    If Me._remote IsNot Nothing AndAlso Me._remote.BridgeTraderLink IsNot Nothing AndAlso Me._remote.BridgeTraderLink.RemotingClient IsNot Nothing Then
                        RemoveHandler Me._remote.BridgeTraderLink.RemotingClient.ConfigurationEvent, New ConfigurationEventHandler(AddressOf RaiseCachesReset)
                        RemoveHandler Me._remote.BridgeTraderLink.RemotingClient.SpreadsEvent, New SpreadsEventHandler(AddressOf RefreshPrices)
                        RemoveHandler Me._remote.BridgeTraderLink.RemotingClient.LPConfigurationEvent, New LPConfigurationEventHandler(AddressOf NotifyCallbacks)
                    End If
                End If
            End If
            ' References are dropped even when disposing is False, but only on the first call
            ' while _isDisposed is still False.
            Me._accountCache = Nothing
            Me._sharedCache = Nothing
            Me._settingsModels = Nothing
            Me._prices = Nothing
            Me._remote = Nothing
        End If
        Me._isDisposed = True
    End Sub
#End Region

End Class
End Namespace
