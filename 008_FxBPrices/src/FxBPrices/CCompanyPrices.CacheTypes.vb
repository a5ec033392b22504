' Declares the cache types nested in CCompanyPrices: an account cache whose reset methods clear
' its state under one shared lock, a CacheState holding three dictionaries, value-compared keys
' for those dictionaries, and small holder types. The reset methods chain: ResetAll calls
' ResetQuotes and ReleaseSnapshot, and each of these ends with MarkRefreshed. These nested calls
' take SyncRoot again while already holding it, which works because SyncLock is re-entrant for the
' same thread. ContractKey and AccountKey override Equals and GetHashCode, so separately built
' keys with equal fields find the same dictionary entry.
#Region "Option Definition"

Option Explicit On
Option Strict On

#End Region

#Region "Imports"

Imports FxBPricesInterfaces

#End Region

Namespace FxBPrices
    Partial Public Class CCompanyPrices
        Implements FxBPricesInterfaces.ICompanyPrices, IDisposable

        Friend Delegate Sub CacheRefreshHandler()

        Partial Private Class AccountCache
            ''' <summary>
            ''' Clears the retired ids and the name index, then stamps LastRefreshUtc with the
            ''' current UTC time, so every reset path leaves a fresh refresh time.
            ''' </summary>
            Private Sub MarkRefreshed()
                SyncLock SyncRoot
                    RetiredIds = Nothing
                    IdsByName.Clear()
                    LastRefreshUtc = DateTime.UtcNow
                End SyncLock
            End Sub

            ''' <summary>
            ''' Clears only the four quote values; High and Low survive here and are cleared only by
            ''' ResetAll.
            ''' </summary>
            Sub ResetQuotes()
                SyncLock SyncRoot
                    Bid = Nothing
                    Ask = Nothing
                    Last = Nothing
                    Open = Nothing
                    MarkRefreshed()
                End SyncLock
            End Sub

            ''' <summary>
            ''' MarkRefreshed runs several times on this path (inside ResetQuotes, inside
            ''' ReleaseSnapshot and at the end), so LastRefreshUtc ends with the time of the final
            ''' call.
            ''' </summary>
            Sub ResetAll()
                SyncLock SyncRoot
                    ContractStyle = Nothing
                    IsStale = Nothing
                    QuotesByKey.Clear()
                    PendingIds = Nothing
                    ExpiredIds = Nothing
                    ResetQuotes()
                    High = Nothing
                    Low = Nothing
                    Version = Nothing
                    FeedType = Nothing
                    IsLoaded = Nothing
                    PricesById = Nothing
                    ReleaseSnapshot()
                    MarkRefreshed()
                End SyncLock
            End Sub

            ''' <summary>
            ''' Drops the reference to _rateCache, so the next use of that field sees Nothing.
            ''' </summary>
            Sub ReleaseSnapshot()
                SyncLock SyncRoot
                    _rateCache = Nothing
                    MarkRefreshed()
                End SyncLock
            End Sub

        End Class

        Friend Class PriceEntry
            Public PricesSettings As IPricesSettings

            Public FetchedAt As Date

            Public ExpiresAt As Date

            Public UpdatedAt As Date
        End Class

        ''' <summary>
        ''' The constructor creates all three dictionaries and the lock object, so none of them is
        ''' Nothing after construction.
        ''' </summary>
        Private Class CacheState
            Public ContractQuotes As Dictionary(Of AccountKey, COptionQuote.InterestRateTable)

            Public ContractEntries As Dictionary(Of ContractKey, CacheEntry)

            Public FeedInfoById As Dictionary(Of Integer, OptionFeedInfo)

            Public SyncRoot As Object

            Public Sub New()
                ContractQuotes = New Dictionary(Of AccountKey, COptionQuote.InterestRateTable)()
                ContractEntries = New Dictionary(Of ContractKey, CacheEntry)()
                FeedInfoById = New Dictionary(Of Integer, OptionFeedInfo)()
                SyncRoot = New Object()
            End Sub

            ''' <summary>
            ''' Clears the dictionaries inside one lock, so other code that takes SyncRoot never
            ''' sees a partly cleared state.
            ''' </summary>
            Sub ClearCaches()
                SyncLock SyncRoot
                    ContractQuotes.Clear()
                    ContractEntries.Clear()
                    ContractQuotes.Clear()
                    FeedInfoById.Clear()
                End SyncLock
            End Sub

        End Class

        Private Class ContractKey
            Public ReadOnly Strike As Double

            Public ReadOnly Spread As Double

            Public ReadOnly OptionType As fxbOptionType

            Public ReadOnly Expiry As Date

            Public ReadOnly Tenor As Integer

            ''' <summary>
            ''' Missing values become the sentinels -1 for Strike and -99 for Spread, so two keys
            ''' built with Nothing in the same slot compare equal, and so does a key given exactly
            ''' -1 or -99.
            ''' </summary>
            Public Sub New(ByVal maturityTimestamp As Double?, ByVal rate As Double?, ByVal type As fxbOptionType, ByVal maturity As Date, ByVal tenor As Integer)
                Strike = maturityTimestamp.GetValueOrDefault(-1)
                Spread = rate.GetValueOrDefault(-99)
                OptionType = type
                Expiry = maturity
                Me.Tenor = tenor
            End Sub

            Public Overrides Function Equals(ByVal obj As Object) As Boolean
                Return Equals(TryCast(obj, CCompanyPrices.ContractKey))
            End Function

            Public Overloads Function Equals(ByVal swapPrice As ContractKey) As Boolean
                If swapPrice Is Nothing Then Return False
                ' Uses And, not AndAlso, so every field comparison runs. Doubles are compared
                ' exactly, so a NaN Strike makes a key equal only to the very same instance
                ' through the reference check.
                Return If(Object.ReferenceEquals(CType(swapPrice, Object), Me), True, Strike = swapPrice.Strike And Spread = swapPrice.Spread And OptionType = swapPrice.OptionType And Date.Compare(Expiry, swapPrice.Expiry) = 0 And Tenor = swapPrice.Tenor)
            End Function

            Public Overrides Function GetHashCode() As Integer
                ' Combines the same five fields that Equals compares, which keeps equal keys on
                ' equal hashes. With every field hash 0 the result is 17 × 23^5 = 109417831. The
                ' sum is built in a Long and then passed to LongToIntegerNoOverflow for the
                ' Integer result.
                Dim num As Long = 17

                Try
                    num = num * 23 + OptionType.GetHashCode
                    num = num * 23 + Strike.GetHashCode
                    num = num * 23 + Spread.GetHashCode
                    num = num * 23 + Expiry.GetHashCode
                    num = num * 23 + Tenor.GetHashCode
                Catch ex As Exception
                End Try

                Return LongToIntegerNoOverflow(num)
            End Function
        End Class

        ''' <summary>
        ''' Holds the call and put data caches for one contract, with its own lock object. UpdatedAt
        ''' starts at the UTC creation time.
        ''' </summary>
        Friend Class CacheEntry
            Public CallCache As COptionQuote.siteOptionDataCache

            Public PutCache As COptionQuote.siteOptionDataCache

            Public UpdatedAt As Date

            Public SyncRoot As Object

            Public Sub New()
                UpdatedAt = DateTime.UtcNow
                SyncRoot = New Object
            End Sub
        End Class

        Private Class AccountKey
            Public ReadOnly StartId As Integer

            Public ReadOnly EndId As Integer

            Public ReadOnly StartDate As Date

            Public ReadOnly EndDate As Date

            ''' <summary>
            ''' StartDate keeps only the date part of maturity, so two maturities on the same day
            ''' give equal keys. EndDate keeps the full time of lastTradingMomentForQuote.
            ''' </summary>
            Public Sub New(ByVal startId As Integer, ByVal strike As Integer, ByVal maturity As Date, ByVal lastTradingMomentForQuote As Date)
                Me.StartId = startId
                EndId = strike
                StartDate = maturity.Date
                EndDate = lastTradingMomentForQuote
            End Sub

            Public Overrides Function Equals(ByVal obj As Object) As Boolean
                Return Equals(TryCast(obj, CCompanyPrices.AccountKey))
            End Function

            Public Overloads Function Equals(ByVal optionId As CCompanyPrices.AccountKey) As Boolean
                If optionId Is Nothing Then Return False
                ' Follows the same pattern as ContractKey: an instance equals itself by reference,
                ' and otherwise all four fields must match.
                Return If(Object.ReferenceEquals(Me, CType(optionId, Object)), True, StartId = optionId.StartId And EndId = optionId.EndId And System.DateTime.Compare(StartDate, optionId.StartDate) = 0 And System.DateTime.Compare(EndDate, optionId.EndDate) = 0)
            End Function

            Public Overrides Function GetHashCode() As Integer
                Dim num As Long = 17

                Try
                    num = num * 23 + StartId.GetHashCode
                    num = num * 23 + EndId.GetHashCode
                    num = num * 23 + StartDate.GetHashCode
                    num = num * 23 + EndDate.GetHashCode
                Catch ex As Exception

                End Try

                Return LongToIntegerNoOverflow(num)
            End Function
        End Class

        ''' <summary>
        ''' Being a structure, it is copied on assignment. A Bid or Ask of Nothing marks a side with
        ''' no value.
        ''' </summary>
        Private Structure QuotePrices
            Public Bid As Nullable(Of Double)

            Public Ask As Nullable(Of Double)
        End Structure
    End Class
End Namespace
