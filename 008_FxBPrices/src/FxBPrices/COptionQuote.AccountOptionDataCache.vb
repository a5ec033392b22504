' Builds per-account option pricing snapshots on top of a shared site-level cache.
' siteOptionDataCache.IsValidQuote checks a quote against the site's option date, pricing view and
' settings date. accountOptionDataCache's main constructor takes the site cache and the account
' limits (maximum volatility, maximum age, and portfolio and port lists). From these it sets,
' once, the price levels, a staleness flag, a filtered flag, a volatility record with an
' account-specific status, and an overall status. Its other constructor clones those results with
' new price levels, and most other properties read straight through to the site cache.
Option Strict Off
Option Explicit On

Namespace FxBPrices

Partial Public Class COptionQuote

#Region "Caches"

    Partial Public Class siteOptionDataCache

#Region "Dim'd Variables"

#End Region

        ''' <summary>
        ''' Returns False only when every nested test passes: the view and book exist, maxAgeMs is
        ''' nonzero, the quote has no rate overrides, and the quote's settings date for this feed
        ''' matches the view's value date. Any other case leaves the default True.
        ''' </summary>
        Friend Function IsValidQuote(ByVal maxAgeMs As Integer, ByRef quote As COptionQuote) As Boolean
            Dim result As Boolean = True
            If PricingView IsNot Nothing AndAlso PriceBook IsNot Nothing Then
                ' For example, with maxAgeMs 500, OptionDate plus 500 ms must be later than the
                ' quote's resolve date. With maxAgeMs 0 the whole test is skipped and the result
                ' stays True.
                If maxAgeMs <> 0 AndAlso OptionDate.AddMilliseconds(maxAgeMs) > quote.ResolveDate(False) AndAlso Not quote.HasRateOverrides() Then
                    If quote._companyPrices2.GetSettingsDate(feedInfoUsed(priceTypeForSort)) = PricingView.ValueDate Then
                        result = False
                    End If
                End If
            End If
            Return result
        End Function

    End Class

    Partial Public Class accountOptionDataCache

#Region "Dim'd Variables"

        ''' <summary>
        ''' Both constructors assign this first, because every read-through property below, and the
        ''' default indexer, dereference it.
        ''' </summary>
        Private _siteCache As COptionQuote.siteOptionDataCache
        ''' <summary>
        ''' Only the copy constructor sets this, from the parent. The main constructor leaves it at
        ''' its default.
        ''' </summary>
        Private _cachedSettingsDate As Date
        ''' <summary>
        ''' Holds the premiumKey passed to the main constructor. It is the same rate used to build
        ''' price levels when none are supplied.
        ''' </summary>
        Friend ReadOnly ReferencePrice As Double

#End Region

#Region "Public Variables"

        Public ReadOnly value As COptionQuote.priceDataLevels
        ''' <summary>
        ''' Set True when the feed has a positive BaseID and the settings date is missing or older
        ''' than maxAgeMs relative to the option date.
        ''' </summary>
        Public ReadOnly settingsDateStale As Boolean
        Public ReadOnly sortPriority As Integer

        Public ReadOnly size As Double
        Public ReadOnly status As FxBPricesInterfaces.PriceDataStatus

        Public ReadOnly model0Date As Date
        ''' <summary>
        ''' True unless the settings are fake, the feed is an aggregate, or the feed's DisplayID is
        ''' in the portfolio list.
        ''' </summary>
        Public ReadOnly FilteredOut As Boolean
        Friend ReadOnly TimeValue As Double

        Friend ReadOnly UseAggregate As Boolean
        ''' <summary>
        ''' Supplies the per-BaseID floor, maximum, ceiling and default-indexed limits read by
        ''' dteStatus and deltaStatus.
        ''' </summary>
        Friend ReadOnly ExpiryTable As CCompanyPrices.CachedConfigSet

        ''' <summary>
        ''' Either the site's own volatility record, or a copy of it that differs only in status
        ''' when the account checks changed that status.
        ''' </summary>
        Public ReadOnly volatility As COptionQuote.volCache

#End Region

#Region "Public Properties"

        Friend ReadOnly Property dte_calculate_value() As Double
            Get
                ' Passes the site's day cache and this account's time value to the feed, so two
                ' accounts on one site can get different adjusted times.
                Return feedInfoUsed.ComputeAdjustedCalendarTime(daysToExpire, TimeValue)
            End Get
        End Property

        Friend ReadOnly Property dteStatus() As COptionQuote.genericStatus
            Get
                ' Both bounds are inclusive. With a floor of 7 and a maximum of 365, a calendar
                ' count of 30 gives Success, while 6 or 400 gives Failed.
                If daysToExpire.calendar >= ExpiryTable.GetFloorRate(feedInfoUsed.BaseID) Then
                    If Me.daysToExpire.calendar <= ExpiryTable.GetMaximumRate(feedInfoUsed.BaseID) Then
                        dteStatus = genericStatus.Success
                        Exit Property
                    End If
                End If
                dteStatus = genericStatus.Failed
            End Get
        End Property

        Friend ReadOnly Property deltaStatus() As COptionQuote.genericStatus
            Get
                ' Uses the absolute delta, so signs are ignored. Exactly equal to either bound
                ' counts as Success, and since Or does not short-circuit, both sides are always
                ' evaluated.
                If Math.Abs(Me.Delta.Raw) < ExpiryTable(feedInfoUsed.BaseID) Or Math.Abs(Me.Delta.Raw) > ExpiryTable.GetCeilingRate(feedInfoUsed.BaseID) Then
                    deltaStatus = genericStatus.OutOfRange
                Else
                    deltaStatus = genericStatus.Success
                End If
            End Get
        End Property

        Friend ReadOnly Property strikeStatus() As COptionQuote.genericStatus
            Get
                Dim retValue As COptionQuote.genericStatus
                ' Order matters here: a zero strike is Failed before any volatility comparison. A
                ' mismatch with the volatility's own strike is OutOfRange, but a mismatch with
                ' either neighbouring point is Failed. A volatility strike of 0 skips the first
                ' comparison.
                If Me.Strike = 0 Then
                    retValue = genericStatus.Failed
                ElseIf volatility.Strike > 0 And volatility.Strike <> Me.Strike Then
                    retValue = genericStatus.OutOfRange
                ElseIf volatility.Lower IsNot Nothing AndAlso volatility.Lower.Strike <> Me.Strike Then
                    retValue = genericStatus.Failed
                ElseIf volatility.Upper IsNot Nothing AndAlso volatility.Upper.Strike <> Me.Strike Then
                    retValue = genericStatus.Failed
                Else
                    retValue = genericStatus.Success
                End If
                Return retValue
            End Get

        End Property

#End Region

#Region "New"

        ''' <summary>
        ''' Gives a second snapshot that keeps all of the parent's results but uses different price
        ''' levels. None of the parent's checks are rerun.
        ''' </summary>
        Friend Sub New(ByRef Parent As COptionQuote.accountOptionDataCache, ByRef priceDataLevels As COptionQuote.priceDataLevels)

            Me._siteCache = Parent._siteCache
            Me.size = Parent.size
            Me.sortPriority = Parent.sortPriority
            Me.value = priceDataLevels
            Me.volatility = Parent.volatility
            Me.status = Parent.status
            Me.model0Date = Parent.model0Date
            Me.FilteredOut = Parent.FilteredOut
            Me.TimeValue = Parent.TimeValue
            Me._cachedSettingsDate = Parent._cachedSettingsDate
            Me.ReferencePrice = Parent.ReferencePrice
            Me.UseAggregate = Parent.UseAggregate
            Me.ExpiryTable = Parent.ExpiryTable
            Me.settingsDateStale = Parent.settingsDateStale

        End Sub

        ''' <summary>
        ''' Works out every account-level result in one pass. The steps run in order: price repair,
        ''' staleness, interpolation checks, filtering, the volatility ceiling, and finally the
        ''' overall status, which depends on the volatility record set just before it.
        ''' </summary>
        Friend Sub New(ByVal siteCache As COptionQuote.siteOptionDataCache,
                       ByVal otherPrice As COptionQuote.priceDataLevels,
                       ByVal maxVolatility As Double,
                       ByVal premiumKey As Double,
                       ByVal maxAgeMs As Double,
                       ByVal model0PriceDate As Date,
                       ByVal fakeSettings As Boolean,
                       ByVal portfoliosToUse As List(Of Integer),
                       ByVal optionTimeValue As Double,
                       ByVal sortPriority As Integer,
                       ByVal invalidInterpolationPorts As List(Of Integer),
                       ByVal nonStandardPorts As List(Of Integer),
                       ByVal aggregate As Boolean,
                       ByRef expiryConfig As CCompanyPrices.CachedConfigSet)

            Dim dataError As Boolean
            Dim retStatus As COptionQuote.genericStatus

            Me._siteCache = siteCache
            Me.sortPriority = sortPriority

            Me.UseAggregate = aggregate
            Me.value = otherPrice
            Me.ExpiryTable = expiryConfig
            Me.TimeValue = optionTimeValue
            Me.ReferencePrice = premiumKey
            Me.model0Date = model0PriceDate

            ' Me(premiumKey) goes through the default indexer to the site cache, so this must come
            ' after _siteCache is assigned.
            If value Is Nothing Then
                'Handle null
                value = COptionQuote.priceDataLevels.Create(Nothing, Me(premiumKey), Nothing)
            End If

            dataError = False
            ' Non-finite raw prices are replaced with the shared placeholder levels, and the flag
            ' forces DataError at the end.
            If Double.IsNaN(value.Raw) Or Double.IsInfinity(value.Raw) Then
                value = modSharedFunctions.PriceLevels
                dataError = True
            End If

            Me.settingsDateStale = False
            If feedInfoUsed.BaseID > 0 Then
                ' Written as Not (<=) rather than >, so a NaN maxAgeMs also counts as stale.
                If settingsDate = Date.MinValue OrElse Not (DateOfOption.Subtract(settingsDate).TotalMilliseconds <= maxAgeMs) Then
                    Me.settingsDateStale = True
                    ' Both early returns leave volatility and FilteredOut at their defaults. A
                    ' stale non-aggregate feed falls through and is evaluated normally.
                    If DateOfOption.Subtract(settingsDate).TotalMilliseconds <= maxAgeMs Then Return
                    If feedInfoUsed.IsAggregateFeed Then
                        Me.status = FxBPricesInterfaces.PriceDataStatus.Value
                        Return
                    End If
                End If
            End If

            ' Starts from the site's status and downgrades it only if it was Success.
            ' Standard-tenor mode checks only the invalid list, while non-standard mode also
            ' requires the BaseID to be in nonStandardPorts.
            retStatus = siteCache.volatility.Status
            If siteCache.volatility.Status = genericStatus.Success Then
                If settings.MarketData = COptionQuote.InterpolationMode.InterpolateNonStandard Or settings.MarketData = COptionQuote.InterpolationMode.InterpolateStandardTenors Then
                    If invalidInterpolationPorts.Contains(feedInfoUsed.BaseID) Then
                        retStatus = genericStatus.InvalidInterpolationData
                    ElseIf settings.MarketData = COptionQuote.InterpolationMode.InterpolateNonStandard AndAlso Not nonStandardPorts.Contains(feedInfoUsed.BaseID) Then
                        retStatus = genericStatus.InvalidInterpolationData
                    End If
                End If
            End If

            ' Filtering matches on DisplayID, whereas the port lists above match on BaseID.
            If fakeSettings OrElse feedInfoUsed.IsAggregateFeed Then
                FilteredOut = False
            ElseIf portfoliosToUse.Contains(feedInfoUsed.DisplayID) Then
                FilteredOut = False
            Else
                FilteredOut = True
            End If

            If retStatus = genericStatus.Success Then
                ' For example, with maxVolatility 2.0, a site raw volatility of 2.5 makes the
                ' status Failed, while 2.0 still passes.
                If siteCache.volatility.Raw > maxVolatility Then
                    retStatus = genericStatus.Failed
                End If
            End If

            ' Builds a new record instead of changing the site's, so other accounts sharing the
            ' site cache keep the site status.
            If siteCache.volatility.Status <> retStatus Then
                Me.volatility = COptionQuote.volCache.CreateCache(COptionQuote.volStatusCache.CreateCache(siteCache.volatility.Raw, siteCache.volatility.Trader, retStatus, siteCache.volatility.Strike, siteCache.volatility.Underlying), siteCache.volatility.Lower, siteCache.volatility.Upper)
            Else
                Me.volatility = siteCache.volatility
            End If

            ' strikeStatus reads Me.volatility, so it must be assigned above. A zero volatility is
            ' an error only for non-generated feeds. InvalidInterpolationData does not by itself
            ' give DataError.
            If dataError Or strikeStatus = genericStatus.Failed Or (Not (feedInfoUsed.Type = FxBPricesInterfaces.FeedTypes.Generated) And volatility.Raw = 0) Or volatility.Status = genericStatus.Failed Or ForwardRate = 0 Then
                Me.status = FxBPricesInterfaces.PriceDataStatus.DataError
            ElseIf Not aggregate Then
                Me.status = FxBPricesInterfaces.PriceDataStatus.Value
            Else
                Me.status = FxBPricesInterfaces.PriceDataStatus.Aggregated
            End If

        End Sub

#End Region

#Region "Site Properties"

        ''' <summary>
        ''' The properties from here down read straight through to the site cache and keep no copy,
        ''' so their values follow whatever the site cache holds.
        ''' </summary>
        Friend ReadOnly Property DateOfOption() As Date
            Get
                Return _siteCache.OptionDate
            End Get
        End Property

        Public ReadOnly Property Delta() As COptionQuote.valueCache
            Get
                Return _siteCache.delta
            End Get
        End Property

        Public ReadOnly Property feedInfoUsed() As OptionFeedInfo
            Get
                Return _siteCache.feedInfoUsed
            End Get
        End Property

        Friend ReadOnly Property ForwardRate() As Double
            Get
                Return _siteCache.ForwardRate
            End Get
        End Property

        Friend ReadOnly Property ForwardIntrinsicValue() As Double
            Get
                Return _siteCache.ForwardIntrinsicValue
            End Get
        End Property

        Friend ReadOnly Property SpotIntrinsicValue() As Double
            Get
                Return _siteCache.SpotIntrinsicValue
            End Get
        End Property

        Public ReadOnly Property interestRates() As COptionQuote.InterestRates
            Get
                Return _siteCache.interestRates
            End Get
        End Property

        ''' <summary>
        ''' This is the default indexer, so Me(rate) forwards the rate to the site cache's own
        ''' default indexer.
        ''' </summary>
        Default Friend ReadOnly Property premium(ByVal rate As Double) As Double
            Get
                Return _siteCache(rate)
            End Get
        End Property

        Public ReadOnly Property priceTypeForSort() As FxBPricesInterfaces.PriceValueTypes
            Get
                Return _siteCache.priceTypeForSort
            End Get
        End Property

        ''' <summary>
        ''' Exposes the site's PricingView, whose MarketData mode picks the interpolation checks in
        ''' the constructor.
        ''' </summary>
        Friend ReadOnly Property settings() As COptionQuote.InterpolationSettings
            Get
                Return _siteCache.PricingView
            End Get
        End Property

        Public ReadOnly Property Strike() As Double
            Get
                Return _siteCache.Strike
            End Get
        End Property

        Friend ReadOnly Property underlying() As COptionQuote.OptionPriceBook
            Get
                Return _siteCache.PriceBook
            End Get
        End Property

        Friend ReadOnly Property underlyingRate() As Double
            Get
                Return _siteCache.underlyingRate
            End Get
        End Property

        ''' <summary>
        ''' Read by dteStatus and dte_calculate_value through the calendar field of the day cache.
        ''' </summary>
        Public ReadOnly Property daysToExpire() As CFXCalendar.dteDayCache
            Get
                Return _siteCache.PricingView.DayCache
            End Get
        End Property

        Public ReadOnly Property StatusText() As String
            Get
                Dim retValue As String
                ' The checks run in a fixed priority: filtered, stale, then the two specific
                ' volatility statuses ahead of the expiry and delta tests, then any other
                ' volatility failure, strike, forward rate and aggregation.
                If FilteredOut Then
                    retValue = ""
                ElseIf settingsDateStale Then
                    retValue = ""
                ElseIf volatility.Status = genericStatus.InvalidInterpolationData Then
                    retValue = ""
                ElseIf volatility.Status = genericStatus.OutOfRange Then
                    retValue = ""
                ElseIf dteStatus <> genericStatus.Success Then
                    retValue = ""
                ElseIf deltaStatus <> genericStatus.Success Then
                    retValue = ""
                ElseIf volatility.Status <> genericStatus.Success Then
                    retValue = ""
                ElseIf strikeStatus <> genericStatus.Success Then
                    retValue = ""
                ElseIf ForwardRate = 0 Then
                    retValue = ""
                ElseIf UseAggregate Then
                    retValue = ""
                Else
                    retValue = ""
                End If
                Return retValue
            End Get
        End Property

#End Region

    End Class

#End Region

End Class

End Namespace
