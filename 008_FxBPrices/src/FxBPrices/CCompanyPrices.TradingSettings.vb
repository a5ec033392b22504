' Exposes option and aggregation trading settings that live in a shared account cache, each loaded
' on first use. Every getter takes the cache's SyncRoot lock, calls LoadOptionContractData or
' LoadIncrements while its backing value is still unset, and then returns that value or a fallback
' default. RefreshPrices and NotifyCallbacks clear or release cached state and then raise the
' optional cache-reset callback so listeners can react. ParseFeedIds turns a list of text feed ids
' into integers.
Imports FxBPricesInterfaces

Namespace FxBPrices
Partial Public Class CCompanyPrices
#Region "Variables"
    ''' <summary>
    ''' Optional callback raised after the cache is reset or released; Nothing means no listener is
    ''' attached.
    ''' </summary>
    Private _cachesResetHandler As CacheRefreshHandler
#End Region
#Region "Refresh"
    ''' <summary>
    ''' Clears the account cache's quotes and the price cache before notifying, so handlers that
    ''' read prices trigger fresh loads instead of getting old entries.
    ''' </summary>
    Private Sub RefreshPrices()
        _accountCache.ResetQuotes()
        ' _prices must be a CPrices instance here, or DirectCast throws InvalidCastException.
        DirectCast(_prices, CPrices).ClearCache()
        ' Copying the delegate to a local keeps the null check and the call on the same instance,
        ' even if another thread changes the field in between.
        Dim handler As CacheRefreshHandler = _cachesResetHandler
        If handler IsNot Nothing Then
            handler.Invoke()
        End If
    End Sub

    Private Sub NotifyCallbacks()
        ' Unlike RefreshPrices, quotes and the price cache stay intact; only the snapshot is
        ' released before listeners are notified.
        _accountCache.ReleaseSnapshot()
        Dim handler As CacheRefreshHandler = _cachesResetHandler
        If handler IsNot Nothing Then
            handler.Invoke()
        End If
    End Sub
#End Region
#Region "CommonProperties"
    Friend ReadOnly Property ValidateExpirationWeekday As Boolean
        Get
            ' Holding SyncRoot across both the check and the load means only one thread runs the
            ' loader for an unset value; the others wait and then read what it loaded.
            SyncLock _accountCache.SyncRoot
                If Not _accountCache.IsStale.HasValue Then LoadOptionContractData()
                ' If the value is still unset after loading, the property reports True.
                Return _accountCache.IsStale.GetValueOrDefault(True)
            End SyncLock
        End Get
    End Property

    Friend ReadOnly Property DefaultContractStyle As OptionContractStyle
        Get
            SyncLock _accountCache.SyncRoot
                If Not _accountCache.ContractStyle.HasValue Then LoadOptionContractData()
                ' Falls back to the enum's zero value when loading set no style.
                Return _accountCache.ContractStyle.GetValueOrDefault()
            End SyncLock
        End Get
    End Property

    Friend ReadOnly Property AllowOneOfOfRangeMaxDTE As Integer
        Get
            SyncLock _accountCache.SyncRoot
                If Not _accountCache.Version.HasValue Then LoadOptionContractData()
                Return _accountCache.Version.GetValueOrDefault()
            End SyncLock
        End Get
    End Property

    Friend ReadOnly Property AggregateModelsType As AggregateFeedType
        Get
            SyncLock _accountCache.SyncRoot
                If Not _accountCache.FeedType.HasValue Then LoadOptionContractData()
                Return _accountCache.FeedType.GetValueOrDefault()
            End SyncLock
        End Get
    End Property

    Friend ReadOnly Property AggregateFeedsWeights As Dictionary(Of Integer, Double)
        Get
            SyncLock _accountCache.SyncRoot
                If _accountCache.PricesById Is Nothing Then LoadOptionContractData()
                ' Returns the cache's own dictionary, so a caller's changes alter the shared cache
                ' and happen outside the lock.
                Return _accountCache.PricesById
            End SyncLock
        End Get
    End Property

    Friend ReadOnly Property AggregateShowDepth As Boolean
        Get
            SyncLock _accountCache.SyncRoot
                If Not _accountCache.IsLoaded.HasValue Then LoadOptionContractData()
                ' Reports False when the value is still unset after loading.
                Return _accountCache.IsLoaded.GetValueOrDefault(False)
            End SyncLock
        End Get
    End Property

#End Region
#Region "OptionTradingFacets"
    Friend ReadOnly Property OptionBidIncrement As Double
        Get
            SyncLock _accountCache.SyncRoot
                ' These increments come from LoadIncrements rather than LoadOptionContractData; a
                ' value still unset after loading yields 0.
                If Not _accountCache.Bid.HasValue Then LoadIncrements()
                Return _accountCache.Bid.GetValueOrDefault()
            End SyncLock
        End Get
    End Property

    Friend ReadOnly Property OptionAskIncrement As Double
        Get
            SyncLock _accountCache.SyncRoot
                If Not _accountCache.Ask.HasValue Then LoadIncrements()
                Return _accountCache.Ask.GetValueOrDefault()
            End SyncLock
        End Get
    End Property

    Friend ReadOnly Property SpotBidIncrement As Double
        Get
            SyncLock _accountCache.SyncRoot
                If Not _accountCache.Last.HasValue Then LoadIncrements()
                Return _accountCache.Last.GetValueOrDefault()
            End SyncLock
        End Get
    End Property

    Friend ReadOnly Property SpotAskIncrement As Double
        Get
            SyncLock _accountCache.SyncRoot
                If Not _accountCache.Open.HasValue Then LoadIncrements()
                Return _accountCache.Open.GetValueOrDefault()
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Max volatility check
    ''' </summary>
    Friend ReadOnly Property MaxVolatility As Double
        Get
            SyncLock _accountCache.SyncRoot
                If Not _accountCache.High.HasValue Then LoadOptionContractData()
                ' An unset limit means Double.MaxValue, so any volatility passes a comparison
                ' against it.
                Return _accountCache.High.GetValueOrDefault(Double.MaxValue)
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Max volatility multiple of atm
    ''' </summary>
    Friend ReadOnly Property MaxVolatilityMultipleOfAtm As Double
        Get
            SyncLock _accountCache.SyncRoot
                If Not _accountCache.Low.HasValue Then LoadOptionContractData()
                ' The fallback is Integer.MaxValue widened to Double, about 2.1 billion, far below
                ' the Double.MaxValue fallback above.
                Return _accountCache.Low.GetValueOrDefault(Integer.MaxValue)
            End SyncLock
        End Get
    End Property

#End Region
#Region "ParseFeedIds"
    ''' <summary>
    ''' Nothing yields an empty list, and entries that do not parse as Integer are skipped, so
    ''' {"12","x","7"} gives [12, 7].
    ''' </summary>
    Private Function ParseFeedIds(ByRef r As ArrayList) As List(Of Integer)
        Dim tmpRet As New List(Of Integer)

        If Not r Is Nothing Then
            Dim feedID As Integer

            For Each feedIDString As String In r
                If Integer.TryParse(feedIDString, feedID) Then
                    tmpRet.Add(feedID)
                End If
            Next
        End If

        Return tmpRet
    End Function
#End Region
#Region "AllowFixedInterpolationFeedIDs"
    Friend ReadOnly Property AllowFixedInterpolationFeedIDs As List(Of Integer)
        Get
            SyncLock _accountCache.SyncRoot
                ' Only Nothing triggers the load; an empty list loaded earlier is returned without
                ' reloading.
                If _accountCache.PendingIds Is Nothing Then LoadOptionContractData()
                Return _accountCache.PendingIds
            End SyncLock
        End Get
    End Property
#End Region

#Region "DenyAnyInterpolationFeedIDs"
    Friend ReadOnly Property DenyAnyInterpolationFeedIDs As List(Of Integer)
        Get
            SyncLock _accountCache.SyncRoot
                ' Follows the same lazy rule, and the returned list is the shared cached instance.
                If _accountCache.ExpiredIds Is Nothing Then LoadOptionContractData()
                Return _accountCache.ExpiredIds
            End SyncLock
        End Get
    End Property
#End Region

End Class
End Namespace
