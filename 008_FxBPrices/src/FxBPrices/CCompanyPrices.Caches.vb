' Evicts stale cached price data and hands out shared per-contract cache entries. GetOptionPrice
' either finds or creates an entry in the shared contract collection under its lock and stamps it
' as recently used, or returns a fresh entry that is stored nowhere. CleanOldCaches derives a UTC
' cutoff and hands account-level cleanup to CleanAccountCaches, which recurses through nested
' account prices. It then drops shared quotes by creation time and contract entries by last use.
' Each collection is scanned into a key list before removal, so nothing is removed while it is
' being enumerated.
Imports FxBPricesInterfaces
Imports ElsymLogger
Imports System.Text

Namespace FxBPrices
Partial Public Class CCompanyPrices
    Implements ICompanyPrices, IDisposable

    Friend ReadOnly Property AccountCacheResetDate As Date
        Get
            ' Reads under the same lock that CleanAccountCaches holds while it removes account
            ' quotes.
            SyncLock _accountCache.SyncRoot
                Return _accountCache.LastRefreshUtc
            End SyncLock
        End Get
    End Property

    Friend Function GetOptionPrice(ByVal pcNum As Integer, ByVal optionType As fxbOptionType, ByVal expiration As Date, ByVal strike As Double?, ByVal strike2 As Double?) As CacheEntry
        Dim xpCache As CacheEntry = Nothing
        Dim lockObj As Object = Nothing
        Dim expKey As ContractKey = Nothing
        If UseSharedOptionPriceCache Then
            lockObj = _sharedCache.SyncRoot
            SyncLock lockObj
                Dim entry As CacheEntry = Nothing
                ' The same strike, second strike, option type, expiration and pcNum always map to
                ' the same shared entry.
                expKey = New ContractKey(strike, strike2, optionType, expiration, pcNum)
                If Not _sharedCache.ContractEntries.TryGetValue(expKey, entry) Then
                    entry = New CacheEntry
                    _sharedCache.ContractEntries(expKey) = entry
                End If
                ' Stamping UpdatedAt on every lookup keeps entries that are still in use from
                ' falling behind the cutoff in CleanOldCaches.
                entry.UpdatedAt = System.DateTime.UtcNow
                xpCache = entry
            End SyncLock
        Else
            ' An unshared entry is never added to any cache, so cleanup never sees it.
            xpCache = New CacheEntry
        End If

        Return xpCache
    End Function

    Public Function CleanOldCaches(ByVal ageMilliseconds As Double, ByRef Status As String) As Integer
        ' For example, ageMilliseconds of 60000 puts the cutoff one minute before now. A negative
        ' age puts the cutoff in the future, so every entry qualifies.
        Dim cutoff As Date = Date.UtcNow.AddMilliseconds(-1 * ageMilliseconds)
        Dim ExpirationCacheRemoved As Integer = 0

        Dim cacheCount As Integer = 0
        Dim bench As New ElsymLogger.Benchmarker
        bench.Mark("RemoveRareOptionsStart")
        Dim sb As StringBuilder = Nothing
        bench.Mark("RemoveAccountCaches")
        ' CleanAccountCaches creates sb and fills cacheCount, and both are reused when Status is
        ' built.
        ExpirationCacheRemoved = CleanAccountCaches(Me, cutoff, sb, cacheCount)
        bench.Mark("RemovedAccountCaches")

        SyncLock _sharedCache.SyncRoot
            Dim cutoffKeys As New List(Of AccountKey)
            cacheCount += _sharedCache.ContractQuotes.Count
            For Each itm In _sharedCache.ContractQuotes
                bench.Mark("CheckRareKey")
                ' Shared quotes are aged by CreatedUtc, so they expire even if they are read
                ' often.
                If (itm.Value.CreatedUtc < cutoff) Then
                    cutoffKeys.Add(itm.Key)
                End If
                bench.Mark("CheckedRareKey")
            Next
            ExpirationCacheRemoved += cutoffKeys.Count
            For Each key In cutoffKeys
                bench.Mark("RemoveRareKeys")
                _sharedCache.ContractQuotes.Remove(key)
                bench.Mark("RemovedRareKeys")
            Next

            cacheCount += _sharedCache.ContractEntries.Count
            Dim cutoffExpKeys As New List(Of ContractKey)
            For Each itm In _sharedCache.ContractEntries
                bench.Mark("CheckOption")
                If (itm.Value.UpdatedAt < cutoff) Then
                    cutoffExpKeys.Add(itm.Key)
                End If
                bench.Mark("CheckedOption")
            Next
            ExpirationCacheRemoved += cutoffExpKeys.Count
            For Each key In cutoffExpKeys
                bench.Mark("RemovedOptions")
                _sharedCache.ContractEntries.Remove(key)
                bench.Mark("RemovedOptions")
            Next
        End SyncLock

        Dim symName As String = If(Symbol?.SymbolLongName, "")

        bench.Mark("CleanupOptions")
        ' Status is left untouched when nothing was removed, so the caller's existing value
        ' survives.
        If (ExpirationCacheRemoved > 0) Then
            Status = symName & ": " & ExpirationCacheRemoved & ">" & cacheCount & " removed cached options older than " &
                ageMilliseconds & " ms; removed cached Expirations in " & bench.AllTagStats() & "/" & sb.ToString() & ";"
        End If

        Return ExpirationCacheRemoved
    End Function

    ''' <summary>
    ''' The return value is the number of removals for this account plus all nested accounts, found
    ''' recursively. sb and cacheCount are overwritten, not appended to.
    ''' </summary>
    Private Shared Function CleanAccountCaches(ByRef prices As CCompanyPrices, ByVal cutoff As Date, ByRef sb As StringBuilder, ByRef cacheCount As Integer) As Integer
        sb = New StringBuilder
        Dim CacheRemoved As Integer = 0
        Dim bench As New ElsymLogger.Benchmarker
        bench.Mark("Start")

        SyncLock prices._accountCache.SyncRoot
            Dim cutoffKeys As New List(Of COptionQuote.DateOrTextKey)
            ' This is an assignment rather than an addition, so the count starts from this
            ' account's own quotes.
            cacheCount = prices._accountCache.QuotesByKey.Count
            For Each itm In prices._accountCache.QuotesByKey
                bench.Mark("queued")
                If (itm.Value.UpdatedAt < cutoff) Then
                    cutoffKeys.Add(itm.Key)
                End If
                bench.Mark("find cutoff")
            Next

            CacheRemoved += cutoffKeys.Count
            For Each key In cutoffKeys
                bench.Mark("remove")
                prices._accountCache.QuotesByKey.Remove(key)
                bench.Mark("remove old")
            Next
        End SyncLock
        bench.Mark("Start")

        Dim an As String = prices.AccountNumber
        If (an Is Nothing) Then an = "GLOBAL"

        sb.Append("ExpirationsRemoved: " & CacheRemoved & ">" & cacheCount & " in " & an & ": " & Date.UtcNow.Subtract(cutoff).TotalMilliseconds & " ms: " &
            bench.AllTagStats())

        ' The child collection stays locked while each child locks its own account cache, so
        ' children are cleaned one at a time.
        SyncLock CType(prices._accountPrices, ICollection).SyncRoot
            For Each sc As CCompanyPrices In prices._accountPrices.Values
                Dim s As StringBuilder = Nothing
                Dim cx As Integer = 0
                ' For example, if this account removes 3 and two children remove 2 and 1, the
                ' result is 6. Children's counts and text are folded into the caller's totals.
                CacheRemoved += CleanAccountCaches(sc, cutoff, s, cx)
                sb.Append(s)
                cacheCount += cx
            Next
        End SyncLock

        Return CacheRemoved
    End Function

End Class

End Namespace
