' Holds the data objects an option quote uses while pricing: curve inputs with per-quote days to
' expiry, spot price levels, a per-type book of feed prices, and a premium that can be widened or
' narrowed around its intrinsic value. CurveSnapshot bundles the market inputs, and
' InterpolationSettings wraps one and precomputes a PricingContextView for each of its quotes.
' siteOptionDataCache ties a premiumCache, an OptionPriceBook, volatility and delta caches and an
' InterpolationSettings together, and reads its strike, forward, premium and underlying rate
' through them. priceDataLevels reuses one shared instance, kept in modSharedFunctions, whenever
' it would carry no data.
#Region "Imports"

Imports System.Collections.Generic

Imports FXBI = FxBPricesInterfaces
#End Region

Namespace FxBPrices
Partial Public Class COptionQuote

#Region "Parts"
    Partial Friend Class PricingContextView
        ''' <summary>
        ''' Pairs one quote's calendar context with its fractional day count to expiry, as computed
        ''' by InterpolationSettings.
        ''' </summary>
        Public Sub New(ByRef r As CalendarContext, ByVal x As Double)
            Quote = r
            DaysToExpiry = x
        End Sub
    End Class
    ''' <summary>
    ''' Bundles the market inputs for one pricing pass; the fields cannot be reassigned, but the
    ''' Quotes list they point to can still be changed by whoever holds it.
    ''' </summary>
    Friend Class CurveSnapshot
        Public Sub New(ByVal r As List(Of CalendarContext), ByVal x As DateTime, ByVal y As InterpolationMode, ByVal [as] As InterestRates, ByVal by As CFXCalendar.dteDayCache, ByVal dh As Double, ByVal di As CFXCalendar.dteDayCache)
            Quotes = r
            ValueDate = x
            MarketData = y
            Rates = [as]
            DayCache = by
            SpotRate = dh
            SettlementDayCache = di
        End Sub
        Public ReadOnly Quotes As List(Of CalendarContext)
        Public ReadOnly ValueDate As DateTime
        Public ReadOnly MarketData As InterpolationMode
        Public ReadOnly Rates As InterestRates
        Public ReadOnly DayCache As CFXCalendar.dteDayCache
        Public ReadOnly SettlementDayCache As CFXCalendar.dteDayCache
        Public ReadOnly SpotRate As Double
    End Class
    Friend Class InterpolationSettings
        ''' <summary>
        ''' Day counts run from y to each quote's expiration date, and y need not equal the
        ''' snapshot's ValueDate.
        ''' </summary>
        Public Sub New(ByVal r As CurveSnapshot, ByVal x As CFXCalendar.dteDayCache, ByVal y As DateTime)
            Context = r
            ' Leaves Entries as Nothing when there are no quotes, so any caller must check Entries
            ' before iterating it.
            If (r.Quotes Is Nothing) Then Exit Sub
            Entries = New List(Of PricingContextView)
            For Each oqt As CalendarContext In r.Quotes
                Entries.Add(
                New PricingContextView(oqt, CFXCalendar.DaysFractional(y, oqt.Settings.ExpirationDate))
                )
            Next
        End Sub
        ''' <summary>
        ''' These properties read through to the wrapped snapshot, so they reflect whatever
        ''' CurveSnapshot was passed in.
        ''' </summary>
        Public ReadOnly Property SpotRate() As Double
            Get
                Return Context.SpotRate
            End Get
        End Property
        Public ReadOnly Property MarketData() As InterpolationMode
            Get
                Return Context.MarketData
            End Get
        End Property
        Public ReadOnly Property Rates() As InterestRates
            Get
                Return Context.Rates
            End Get
        End Property
        Public ReadOnly Property DayCache() As CFXCalendar.dteDayCache
            Get
                Return Context.DayCache
            End Get
        End Property
        Public ReadOnly Property ValueDate() As DateTime
            Get
                Return Context.ValueDate
            End Get
        End Property
        Private Context As CurveSnapshot
        Public ReadOnly Entries As List(Of PricingContextView)
    End Class
    Public Class priceDataLevels
        Private Sub New(ByRef r As CPrices.spotPriceCacheBase, ByVal x As Double, ByRef y As System.Exception)
            TraderValue = x
            SpotCache = r
            Exception = y
        End Sub
        ''' <summary>
        ''' Returns the shared empty instance only when the spot cache is missing or all zero, the
        ''' trader price is zero and there is no exception; any other input gets a new instance.
        ''' </summary>
        Public Shared Function Create(ByRef base As CPrices.spotPriceCacheBase, ByVal trader As Double, ByRef Exception As System.Exception) As priceDataLevels
            ' The non-short-circuit And is reached only after OrElse has ruled out a Nothing base,
            ' so reading its members here cannot fail on Nothing.
            If (base Is Nothing) OrElse (base.Core = 0 And base.Raw = 0 And base.SiteRaw = 0) Then
                If (trader = 0) AndAlso (Exception Is Nothing) Then
                    ' The shared instance is created on the first empty request and then reused,
                    ' so every empty result is the same object.
                    If (modSharedFunctions.PriceLevels Is Nothing) Then
                        modSharedFunctions.PriceLevels = New priceDataLevels(base, trader, Exception)
                    End If
                    Return modSharedFunctions.PriceLevels
                End If
            End If
            Return New priceDataLevels(base, trader, Exception)
        End Function
        Public ReadOnly Property Trader() As Double
            Get
                ' Double.MinValue marks an unset trader price, but the constructor always
                ' overwrites it, so Trader falls back to Core only when a caller passes
                ' Double.MinValue.
                If (TraderValue <> Double.MinValue) Then
                    Return TraderValue
                End If
                Return Core
            End Get
        End Property
        Public ReadOnly Property Core() As Double
            Get
                ' With no spot cache, Core and Raw echo the trader value, so an instance built
                ' from a trader price alone reports that price at every level.
                If (SpotCache Is Nothing) Then
                    Return TraderValue
                End If
                Return SpotCache.Core
            End Get
        End Property
        Public ReadOnly Property Raw() As Double
            Get
                If (SpotCache Is Nothing) Then
                    Return TraderValue
                End If
                Return SpotCache.Raw
            End Get
        End Property
        Private TraderValue As Double = Double.MinValue
        Private SpotCache As CPrices.spotPriceCacheBase
        Public ReadOnly Exception As System.Exception = Nothing
    End Class
    ''' <summary>
    ''' Looks up option prices by price type from a feed-specific dictionary, and falls back to a
    ''' single spot value when it has no dictionary.
    ''' </summary>
    Friend Class OptionPriceBook
        Public Sub New(ByRef r As Dictionary(Of FXBI.PriceValueTypes, CPrices.PriceCacheEntry), _
                       ByVal x As FxBPricesInterfaces.fxbOptionType, _
                       ByRef y As OptionFeedInfo, ByVal [as] As Double)
            PriceValues = r
            OptionType2 = x
            FeedInfo = y
            SpotValue = [as]
        End Sub
        Private PriceValues As Dictionary(Of FXBI.PriceValueTypes, CPrices.PriceCacheEntry)
        Private FeedInfo As OptionFeedInfo
        Private OptionType2 As FXBI.fxbOptionType
        Friend ReadOnly Property MidPrice() As Double
            Get
                ' Averages both sides after the put/call swap in PriceFor; with a trader feed and
                ' sides of 1.10 and 1.12 this gives 1.11.
                Return (PriceFor(FXBI.PriceValueTypes.commitable) + _
                PriceFor(FXBI.PriceValueTypes.indicative)) / 2.0F
            End Get
        End Property
        Friend Default ReadOnly Property Value(ByVal r As FXBI.PriceValueTypes) As Double
            Get
                ' Unlike PriceFor, this indexer neither swaps sides nor looks at the feed, and a
                ' price type missing from the dictionary throws KeyNotFoundException.
                If (PriceValues Is Nothing) Then Return SpotValue
                Return PriceValues(r).Price
            End Get
        End Property
        Friend Function PriceFor(ByVal r As FXBI.PriceValueTypes) As Double
            If (PriceValues Is Nothing) Then Return SpotValue
            Dim priceType As FXBI.PriceValueTypes
            ' Any non-call option reads the opposite side, commitable against indicative and the
            ' two site types against each other; other types pass through unchanged.
            If (OptionType2 <> FXBI.fxbOptionType.Call) Then
                Select Case r
                    Case FXBI.PriceValueTypes.commitable
                        priceType = FXBI.PriceValueTypes.indicative
                    Case FXBI.PriceValueTypes.indicative
                        priceType = FXBI.PriceValueTypes.commitable
                    Case FXBI.PriceValueTypes.indicativeSite
                        priceType = FXBI.PriceValueTypes.commitableSite
                    Case FXBI.PriceValueTypes.commitableSite
                        priceType = FXBI.PriceValueTypes.indicativeSite
                    Case Else
                        priceType = r
                End Select
            Else
                priceType = r
            End If
            Dim value As Double
            ' The feed type decides which field is read: trader feeds use Price, and raw or
            ' site-raw feeds use Raw2.
            If (FeedInfo.Type = FXBI.FeedTypes.trader) Then
                value = PriceValues(priceType).Price
            ElseIf (FeedInfo.Type = FXBI.FeedTypes.raw Or FeedInfo.Type = FXBI.FeedTypes.siteRaw) Then
                value = PriceValues(priceType).Raw2
            ElseIf (r = FXBI.PriceValueTypes.commitable Or r = FXBI.PriceValueTypes.indicative) Then
                If (FeedInfo.Type = FXBI.FeedTypes.core) Then
                    value = (PriceValues(FXBI.PriceValueTypes.commitable).Core2 + PriceValues(FXBI.PriceValueTypes.indicative).Core2) / 2
                Else
                    value = (PriceValues(FXBI.PriceValueTypes.commitable).Raw2 + PriceValues(FXBI.PriceValueTypes.indicative).Raw2) / 2
                End If
            Else
                ' For any remaining price type, Raw2 is the default and is replaced by Core2 on a
                ' core feed.
                value = PriceValues(priceType).Raw2
                If (FeedInfo.Type = FXBI.FeedTypes.core) Then value = PriceValues(priceType).Core2
            End If
            Return value
        End Function
        Private SpotValue As Double
    End Class
    Public Class premiumCache
        Public Sub New(ByVal r As Double, ByVal x As Double, ByVal y As Double, ByVal [as] As FXBI.fxbOptionType, ByVal by As FXBI.PriceValueTypes)
            BasePremium = r
            OptionType = [as]
            PriceType = by
            ForwardRate2 = x
            [Strike] = y
        End Sub
        Friend Default ReadOnly Property premium(ByVal r As Double) As Double
            Get
                ' A zero adjustment returns the stored premium as is, without recomputing it
                ' around the intrinsic value.
                If (r = 0) Then Return BasePremium
                ' Indicative prices move the premium up for a positive r and every other price
                ' type moves it down, so the two sides spread apart.
                If Not (PriceType = FXBI.PriceValueTypes.indicative Or PriceType = FXBI.PriceValueTypes.indicativeSite) Then
                    r = -1 * r
                End If
                ' Scales only the time value by r/2 percent: a premium of 0.05 with a forward
                ' intrinsic of 0.02 and r = 10 gives 0.0515 on indicative and 0.0485 on
                ' commitable.
                Return (BasePremium - ForwardIntrinsicValue) * (1 + r / 200) + ForwardIntrinsicValue
            End Get
        End Property
        Friend ReadOnly Property ForwardIntrinsicValue() As Double
            Get
                Return IntrinsicValueAt(ForwardRate2)
            End Get
        End Property
        Friend Function IntrinsicValueAt(ByVal r As Double) As Double
            Dim x As Double = 0
            ' Only Put uses strike minus rate; calls and any other option type use rate minus
            ' strike.
            If (OptionType = FXBI.fxbOptionType.Put) Then
                x = Strike - r
            Else
                x = r - Strike
            End If
            ' Written as Not (x >= 0) so that a NaN result is also clamped to zero, along with
            ' negative values.
            If Not (x >= 0) Then x = 0
            Return x
        End Function
        Private BasePremium As Double
        Friend ReadOnly PriceType As FXBI.PriceValueTypes
        Friend ReadOnly ForwardRate2 As Double
        Public ReadOnly [Strike] As Double
        Public ReadOnly OptionType As FxBPricesInterfaces.fxbOptionType
    End Class
    Partial Public Class siteOptionDataCache
        Friend Sub New(ByRef r As premiumCache, _
        ByRef [as] As OptionFeedInfo, ByRef y As volCache, ByVal time As DateTime, _
        ByRef by As InterestRates, ByRef dh As Exception, _
        ByRef x As InterpolationSettings, ByRef vct As valueCache, ByRef vcp As OptionPriceBook)
            Premiums = r
            feedInfoUsed = [as]
            VolatilityCache = y
            ' A missing volatility cache is replaced by the shared one in modSharedFunctions, so
            ' volatility returns Nothing only if that one is also Nothing.
            If (VolatilityCache Is Nothing) Then
                VolatilityCache = modSharedFunctions.VolCache
            End If
            OptionDate = time
            interestRates = by
            exception = dh
            PricingView = x
            DeltaCache = vct
            PriceBook = vcp
        End Sub
        Public ReadOnly Property volatility() As volCache
            Get
                Return VolatilityCache
            End Get
        End Property
        Public ReadOnly Property delta() As valueCache
            Get
                Return DeltaCache
            End Get
        End Property
        Public ReadOnly exception As Exception
        Friend ReadOnly Property ForwardRate() As Double
            Get
                Return Premiums.ForwardRate2
            End Get
        End Property
        Friend Default ReadOnly Property premium(ByVal r As Double) As Double
            Get
                Return Premiums(r)
            End Get
        End Property
        Friend ReadOnly Property ForwardIntrinsicValue() As Double
            Get
                Return Premiums.ForwardIntrinsicValue
            End Get
        End Property
        ''' <summary>
        ''' Measured against the current underlying rate, whereas ForwardIntrinsicValue uses the
        ''' forward rate stored in the premium cache.
        ''' </summary>
        Friend ReadOnly Property SpotIntrinsicValue() As Double
            Get
                Return Premiums.IntrinsicValueAt(underlyingRate)
            End Get
        End Property
        Public ReadOnly Property Strike() As Double
            Get
                Return Premiums.Strike
            End Get
        End Property
        Friend ReadOnly Property underlyingRate() As Double
            Get
                ' Uses the price book's indexer, so it reads the Price field of the premium's own
                ' price type with no put/call swap and no feed selection.
                Return PriceBook.Value(priceTypeForSort)
            End Get
        End Property
        Public ReadOnly Property priceTypeForSort() As FxBPricesInterfaces.PriceValueTypes
            Get
                Return Premiums.PriceType
            End Get
        End Property
        Private Premiums As premiumCache
        Public ReadOnly feedInfoUsed As OptionFeedInfo
        Private VolatilityCache As volCache
        Private DeltaCache As valueCache

        Public ReadOnly interestRates As InterestRates
        Friend ReadOnly OptionDate As DateTime
        Friend ReadOnly PriceBook As OptionPriceBook
        Friend ReadOnly PricingView As InterpolationSettings
    End Class
#End Region

End Class

End Namespace
