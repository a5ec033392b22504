Imports FxBPricesInterfaces

Namespace FxBPrices
Partial Public Class COptionQuote
    Implements System.IDisposable, FxBPricesInterfaces.IOptionQuote

    ''' <summary>
    ''' Rebuilds the cached price depth for this option and writes the final price levels into the
    ''' depth entry. r selects whether mid and reference prices are derived. x is passed to every
    ''' staleness check.
    ''' </summary>
    Private Sub UpdateOptionQuote(ByVal r As FxBPricesInterfaces.PriceValueTypes, ByVal x As Integer)
        Dim depthEntry As FxOptionCache.OptionCacheEntry = getSortedPriceDepth
        ' The whole rebuild runs under the depth entry's lock. The option cache lock at 93 is
        ' taken inside it, so the lock order here is depth entry, then option cache entry.
        SyncLock depthEntry.SyncRoot
            ' rawValues collects the unrounded value for each price type that the last
            ' BuildPriceLevels call turns into PriceLevels. Only the types added here are
            ' rewritten at the end, so a side with no entry keeps its earlier level.
            Dim rawValues As New Dictionary(Of PriceValueTypes, Double)

            ' errors is keyed by price type like rawValues, but a side whose best level failed
            ' gets an error and no raw value. The two dictionaries therefore need not hold the
            ' same keys when they reach the final BuildPriceLevels call.
            Dim errors As New Dictionary(Of PriceValueTypes, Exception)
            ' This value date is used for days to expiry, the quote set, the interpolation
            ' settings, the option cache's day cache and every site cache built below. Resolving
            ' it once keeps them all on the same date for the whole rebuild.
            Dim valueDate As Date = ResolveDate(False)
            Dim minSpread As Double = 0
            Dim settingsTimestamp As Date = Date.MinValue
            Dim settingsCurrent As Boolean = False
            ' modelSettings is also passed to ResolveFeedValue for each accepted feed and for the
            ' synthetic aggregate level. When it is Nothing, those calls receive Nothing as well.
            Dim modelSettings As IPricesSettings = lookupModel0Cache
            If modelSettings IsNot Nothing Then
                minSpread = GetMinSpread(modelSettings)
                ' The fetch timestamp of these settings is passed, together with maxSettingsAge,
                ' to every accountOptionDataCache built in this rebuild, including the synthetic,
                ' mid and reference levels.
                settingsTimestamp = _companyPrices2(_expiration, valueDate).FetchedAt
                ' Settings count as current only when all five flags are zero. With no model
                ' settings, the minimum spread stays 0, the timestamp stays MinValue and the
                ' settings are not current.
                If modelSettings.SettingsData(SettingValueTypes.Suspended) = 0 AndAlso modelSettings.SettingsData(SettingValueTypes.Expired) = 0 AndAlso modelSettings.SettingsData(SettingValueTypes.Locked) = 0 AndAlso modelSettings.SettingsData(SettingValueTypes.Halted) = 0 AndAlso modelSettings.SettingsData(SettingValueTypes.Withdrawn) = 0 Then
                    settingsCurrent = True
                End If
            End If
            TraceCall("")
            ' The limit is read once, so every per-feed, mid and reference level in this rebuild
            ' carries the same value. Synthetic aggregate levels are given Double.MaxValue
            ' instead.
            Dim maxSettingsAge As Double = MaxTradeableSettingsAgeMilliseconds
            TraceCall("")
            ' The global bid and ask increments are read once and used in every BuildPriceLevels
            ' call. The only exception is the first rounding stage for provider groups, which uses
            ' LookupRate and LookupBackupRate for that provider.
            Dim bidIncrement As Double = GetPriceIncrement(PriceValueTypes.Bid)
            Dim askIncrement As Double = GetPriceIncrement(PriceValueTypes.Ask)
            ' Manual mode needs all four overrides. Rate overrides alone (35) keep the feed path
            ' but bypass shared caches.
            Dim isManual As Boolean = OverrideVolatility IsNot Nothing AndAlso OverrideDomesticInterest.HasValue AndAlso OverrideForeignInterest.HasValue AndAlso OverrideUnderlyingValue IsNot Nothing
            ' The override flag is evaluated once. It decides whether cached account levels may be
            ' reused, whether the option cache's shared site caches are read, and whether newly
            ' built sites are written back to that cache.
            Dim hasOverrides As Boolean = HasRateOverrides()
            Dim bidCache As accountOptionDataCache = Nothing
            Dim askCache As accountOptionDataCache = Nothing
            If Not isManual Then
                TraceCall("")
                ' These are the account caches held from an earlier rebuild. When the rebuild is
                ' skipped, they become the bid and ask used by the mid and reference step.
                bidCache = GetAccountCache(PriceValueTypes.Bid)
                askCache = GetAccountCache(PriceValueTypes.Ask)
            End If
            Dim feedRows As List(Of Integer) = Nothing
            Dim feedIds As List(Of Integer) = Nothing
            If isManual Then
                feedRows = New List(Of Integer)
                feedRows.Add(0)
                ' In manual mode, feedIds and feedRows are the same single-entry list, so the loop
                ' runs once for feed 0.
                feedIds = feedRows
            Else
                ' The order of these ids matters. feedIndex records each feed's position in this
                ' list, and that position is stored in the feed's account caches.
                feedIds = UseSettingsFeeds
                ' A non-manual quote with no configured feeds cannot be priced.
                If feedIds Is Nothing OrElse feedIds.Count = 0 Then
                    ' Throwing inside SyncLock still releases the depth entry's lock, because
                    ' SyncLock exits the monitor in a Finally. Nothing has been written to the
                    ' depth entry at this point.
                    Throw New Exception("")
                End If
                ' The symbol supplies the two currencies for the calendar's expiry-day test.
                Dim symbol As ISymbol = SymbolObject
                ' The expiry-day check runs only when ValidateExpirationWeekday is set.
                If _companyPrices2.ValidateExpirationWeekday AndAlso Not _companyPrices.Calendar.IsValidExpiryDay(ExpirationDate, symbol.CCY1, symbol.CCY2) Then
                    Throw New Exception("")
                End If
                ' The mapped rows are handed unchanged to every account cache built in this
                ' rebuild. In manual mode the single list holding 0 takes their place.
                feedRows = _companyPrices2.MapFeedsToRows(feedIds)
            End If

            Dim useCache As Boolean = False
            ' The cached pair is reused only when both account caches exist, neither needs
            ' recalculation and no rate override is active. In manual mode both caches stay
            ' Nothing, so the full rebuild always runs.
            If bidCache Is Nothing OrElse bidCache.NeedsRecalculation(x, Me) OrElse askCache Is Nothing OrElse askCache.NeedsRecalculation(x, Me) Then
                ' Both branches only trace and leave useCache False. The difference lies only in
                ' which condition blocked reuse of the cached pair.
                TraceCall("")
            ElseIf hasOverrides Then
                TraceCall("")
            Else
                useCache = True
            End If

            ' When useCache is True, everything up to the mid step is skipped. No feed is visited
            ' and no problem lists are built, and bidCache and askCache stay as read near the top
            ' of the method.
            If Not useCache Then
                ' The problem lists are keyed by row, not by feed. They are read only when a side
                ' ends the rebuild with no level at all, to build that side's error text.
                Dim bidProblems As New Dictionary(Of Integer, List(Of String))
                Dim askProblems As New Dictionary(Of Integer, List(Of String))
                ' feedCaches groups the accepted feeds' account caches by BTLPFeedID. Each group
                ' holds one list per side, and bid and ask entries are always added as a pair.
                Dim feedCaches As New Dictionary(Of Integer, CacheListsByPriceType)
                Dim feedIndex As Integer = 0
                For Each feedId As Integer In feedIds
                    TraceCall("")
                    ' The counter also advances for None feeds, so feedIndex is the 1-based
                    ' position in feedIds.
                    feedIndex += 1
                    ' In manual mode the only id is 0, so the feed settings stored under id 0
                    ' drive the single pass.
                    Dim feed As OptionFeedInfo = _companyPrices2.SettingsFeeds(feedId)
                    ' A None feed adds no problem lists, no account caches and no levels. Its
                    ' position still counts in feedIndex.
                    If feed.Type <> FeedTypes.None Then
                        ' The feed's indexer maps each side to a row. That row keys the problem
                        ' lists, the model lookup and the quote set for the side.
                        Dim bidRow As Integer = feed(PriceValueTypes.Bid)
                        Dim bidMessages As New List(Of String)
                        ' The indexer replaces any list stored earlier for the same row. Only the
                        ' last feed's messages for a shared row survive.
                        bidProblems(bidRow) = bidMessages
                        Dim askRow As Integer = feed(PriceValueTypes.Ask)
                        Dim askMessages As List(Of String)
                        If bidRow <> askRow Then
                            askMessages = New List(Of String)
                        Else
                            ' When bid and ask share a row, they share one message list, so each
                            ' problem is listed once.
                            askMessages = bidMessages
                        End If
                        askProblems(askRow) = askMessages
                        ' feedOk starts True and each validation below may clear it. Once it is
                        ' False, no premium is computed and the feed adds no account caches, but
                        ' some later checks still run and add their messages.
                        Dim feedOk As Boolean = True
                        ' Under this code's usage, the returned entry's CallCache holds the
                        ' bid-side site cache and its PutCache holds the ask-side one. The entry
                        ' is shared by every quote that asks for the same display id, option type,
                        ' expiry, underlying price and spot override.
                        Dim optionCache As CCompanyPrices.CacheEntry = _companyPrices2.GetOptionPrice(feed.DisplayID, internalOptionType, ExpirationDate, _cachedUnderlyingPrice, SpotOverride)
                        ' The entry stays locked for the whole per-feed computation, including the
                        ' write-back of CallCache and PutCache. Another quote that locks the same
                        ' entry cannot see a half-updated pair.
                        SyncLock optionCache.SyncRoot
                            Dim maxVol As Double = Double.MaxValue
                            Dim rateTable As InterestRateTable = Nothing
                            ' daysToExpiry is measured from the value date. It is reused for the
                            ' two-point strike solve, the vol interpolation, the adjusted calendar
                            ' time, and in each account cache for this feed.
                            Dim daysToExpiry As Double = CFXCalendar.DaysFractional(valueDate, ExpirationDate)
                            Dim bidInterp As InterpolationSettings = Nothing
                            Dim askInterp As InterpolationSettings = Nothing
                            If Not isManual Then
                                ' The configured volatility cap applies only to non-manual quotes
                                ' with no volatility override. Otherwise the cap is
                                ' Double.MaxValue.
                                If OverrideVolatility Is Nothing Then
                                    maxVol = _companyPrices2.MaxVolatility
                                End If
                                TraceCall("")
                                ' The quote set returns one curve snapshot per side, and separate
                                ' per-option-type rates through its two-key indexer. Both are read
                                ' by the quote-point loop and by the premium step.
                                rateTable = _companyPrices2.BuildQuoteSet(bidRow, askRow, feed.Tenors, valueDate, ExpirationDate, OptionIsCurrent)
                                TraceCall("")
                                ' A missing model on either row rejects the feed. A message is
                                ' recorded once per missing row.
                                If _companyPrices.SettingsModels(bidRow) Is Nothing OrElse _companyPrices.SettingsModels(askRow) Is Nothing Then
                                    If _companyPrices.SettingsModels(bidRow) Is Nothing Then
                                        bidMessages.Add("")
                                    End If
                                    If askRow <> bidRow AndAlso _companyPrices.SettingsModels(askRow) Is Nothing Then
                                        askMessages.Add("")
                                    End If
                                    feedOk = False
                                End If
                            End If

                            Dim bidSite As siteOptionDataCache = Nothing
                            Dim askSite As siteOptionDataCache = Nothing
                            Dim bidRates As InterestRates = Nothing
                            Dim askRates As InterestRates = Nothing
                            Dim bidCurve As CurveSnapshot = Nothing
                            Dim askCurve As CurveSnapshot = Nothing
                            Dim irValues As IRValues
                            ' With rate overrides, bidSite and askSite are left Nothing. This
                            ' forces recalculation at 157, and 403 keeps the overridden results
                            ' out of the shared option cache.
                            If hasOverrides Then
                                If rateTable Is Nothing Then
                                    ' This path is taken when no quote set was built, which always
                                    ' includes manual mode. A missing override becomes 0 here. At
                                    ' 132, a missing override falls back to the bid curve's rate
                                    ' instead.
                                    irValues = New IRValues(OverrideDomesticInterest.GetValueOrDefault(), OverrideForeignInterest.GetValueOrDefault())
                                    bidRates = New InterestRates(irValues)
                                    askRates = bidRates
                                ElseIf feedOk Then
                                    bidRates = rateTable(PriceValueTypes.Bid).Rates
                                    askRates = rateTable(PriceValueTypes.Ask).Rates
                                    ' For example, a domestic override of 0.03 with no foreign
                                    ' override and a bid-curve foreign rate of 0.01 gives
                                    ' IRValues(0.03, 0.01) for both sides.
                                    irValues = New IRValues(OverrideDomesticInterest.GetValueOrDefault(bidRates.Domestic), OverrideForeignInterest.GetValueOrDefault(bidRates.Foreign))
                                    bidRates = New InterestRates(irValues)
                                    ' Both sides share one overridden rate set, so bid and ask
                                    ' price with identical domestic and foreign rates.
                                    askRates = bidRates
                                End If
                                ' A snapshot built here has no quotes and uses spot 0, with the
                                ' same day cache as both day and settlement cache. Outside manual
                                ' mode, the quote-count check below then rejects the feed.
                                If rateTable Is Nothing Then
                                    Dim dayCache As CFXCalendar.dteDayCache = _companyPrices2.GetDayCache(valueDate, ExpirationDate, False)
                                    bidCurve = New CurveSnapshot(Nothing, Date.UtcNow, InterpolationMode.ExactMatch, bidRates, dayCache, 0, dayCache)
                                    askCurve = New CurveSnapshot(Nothing, Date.UtcNow, InterpolationMode.ExactMatch, askRates, dayCache, 0, dayCache)
                                    rateTable = New InterestRateTable From {{PriceValueTypes.Bid, bidCurve}, {PriceValueTypes.Ask, askCurve}}
                                ElseIf feedOk Then
                                    ' The quote set's snapshots are copied with only the rates
                                    ' swapped for the overridden set. rateTable is then replaced,
                                    ' so the interpolation settings and later side lookups read
                                    ' the copied snapshots.
                                    bidCurve = rateTable(PriceValueTypes.Bid)
                                    askCurve = rateTable(PriceValueTypes.Ask)
                                    bidCurve = New CurveSnapshot(bidCurve.Quotes, bidCurve.ValueDate, bidCurve.MarketData, bidRates, bidCurve.DayCache, bidCurve.SpotRate, bidCurve.SettlementDayCache)
                                    askCurve = New CurveSnapshot(askCurve.Quotes, askCurve.ValueDate, askCurve.MarketData, askRates, askCurve.DayCache, askCurve.SpotRate, bidCurve.SettlementDayCache)
                                    rateTable = New InterestRateTable From {{PriceValueTypes.Bid, bidCurve}, {PriceValueTypes.Ask, askCurve}}
                                End If
                            Else
                                ' Without rate overrides, the sites stored by an earlier rebuild
                                ' of any quote that shares this option cache entry are picked up
                                ' here. They may be Nothing if no rebuild has stored them yet.
                                bidSite = optionCache.CallCache
                                askSite = optionCache.PutCache
                            End If
                            If rateTable IsNot Nothing Then
                                ' Each side's interpolation settings wrap its snapshot and day
                                ' cache at the value date. Their Entries are indexed by quote
                                ' position in the loop, and the settings are stored in the side's
                                ' site cache.
                                bidInterp = New InterpolationSettings(rateTable(PriceValueTypes.Bid), rateTable(PriceValueTypes.Bid).DayCache, valueDate)
                                askInterp = New InterpolationSettings(rateTable(PriceValueTypes.Ask), rateTable(PriceValueTypes.Bid).DayCache, valueDate)
                            End If

                            ' If none of these conditions holds, the existing shared sites are
                            ' used as they are. Only the level and account-cache steps below then
                            ' run for this feed.
                            If hasOverrides OrElse bidSite Is Nothing OrElse bidSite.IsValidQuote(x, Me) OrElse askSite Is Nothing OrElse askSite.IsValidQuote(x, Me) Then
                                TraceCall("")
                                Dim priceCaches As Dictionary(Of PriceValueTypes, CPrices.PriceCacheEntry) = Nothing
                                Dim underlyingOverride As Double = 0
                                If OverrideUnderlyingValue Is Nothing Then
                                    ' The shared underlying price caches are used unless an
                                    ' underlying override is set. In that case priceCaches stays
                                    ' Nothing, and the price book is given the override value
                                    ' instead.
                                    priceCaches = CType(_companyPrices.Prices, CPrices).GetPriceCaches()
                                Else
                                    underlyingOverride = CDbl(OverrideUnderlyingValue)
                                End If
                                ' The usable flags start at 1 and drop to 0 when any quote point
                                ' on that side is disabled. They are tested once after the loop.
                                Dim bidUsable As Integer = 1
                                Dim askUsable As Integer = 1
                                Dim bidStrike As Double = 0
                                Dim askStrike As Double = 0
                                ' This shared default is replaced before any site cache is built:
                                ' in delta mode just below, and in strike mode once the vols are
                                ' known.
                                Dim bidDeltaCache As valueCache = modSharedFunctions.ValueCache
                                Dim askDeltaCache As valueCache = modSharedFunctions.ValueCache
                                Dim bidLowerVol As volStatusCache = Nothing
                                Dim bidUpperVol As volStatusCache = Nothing
                                Dim askLowerVol As volStatusCache = Nothing
                                Dim askUpperVol As volStatusCache = Nothing
                                ' The price book supplies each side's underlying price through
                                ' PriceFor and the mid through MidPrice. Every strike solve,
                                ' forward and premium for this feed reads from it.
                                Dim priceBook As New OptionPriceBook(priceCaches, internalOptionType, feed, underlyingOverride)
                                Dim bidDelta As Double
                                Dim askDelta As Double
                                Dim bidTraderDelta As Double
                                Dim askTraderDelta As Double
                                ' In strike mode the strike is fixed and delta is computed later
                                ' (369). In delta mode the strike is solved per quote point from
                                ' the configured delta.
                                If IsUsingStrike Then
                                    bidStrike = StrikePrice
                                    askStrike = bidStrike
                                Else
                                    bidDelta = Delta
                                    askDelta = bidDelta
                                    bidTraderDelta = bidDelta
                                    askTraderDelta = askDelta
                                    bidDeltaCache = New valueCache(bidDelta, bidTraderDelta)
                                    askDeltaCache = New valueCache(askDelta, askTraderDelta)
                                End If

                                ' Manual quotes skip all validation and quote-point work. Their
                                ' lower and upper vols stay Nothing, and only the override values
                                ' are used further down.
                                If Not isManual Then
                                    Try
                                        If rateTable Is Nothing Then
                                            ' Every rejection below records the same message for
                                            ' both sides through AppendToLists.
                                            AppendToLists(bidMessages, bidRow, askMessages, askRow, "")
                                            feedOk = False
                                        End If
                                        If feedOk Then
                                            ' A MinCalendarDTE of 0 disables this minimum.
                                            If feed.MinCalendarDTE > 0 AndAlso Not (rateTable(PriceValueTypes.Bid).DayCache.calendar >= feed.MinCalendarDTE) Then
                                                ' For example, with MinCalendarDTE 5, a day cache
                                                ' whose calendar count is 3 rejects the feed, while
                                                ' 5 or more passes.
                                                AppendToLists(bidMessages, bidRow, askMessages, askRow, String.Format("", feed.MinCalendarDTE))
                                                feedOk = False
                                            End If
                                        End If
                                        If feedOk Then
                                            ' This check also guards the quote-point loop and the
                                            ' feed-value lookup, which both index Quotes(0) and
                                            ' would fail on a Nothing or empty list.
                                            If rateTable(PriceValueTypes.Bid) Is Nothing OrElse rateTable(PriceValueTypes.Bid).Quotes Is Nothing OrElse rateTable(PriceValueTypes.Bid).Quotes.Count = 0 Then
                                                AppendToLists(bidMessages, bidRow, askMessages, askRow, "")
                                                feedOk = False
                                            End If
                                        End If
                                        ' A closed feed is rejected. This check is not guarded by
                                        ' feedOk, so its message is added even after an earlier rejection.
                                        If Not IsFeedUsable(feed) Then
                                            AppendToLists(bidMessages, bidRow, askMessages, askRow, String.Format("", feed.BTLP_lpID))
                                            feedOk = False
                                        End If
                                        If feedOk Then
                                            ' The ask quote list is indexed with the bid's count,
                                            ' so it must hold at least as many points.
                                            Dim lastQuote As Integer = rateTable(PriceValueTypes.Bid).Quotes.Count - 1
                                            ' With a single quote point, only the lower vols are
                                            ' set and the upper vols stay Nothing when
                                            ' InterpolateVolCache is called.
                                            For quoteIndex As Integer = 0 To lastQuote
                                                Dim isUpper As Boolean = False
                                                ' The bid and ask points at the same position are
                                                ' processed together, so their statuses are compared
                                                ' as a pair.
                                                Dim bidPoint As CalendarContext = rateTable(PriceValueTypes.Bid).Quotes(quoteIndex)
                                                Dim askPoint As CalendarContext = rateTable(PriceValueTypes.Ask).Quotes(quoteIndex)
                                                ' These tenor rates are the defaults for this point.
                                                ' They are replaced by the Secondary rates on the
                                                ' first point or the Tertiary rates on later points
                                                ' when those are present.
                                                Dim bidTenorRates As InterestRates = rateTable(internalOptionType, PriceValueTypes.Bid)
                                                Dim askTenorRates As InterestRates = rateTable(internalOptionType, PriceValueTypes.Ask)
                                                Dim bidDomestic As Double = bidTenorRates.Domestic
                                                Dim bidForeign As Double = bidTenorRates.Foreign
                                                Dim askDomestic As Double = askTenorRates.Domestic
                                                Dim askForeign As Double = askTenorRates.Foreign
                                                ' The first quote point uses the Secondary rates and
                                                ' later points use the Tertiary rates. Presence is
                                                ' tested on the bid side only, and the ask side is
                                                ' then read as if it had the same entries.
                                                If bidTenorRates.Secondary IsNot Nothing And quoteIndex = 0 Then
                                                    bidDomestic = bidTenorRates.Secondary.Domestic
                                                    bidForeign = bidTenorRates.Secondary.Foreign
                                                    askDomestic = askTenorRates.Secondary.Domestic
                                                    askForeign = askTenorRates.Secondary.Foreign
                                                End If
                                                If bidTenorRates.Tertiary IsNot Nothing And quoteIndex > 0 Then
                                                    bidDomestic = bidTenorRates.Tertiary.Domestic
                                                    bidForeign = bidTenorRates.Tertiary.Foreign
                                                    askDomestic = askTenorRates.Tertiary.Domestic
                                                    askForeign = askTenorRates.Tertiary.Foreign
                                                End If
                                                ' Every point after the first counts as upper. Only
                                                ' the first two points are kept, as lower and upper
                                                ' (271). Any further points are traced and dropped.
                                                If quoteIndex <> 0 Then
                                                    isUpper = True
                                                End If
                                                If Not IsUsingStrike Then
                                                    Dim bidContext As PricingContextView = bidInterp.Entries(quoteIndex)
                                                    Dim askContext As PricingContextView = askInterp.Entries(quoteIndex)
                                                    ' In delta mode, each point gets its own strike
                                                    ' solved with Double.MinValue as the last argument.
                                                    ' That strike is passed to ResolveVolatilityCache
                                                    ' for the same point, and the variable keeps the
                                                    ' last point's value after the loop.
                                                    bidStrike = SolveImpliedVolatility(priceBook.PriceFor(PriceValueTypes.Bid), priceBook.MidPrice, bidContext.DayCache, bidContext.DaysToExpiry, bidPoint, Nothing, feed.ComputeAdjustedCalendarTime(bidContext.DayCache, bidContext.DaysToExpiry), feed.Type, bidDomestic, bidForeign, Double.MinValue)
                                                    askStrike = SolveImpliedVolatility(priceBook.PriceFor(PriceValueTypes.Ask), priceBook.MidPrice, askContext.DayCache, askContext.DaysToExpiry, askPoint, Nothing, feed.ComputeAdjustedCalendarTime(askContext.DayCache, askContext.DaysToExpiry), feed.Type, askDomestic, askForeign, Double.MinValue)
                                                End If
                                                TraceCall("")
                                                Dim bidStatus As volStatusCache
                                                Dim askStatus As volStatusCache
                                                ' A failure on one side substitutes the shared
                                                ' default status, so the other side can still be
                                                ' resolved.
                                                Try
                                                    ' The vol status depends on the point's settings,
                                                    ' the feed type, the solved or fixed strike, the mid
                                                    ' price and whether the point is upper.
                                                    bidStatus = ResolveVolatilityCache(bidPoint.Settings, feed.Type, bidStrike, priceBook.MidPrice, isUpper)
                                                Catch ex As Exception
                                                    bidStatus = modSharedFunctions.VolStatusCache
                                                End Try
                                                Try
                                                    askStatus = ResolveVolatilityCache(askPoint.Settings, feed.Type, askStrike, priceBook.MidPrice, isUpper)
                                                Catch ex As Exception
                                                    askStatus = modSharedFunctions.VolStatusCache
                                                End Try
                                                ' Crossed-volatility check. Both sides need a
                                                ' non-zero status, and the bid raw must exceed the
                                                ' ask raw by more than 0.01. For example, bid 0.125
                                                ' against ask 0.114 gives a gap of 0.011, so both
                                                ' sides are marked Failed. Bid 0.120 against ask
                                                ' 0.114 gives 0.006 and passes.
                                                If bidStatus.Status <> 0 And askStatus.Status <> 0 And bidStatus.Raw > askStatus.Raw + 0.01 Then
                                                    bidStatus = volStatusCache.CreateCache(bidStatus.Raw, bidStatus.Trader, genericStatus.Failed, bidStatus.Strike, bidStatus.Underlying)
                                                    askStatus = volStatusCache.CreateCache(askStatus.Raw, askStatus.Trader, genericStatus.Failed, askStatus.Strike, askStatus.Underlying)
                                                    ' ArrayList.Contains compares with Equals, so the
                                                    ' list entries must be strings. An id stored as an
                                                    ' Integer would not match the string form of BaseID.
                                                    Dim showModelFeeds As ArrayList = ShowModelIfDealMode0
                                                    If showModelFeeds IsNot Nothing AndAlso showModelFeeds.Contains(feed.BaseID.ToString()) Then
                                                        ' Exit Try leaves the Try opened at 194, not just
                                                        ' this If. The remaining quote points, the
                                                        ' lower/upper assignment for this point and the
                                                        ' enabled check at 291 are all skipped, and feedOk
                                                        ' stays True. The Failed statuses set just above are
                                                        ' held only in locals, so they never reach
                                                        ' bidLowerVol or bidUpperVol.
                                                        Exit Try
                                                    End If
                                                    ' A crossed pair rejects the feed, but the loop goes
                                                    ' on. The Failed statuses are still stored as lower
                                                    ' or upper, and any later disabled point still adds
                                                    ' its own message.
                                                    AppendToLists(bidMessages, bidRow, askMessages, askRow, "")
                                                    feedOk = False
                                                End If
                                                ' Statuses are stored in processing order: the first
                                                ' point fills lower and the second fills upper.
                                                If bidLowerVol Is Nothing Then
                                                    bidLowerVol = bidStatus
                                                    askLowerVol = askStatus
                                                ElseIf bidUpperVol Is Nothing Then
                                                    bidUpperVol = bidStatus
                                                    askUpperVol = askStatus
                                                Else
                                                    TraceCall("")
                                                End If
                                                ' One disabled point disables its side for the whole
                                                ' feed. A shared row mirrors the bid's result.
                                                If bidPoint.Settings.SettingsData(SettingValueTypes.Enabled) = 0 Then
                                                    bidUsable = 0
                                                End If
                                                If bidRow <> askRow Then
                                                    If askPoint.Settings.SettingsData(SettingValueTypes.Enabled) = 0 Then
                                                        askUsable = 0
                                                    End If
                                                Else
                                                    askUsable = bidUsable
                                                End If
                                            Next
                                            ' Either side being unusable rejects the feed for both
                                            ' sides. For example, bid usable 1 and ask usable 0
                                            ' rejects it.
                                            If bidUsable = 0 Or askUsable = 0 Then
                                                AppendToLists(bidMessages, bidRow, askMessages, askRow, "")
                                                feedOk = False
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ' An exception in these checks rejects the feed without
                                        ' adding a message.
                                        feedOk = False
                                    End Try
                                End If

                                Dim bidPremium As premiumCache = Nothing
                                Dim askPremium As premiumCache = Nothing
                                ' A rejected feed gets no premium or new sites. Because the level
                                ' step is also skipped, none of its values reach feedCaches or the
                                ' option cache entry.
                                If Not feedOk Then
                                    TraceCall("")
                                Else
                                    Dim bidRawPremium As Double = 0
                                    Dim askRawPremium As Double = 0
                                    Dim bidPremiumError As Exception = Nothing
                                    Dim askPremiumError As Exception = Nothing
                                    Dim bidRateSet As InterestRates = Nothing
                                    Dim askRateSet As InterestRates = Nothing
                                    Dim bidVol As volCache = Nothing
                                    Dim askVol As volCache = Nothing
                                    Dim bidForward As Double
                                    Dim askForward As Double
                                    ' These per-type rate sets are used for the forwards, premiums
                                    ' and deltas of this feed, and are stored in its site caches.
                                    bidRateSet = rateTable(internalOptionType, PriceValueTypes.Bid)
                                    askRateSet = rateTable(internalOptionType, PriceValueTypes.Ask)
                                    If isManual Then
                                        ' The manual vol status uses the override vol as both raw
                                        ' and trader vol, marks it Success, and takes StrikePrice
                                        ' and the underlying override as its strike and
                                        ' underlying.
                                        Dim manualStatus As volStatusCache = volStatusCache.CreateCache(CDbl(OverrideVolatility), CDbl(OverrideVolatility), genericStatus.Success, StrikePrice, CDbl(OverrideUnderlyingValue))
                                        bidVol = volCache.CreateCache(manualStatus)
                                        askVol = bidVol
                                        Dim forwardOverride As Double? = OverrideForwardRate
                                        ' Manual mode requires OverrideForwardRate to hold a
                                        ' value; Nullable.Value throws otherwise.
                                        bidForward = forwardOverride.Value
                                        askForward = bidForward
                                    Else
                                        ' With exactly two quote points, the strike is solved
                                        ' again across both points at the option's own days to
                                        ' expiry. This replaces the value left by the last loop
                                        ' pass.
                                        If Not IsUsingStrike AndAlso rateTable(PriceValueTypes.Bid).Quotes.Count = 2 Then
                                            bidStrike = SolveImpliedVolatility(priceBook.PriceFor(PriceValueTypes.Bid), priceBook.MidPrice, rateTable(PriceValueTypes.Bid).DayCache, daysToExpiry, rateTable(PriceValueTypes.Bid).Quotes(0), rateTable(PriceValueTypes.Bid).Quotes(1), feed.ComputeAdjustedCalendarTime(rateTable(PriceValueTypes.Bid).DayCache, daysToExpiry), feed.Type, bidRateSet.Domestic, bidRateSet.Foreign, Double.MinValue)
                                            askStrike = SolveImpliedVolatility(priceBook.PriceFor(PriceValueTypes.Ask), priceBook.MidPrice, rateTable(PriceValueTypes.Ask).DayCache, daysToExpiry, rateTable(PriceValueTypes.Ask).Quotes(0), rateTable(PriceValueTypes.Ask).Quotes(1), feed.ComputeAdjustedCalendarTime(rateTable(PriceValueTypes.Ask).DayCache, daysToExpiry), feed.Type, askRateSet.Domestic, askRateSet.Foreign, Double.MinValue)
                                        End If
                                        ' The side's vol is interpolated between the lower and
                                        ' upper statuses at the option's own days to expiry. When
                                        ' the rows are shared, the ask reuses the bid result, so
                                        ' both sides have the same vols before the trader
                                        ' adjustment.
                                        bidVol = InterpolateVolCache(rateTable(PriceValueTypes.Bid).SettlementDayCache, daysToExpiry, rateTable(PriceValueTypes.Bid), bidLowerVol, bidUpperVol, AllowOneOfOutRangeMaxDTE)
                                        If bidRow = askRow Then
                                            askVol = bidVol
                                        Else
                                            askVol = InterpolateVolCache(rateTable(PriceValueTypes.Ask).SettlementDayCache, daysToExpiry, rateTable(PriceValueTypes.Ask), askLowerVol, askUpperVol, AllowOneOfOutRangeMaxDTE)
                                        End If
                                        ' Worked examples. If only bid succeeded with raw 0.12,
                                        ' bid trader is 0.12 and ask trader is bid trader +
                                        ' 0.0073. If both succeeded and they are crossed, say bid
                                        ' 0.11 and ask 0.10, bid trader is 0.105 - 0.00365 =
                                        ' 0.10135 and ask trader is the bid trader + 0.0073.
                                        Dim volAdjust As Double = 0.0073
                                        Dim bidTrader As Double
                                        Dim askTrader As Double
                                        Dim adjustVols As Boolean = True
                                        ' Only one of these branches can adjust the trader vols.
                                        ' If both sides failed and are not crossed, or the sides
                                        ' are in order, the vols are kept as solved.
                                        If bidVol.Status = genericStatus.Success And Not (askVol.Status = genericStatus.Success) Then
                                            bidTrader = bidVol.Raw
                                            askTrader = bidVol.Trader + volAdjust
                                        ElseIf Not (bidVol.Status = genericStatus.Success) And askVol.Status = genericStatus.Success Then
                                            ' For example, if the ask succeeded with raw and
                                            ' trader vol 0.13 and the bid failed, the ask trader
                                            ' vol is 0.13 and the bid trader vol is 0.13 - 0.0073
                                            ' = 0.1227.
                                            askTrader = askVol.Raw
                                            bidTrader = askVol.Trader - volAdjust
                                        ElseIf bidVol.Raw > askVol.Raw Then
                                            bidTrader = (bidVol.Raw + askVol.Raw) / 2 - volAdjust / 2
                                            askTrader = bidTrader + volAdjust
                                        Else
                                            adjustVols = False
                                        End If
                                        If adjustVols Then
                                            ' Only the trader vol changes. Raw vol, status, strike
                                            ' and underlying are carried over, and the rebuilt
                                            ' volCache keeps the original lower and upper
                                            ' statuses.
                                            Dim bidAdjusted As volStatusCache = volStatusCache.CreateCache(bidVol.Raw, bidTrader, bidVol.Status, bidVol.Strike, bidVol.Underlying)
                                            bidVol = volCache.CreateCache(bidAdjusted, bidVol.Lower, bidVol.Upper)
                                            Dim askAdjusted As volStatusCache = volStatusCache.CreateCache(askVol.Raw, askTrader, askVol.Status, askVol.Strike, askVol.Underlying)
                                            askVol = volCache.CreateCache(askAdjusted, askVol.Lower, askVol.Upper)
                                        End If
                                        Try
                                            ' The forward depends on the side's underlying price,
                                            ' its rate set, the feed-adjusted calendar time and
                                            ' the day cache's days in year.
                                            bidForward = ComputeForwardRate(priceBook.PriceFor(PriceValueTypes.Bid), bidRateSet, feed.ComputeAdjustedCalendarTime(rateTable(PriceValueTypes.Bid).DayCache, daysToExpiry), rateTable(PriceValueTypes.Bid).DayCache.daysInYear)
                                        Catch ex As Exception
                                            ' A failed forward leaves 0. The premium at 385 is
                                            ' then skipped, so the raw premium stays 0 and no
                                            ' exception is recorded for that side.
                                            bidForward = 0
                                        End Try
                                        Try
                                            askForward = ComputeForwardRate(priceBook.PriceFor(PriceValueTypes.Ask), askRateSet, feed.ComputeAdjustedCalendarTime(rateTable(PriceValueTypes.Bid).DayCache, daysToExpiry), rateTable(PriceValueTypes.Ask).DayCache.daysInYear)
                                        Catch ex As Exception
                                            askForward = 0
                                        End Try
                                    End If
                                    ' Trader delta is recomputed only when the trader vol differs
                                    ' from the raw vol. Otherwise it equals the raw delta.
                                    If IsUsingStrike Then
                                        ' The result of CalculateVegaValue at the raw vol, passed
                                        ' through ApplySign, becomes the side's raw delta.
                                        bidDelta = ApplySign(CalculateVegaValue(internalOptionType, priceBook.PriceFor(PriceValueTypes.Bid), bidStrike, feed.ComputeAdjustedCalendarTime(rateTable(PriceValueTypes.Bid).DayCache, daysToExpiry), bidVol.Raw, bidRateSet.Domestic, bidRateSet.Foreign, rateTable(PriceValueTypes.Bid).DayCache.daysInYear))
                                        askDelta = ApplySign(CalculateVegaValue(internalOptionType, priceBook.PriceFor(PriceValueTypes.Ask), askStrike, feed.ComputeAdjustedCalendarTime(rateTable(PriceValueTypes.Bid).DayCache, daysToExpiry), askVol.Raw, askRateSet.Domestic, askRateSet.Foreign, rateTable(PriceValueTypes.Ask).DayCache.daysInYear))
                                        If bidVol.Raw <> bidVol.Trader Then
                                            bidTraderDelta = ApplySign(CalculateVegaValue(internalOptionType, priceBook.PriceFor(PriceValueTypes.Bid), bidStrike, feed.ComputeAdjustedCalendarTime(rateTable(PriceValueTypes.Bid).DayCache, daysToExpiry), bidVol.Trader, bidRateSet.Domestic, bidRateSet.Foreign, rateTable(PriceValueTypes.Bid).DayCache.daysInYear))
                                        Else
                                            bidTraderDelta = bidDelta
                                        End If
                                        If askVol.Raw = askVol.Trader Then
                                            askTraderDelta = askDelta
                                        Else
                                            askTraderDelta = ApplySign(CalculateVegaValue(internalOptionType, priceBook.PriceFor(PriceValueTypes.Ask), askStrike, feed.ComputeAdjustedCalendarTime(rateTable(PriceValueTypes.Bid).DayCache, daysToExpiry), askVol.Trader, askRateSet.Domestic, askRateSet.Foreign, rateTable(PriceValueTypes.Ask).DayCache.daysInYear))
                                        End If
                                        ' In strike mode, these pairs replace the shared default
                                        ' delta caches. The site caches built below store the raw
                                        ' and trader values together.
                                        bidDeltaCache = New valueCache(bidDelta, bidTraderDelta)
                                        askDeltaCache = New valueCache(askDelta, askTraderDelta)
                                    End If
                                    ' Pricing needs a positive forward. Otherwise the premium is 0
                                    ' and bidPremiumError stays Nothing.
                                    If bidForward > 0 Then
                                        Try
                                            ' A failed premium leaves the raw premium at 0 and
                                            ' records the exception. The exception travels in the
                                            ' site cache and, through valueErrors, into
                                            ' BuildPriceLevels.
                                            bidRawPremium = Me.calculateRawPremium(priceBook.PriceFor(PriceValueTypes.Bid), bidStrike, feed.ComputeAdjustedCalendarTime(rateTable(PriceValueTypes.Bid).DayCache, daysToExpiry), bidVol.Raw, bidRateSet, rateTable(PriceValueTypes.Bid).DayCache.daysInYear)
                                        Catch ex As Exception
                                            bidPremiumError = ex
                                        End Try
                                    End If
                                    If askForward > 0 Then
                                        Try
                                            askRawPremium = Me.calculateRawPremium(priceBook.PriceFor(PriceValueTypes.Ask), askStrike, feed.ComputeAdjustedCalendarTime(rateTable(PriceValueTypes.Bid).DayCache, daysToExpiry), askVol.Raw, askRateSet, rateTable(PriceValueTypes.Ask).DayCache.daysInYear)
                                        Catch ex As Exception
                                            askPremiumError = ex
                                        End Try
                                    End If
                                    ' The premium caches hold raw premium, forward, strike, option
                                    ' type and side. Indexing a site or premium with a feed value
                                    ' gives the quoted value for that feed value.
                                    bidPremium = New premiumCache(bidRawPremium, bidForward, bidStrike, internalOptionType, PriceValueTypes.Bid)
                                    askPremium = New premiumCache(askRawPremium, askForward, askStrike, internalOptionType, PriceValueTypes.Ask)
                                    ' Each site cache bundles everything the account caches, mid
                                    ' and reference steps read later: premium, feed, vol, rates,
                                    ' error, interpolation settings, delta and price book.
                                    bidSite = New siteOptionDataCache(bidPremium, feed, bidVol, valueDate, bidRateSet, bidPremiumError, bidInterp, bidDeltaCache, priceBook)
                                    askSite = New siteOptionDataCache(askPremium, feed, askVol, valueDate, askRateSet, askPremiumError, askInterp, askDeltaCache, priceBook)
                                    ' Only results without rate overrides are written back to the
                                    ' shared option cache entry.
                                    If Not hasOverrides Then
                                        optionCache.CallCache = bidSite
                                        optionCache.PutCache = askSite
                                    End If
                                End If
                            End If

                            ' Only accepted feeds add account caches. A rejected feed's messages
                            ' stay in the row problem lists, which are read only if its side ends
                            ' with no level.
                            If feedOk Then
                                Dim feedValue As Double = 0
                                If Not isManual Then
                                    ' The feed value is taken from the first bid quote's settings.
                                    ' Manual quotes use 0.
                                    feedValue = ResolveFeedValue(rateTable(PriceValueTypes.Bid).Quotes(0).Settings, feed, modelSettings)
                                End If
                                Dim values As New Dictionary(Of PriceValueTypes, Double)
                                ' Indexing each side's site by the feed value gives the value to
                                ' round. Its exception goes into valueErrors under the same key.
                                values.Add(PriceValueTypes.Bid, bidSite(feedValue))
                                values.Add(PriceValueTypes.Ask, askSite(feedValue))
                                Dim valueErrors As New Dictionary(Of PriceValueTypes, Exception)
                                valueErrors.Add(PriceValueTypes.Bid, bidSite.exception)
                                valueErrors.Add(PriceValueTypes.Ask, askSite.exception)
                                Dim bidLevels As priceDataLevels
                                Dim askLevels As priceDataLevels
                                ' Feeds with a provider id get one unrounded level per side here.
                                ' Their increments and spread are applied during aggregation at
                                ' 476.
                                If feed.BTLPFeedID <> 0 Then
                                    bidLevels = priceDataLevels.Create(Nothing, bidSite(feedValue), Nothing)
                                    askLevels = priceDataLevels.Create(Nothing, askSite(feedValue), Nothing)
                                Else
                                    ' Feeds without a provider id are rounded once here, with the
                                    ' global increments and minimum spread.
                                    Dim levels As Dictionary(Of PriceValueTypes, priceDataLevels) = BuildPriceLevels(values, valueErrors, bidIncrement, askIncrement, minSpread)
                                    bidLevels = levels(PriceValueTypes.Bid)
                                    askLevels = levels(PriceValueTypes.Ask)
                                End If
                                ' Each account cache combines the site, the rounded levels, the
                                ' vol cap, the feed value, the settings age limit and timestamp,
                                ' the manual flag, the rows, days to expiry, the feed's position
                                ' and the shared interpolation feed lists and configs.
                                Dim bidAccount As New accountOptionDataCache(bidSite, bidLevels, maxVol, feedValue, maxSettingsAge, settingsTimestamp, isManual, feedRows, daysToExpiry, feedIndex, _companyPrices2.DenyAnyInterpolationFeedIDs, _companyPrices2.AllowFixedInterpolationFeedIDs, settingsCurrent, _companyPrices2.CachedConfigs)
                                Dim askAccount As New accountOptionDataCache(askSite, askLevels, maxVol, feedValue, maxSettingsAge, settingsTimestamp, isManual, feedRows, daysToExpiry, feedIndex, _companyPrices2.DenyAnyInterpolationFeedIDs, _companyPrices2.AllowFixedInterpolationFeedIDs, settingsCurrent, _companyPrices2.CachedConfigs)
                                Dim cacheLists As CacheListsByPriceType = Nothing
                                ' Feeds are grouped by BTLPFeedID. Every feed with id 0 lands in
                                ' one group, which becomes the starting aggregate at 456.
                                If Not feedCaches.TryGetValue(feed.BTLPFeedID, cacheLists) Then
                                    cacheLists = New CacheListsByPriceType
                                End If
                                Dim cacheList As accountOptionDataCacheList = Nothing
                                If Not cacheLists.TryGetValue(PriceValueTypes.Bid, cacheList) Then
                                    cacheList = New accountOptionDataCacheList
                                End If
                                ' A list created by TryGetValue on a miss is not yet stored, so
                                ' each list is written back to the dictionary after the add. Bid
                                ' and ask are both added for every accepted feed.
                                cacheList.Add(bidAccount)
                                cacheLists(PriceValueTypes.Bid) = cacheList
                                If Not cacheLists.TryGetValue(PriceValueTypes.Ask, cacheList) Then
                                    cacheList = New accountOptionDataCacheList
                                End If
                                cacheList.Add(askAccount)
                                cacheLists(PriceValueTypes.Ask) = cacheList
                                ' The group is stored back by BTLPFeedID, which also registers a
                                ' group created on first use.
                                feedCaches(feed.BTLPFeedID) = cacheLists
                            End If
                        End SyncLock
                    End If
                    TraceCall("")
                Next

                Dim aggregate As CacheListsByPriceType = Nothing
                ' Group 0 entries are carried into the aggregate as built. Each non-zero group
                ' adds just its best bid and best ask below.
                If Not feedCaches.TryGetValue(0, aggregate) Then
                    aggregate = New CacheListsByPriceType
                End If
                Dim levelValues As New Dictionary(Of PriceValueTypes, Double)
                Dim levelErrors As New Dictionary(Of PriceValueTypes, Exception)
                ' Dictionary enumeration order does not matter here, because the aggregate lists
                ' are sorted again before they are written to the depth entry.
                For Each feedEntry As KeyValuePair(Of Integer, CacheListsByPriceType) In feedCaches
                    If feedEntry.Key <> 0 Then
                        ' CopySortedCaches returns sorted copies, and element 0 is taken as the
                        ' group's best. A group always has at least one entry per side, so index 0
                        ' exists.
                        Dim sortedBid As accountOptionDataCacheList = CopySortedCaches(PriceValueTypes.Bid, feedEntry.Value(PriceValueTypes.Bid))
                        Dim sortedAsk As accountOptionDataCacheList = CopySortedCaches(PriceValueTypes.Ask, feedEntry.Value(PriceValueTypes.Ask))
                        Dim topBid As accountOptionDataCache = sortedBid(0)
                        Dim topAsk As accountOptionDataCache = sortedAsk(0)
                        levelValues = New Dictionary(Of PriceValueTypes, Double)
                        levelErrors = New Dictionary(Of PriceValueTypes, Exception)
                        levelValues.Add(PriceValueTypes.Bid, topBid.value.Raw)
                        levelValues.Add(PriceValueTypes.Ask, topAsk.value.Raw)
                        levelErrors.Add(PriceValueTypes.Bid, topBid.value.Exception)
                        levelErrors.Add(PriceValueTypes.Ask, topAsk.value.Exception)
                        ' All three group parameters come from the top bid's BTLP_lpID and are
                        ' applied to both sides.
                        Dim feedMinSpread As Double = ParseRateForMonth(topBid.feedInfoUsed.BTLP_lpID)
                        Dim feedBidIncrement As Double = LookupRate(topBid.feedInfoUsed.BTLP_lpID)
                        Dim feedAskIncrement As Double = LookupBackupRate(topBid.feedInfoUsed.BTLP_lpID)
                        ' Rounding happens in two stages. Levels are first built with the
                        ' provider's increments and spread, then their trader values are rebuilt
                        ' with the global increments and spread.
                        Dim feedLevels As Dictionary(Of PriceValueTypes, priceDataLevels) = BuildPriceLevels(levelValues, levelErrors, feedBidIncrement, feedAskIncrement, feedMinSpread)
                        levelValues.Clear()
                        ' Only the trader values from the provider stage are passed on. The errors
                        ' from the top levels are carried unchanged into the global stage.
                        levelValues.Add(PriceValueTypes.Bid, feedLevels(PriceValueTypes.Bid).Trader)
                        levelValues.Add(PriceValueTypes.Ask, feedLevels(PriceValueTypes.Ask).Trader)
                        Dim aggLevels As Dictionary(Of PriceValueTypes, priceDataLevels) = BuildPriceLevels(levelValues, levelErrors, bidIncrement, askIncrement, minSpread)
                        Dim aggList As accountOptionDataCacheList = Nothing
                        If Not aggregate.TryGetValue(PriceValueTypes.Bid, aggList) Then
                            aggList = New accountOptionDataCacheList
                        End If
                        ' The group adds one entry per side, built from its top account cache and
                        ' the level from the second rounding stage. A group with five bid feeds
                        ' still adds one bid entry.
                        aggList.Add(New accountOptionDataCache(topBid, aggLevels(PriceValueTypes.Bid)))
                        aggregate(PriceValueTypes.Bid) = aggList
                        aggList = Nothing
                        If Not aggregate.TryGetValue(PriceValueTypes.Ask, aggList) Then
                            aggList = New accountOptionDataCacheList
                        End If
                        aggList.Add(New accountOptionDataCache(topAsk, aggLevels(PriceValueTypes.Ask)))
                        aggregate(PriceValueTypes.Ask) = aggList
                    End If
                Next

                ' If no feed produced a level, the aggregate is empty. In that case bidCache and
                ' askCache keep whatever was read at the top of the method.
                If aggregate.Count > 0 Then
                    ' Since bid and ask are always added as a pair, both keys exist once the
                    ' aggregate is non-empty. The sorted best of each side becomes bidCache and
                    ' askCache.
                    depthEntry.AccountDataLevels(PriceValueTypes.Bid) = CopySortedCaches(PriceValueTypes.Bid, aggregate(PriceValueTypes.Bid))
                    depthEntry.AccountDataLevels(PriceValueTypes.Ask) = CopySortedCaches(PriceValueTypes.Ask, aggregate(PriceValueTypes.Ask))
                    bidCache = depthEntry.AccountDataLevels(PriceValueTypes.Bid)(0)
                    askCache = depthEntry.AccountDataLevels(PriceValueTypes.Ask)(0)
                    Dim aggregateType As AggregateFeedType = _companyPrices2.AggregateModelsType
                    If _aggregateFeedTypeOverride.HasValue Then
                        ' HasValue has just been tested, so this always yields the override value.
                        aggregateType = _aggregateFeedTypeOverride.GetValueOrDefault(aggregateType)
                    End If
                    ' BestOf and Average add one synthetic level built from all the levels. Manual
                    ' quotes never take this path.
                    If (aggregateType = AggregateFeedType.BestOf Or aggregateType = AggregateFeedType.Average) And Not isManual Then
                        TraceCall("")
                        Dim aggVols As New List(Of volCache)
                        Dim aggRates As New List(Of InterestRates)
                        Dim aggSpots As New List(Of Double)
                        Dim sides As PriceValueTypes() = New PriceValueTypes() {PriceValueTypes.Bid, PriceValueTypes.Ask}
                        For sideIndex As Integer = 0 To sides.Length - 1
                            Dim side As PriceValueTypes = sides(sideIndex)
                            Dim volsByFeed As New Dictionary(Of Integer, KeyValuePair(Of volCache, Double))
                            Dim ratesList As New List(Of InterestRates)
                            Dim spotList As New List(Of Double)
                            ' Only the per-feed levels are scanned here, because the synthetic
                            ' level is inserted after this loop.
                            For Each accountEntry As accountOptionDataCache In depthEntry.AccountDataLevels(side)
                                Dim weight As Double = 1
                                ' TryGetValue resets weight to 0 when the key is missing, so it
                                ' has to be set back to 1 here. Without this, unweighted feeds
                                ' would count for nothing in PickVolCache.
                                If Not _companyPrices2.AggregateFeedsWeights.TryGetValue(accountEntry.feedInfoUsed.BaseID, weight) Then
                                    weight = 1
                                End If
                                ' Only successful vols, and OutOfRange vols when the quote allows
                                ' them, contribute a vol, rates and spot to the side's aggregate.
                                If accountEntry.volatility.Status = genericStatus.Success OrElse (accountEntry.volatility.Status = genericStatus.OutOfRange And _aggregateIncludeOutOfRangeVols) Then
                                    ' Dictionary.Add throws on a duplicate key, so each BaseID may
                                    ' appear only once per side among the levels in
                                    ' AccountDataLevels.
                                    volsByFeed.Add(accountEntry.feedInfoUsed.BaseID, New KeyValuePair(Of volCache, Double)(accountEntry.volatility, weight))
                                    If accountEntry.interestRates IsNot Nothing Then
                                        ratesList.Add(accountEntry.interestRates)
                                    End If
                                    spotList.Add(accountEntry.settings.SpotRate)
                                ElseIf volsByFeed.Count = 0 Then
                                    weight = 0
                                    volsByFeed.Add(accountEntry.feedInfoUsed.BaseID, New KeyValuePair(Of volCache, Double)(accountEntry.volatility, weight))
                                End If
                            Next
                            ' PickVolCache chooses the side's vol from the weighted entries, and
                            ' AverageInterestRates combines the rates of the qualifying levels.
                            aggVols.Add(PickVolCache(volsByFeed))
                            aggRates.Add(AverageInterestRates(ratesList))
                            ' Enumerable.Average throws on an empty sequence. At least one level
                            ' per side must pass the status test at 521, or the aggregate step
                            ' fails.
                            aggSpots.Add(spotList.Average())
                        Next
                        Dim aggFeed As OptionFeedInfo
                        Dim aggStatus As genericStatus
                        ' The synthetic level uses the feed settings stored under id 998 for
                        ' Average and under id 999 for BestOf. Under BestOf the status is Success
                        ' and each side keeps its own picked vol, rates and spot.
                        If aggregateType = AggregateFeedType.Average Then
                            aggFeed = _companyPrices2.SettingsFeeds(998)
                            ' The status is Success only when both sides succeed. Otherwise it is
                            ' the bid's status when the bid failed, or else the ask's.
                            If aggVols(0).Status = genericStatus.Success Then
                                If aggVols(1).Status <> genericStatus.Success Then
                                    aggStatus = aggVols(1).Status
                                Else
                                    aggStatus = aggVols(0).Status
                                End If
                            Else
                                aggStatus = aggVols(0).Status
                            End If
                            ' Average mode collapses both sides to the mean. For example, bid 0.10
                            ' and ask 0.12 give 0.11 on both sides. The strike and underlying in
                            ' the vol status are set to 0.
                            aggVols(0) = volCache.CreateCache(volStatusCache.CreateCache((aggVols(0).Raw + aggVols(1).Raw) / 2, (aggVols(0).Trader + aggVols(1).Trader) / 2, aggStatus, 0, 0))
                            aggVols(1) = aggVols(0)
                            ' Under Average, the ask side also uses the bid-side averaged rates,
                            ' and both spots become the mean of the two side means.
                            aggRates(1) = aggRates(0)
                            aggSpots(0) = (aggSpots(0) + aggSpots(1)) / 2
                            aggSpots(1) = aggSpots(0)
                        Else
                            aggFeed = _companyPrices2.SettingsFeeds(999)
                            aggStatus = genericStatus.Success
                        End If
                        ' The best per-feed bid level supplies the day cache and time value, with
                        ' the synthetic feed's own adjustment applied. The result is used for
                        ' every solve, delta, forward and premium of the synthetic level.
                        Dim aggTime As Double = aggFeed.ComputeAdjustedCalendarTime(bidCache.daysToExpire, bidCache.TimeValue)
                        Dim aggBidStrike As Double
                        Dim aggAskStrike As Double
                        Dim aggBidDelta As Double
                        Dim aggAskDelta As Double
                        Dim aggBidTraderDelta As Double
                        Dim aggAskTraderDelta As Double
                        If Not IsUsingStrike Then
                            ' Unlike the per-feed solves, which pass Double.MinValue, the
                            ' aggregated raw vol is passed as the last argument here.
                            aggBidStrike = SolveImpliedVolatility(bidCache.underlying.PriceFor(PriceValueTypes.Bid), bidCache.underlying.MidPrice, bidCache.daysToExpire, bidCache.TimeValue, Nothing, Nothing, aggTime, FeedTypes.None, aggRates(0).Domestic, aggRates(0).Foreign, aggVols(0).Raw)
                            aggAskStrike = SolveImpliedVolatility(askCache.underlying.PriceFor(PriceValueTypes.Ask), askCache.underlying.MidPrice, bidCache.daysToExpire, bidCache.TimeValue, Nothing, Nothing, aggTime, FeedTypes.None, aggRates(1).Domestic, aggRates(1).Foreign, aggVols(1).Raw)
                            ' In delta mode, both sides take the configured Delta as raw and
                            ' trader delta, as the per-feed path does.
                            aggBidDelta = Delta
                            aggAskDelta = aggBidDelta
                            aggBidTraderDelta = aggBidDelta
                            aggAskTraderDelta = aggAskDelta
                        Else
                            aggBidStrike = StrikePrice
                            aggAskStrike = aggBidStrike
                            ' In strike mode, the aggregated raw vol gives the raw delta. Each
                            ' trader delta is recomputed only when that side's trader vol differs
                            ' from its raw vol.
                            aggBidDelta = ApplySign(CalculateVegaValue(internalOptionType, bidCache.underlying.PriceFor(PriceValueTypes.Bid), aggBidStrike, aggTime, aggVols(0).Raw, aggRates(0).Domestic, aggRates(0).Foreign, bidCache.daysToExpire.daysInYear))
                            If aggVols(0).Raw = aggVols(0).Trader Then
                                aggBidTraderDelta = aggBidDelta
                            Else
                                aggBidTraderDelta = ApplySign(CalculateVegaValue(internalOptionType, bidCache.underlying.PriceFor(PriceValueTypes.Bid), aggBidStrike, aggTime, aggVols(0).Trader, aggRates(0).Domestic, aggRates(0).Foreign, bidCache.daysToExpire.daysInYear))
                            End If
                            aggAskDelta = ApplySign(CalculateVegaValue(internalOptionType, askCache.underlying.PriceFor(PriceValueTypes.Ask), aggAskStrike, aggTime, aggVols(1).Raw, aggRates(1).Domestic, aggRates(1).Foreign, bidCache.daysToExpire.daysInYear))
                            If aggVols(1).Raw = aggVols(1).Trader Then
                                aggAskTraderDelta = aggAskDelta
                            Else
                                aggAskTraderDelta = ApplySign(CalculateVegaValue(internalOptionType, askCache.underlying.PriceFor(PriceValueTypes.Ask), aggAskStrike, aggTime, aggVols(1).Trader, aggRates(1).Domestic, aggRates(1).Foreign, bidCache.daysToExpire.daysInYear))
                            End If
                        End If
                        Dim aggBidDeltaCache As New valueCache(aggBidDelta, aggBidTraderDelta)
                        Dim aggAskDeltaCache As New valueCache(aggAskDelta, aggAskTraderDelta)
                        Dim aggBidForward As Double
                        Dim aggAskForward As Double
                        Try
                            ' A failed forward leaves 0, which skips the premium below, so the raw
                            ' value stays 0 with no error.
                            aggBidForward = ComputeForwardRate(bidCache.underlying.PriceFor(PriceValueTypes.Bid), aggRates(0), aggTime, bidCache.daysToExpire.daysInYear)
                        Catch ex As Exception
                            aggBidForward = 0
                        End Try
                        Try
                            aggAskForward = ComputeForwardRate(askCache.underlying.PriceFor(PriceValueTypes.Ask), aggRates(1), aggTime, bidCache.daysToExpire.daysInYear)
                        Catch ex As Exception
                            aggAskForward = 0
                        End Try
                        Dim aggBidRaw As Double = 0
                        Dim aggAskRaw As Double = 0
                        Dim aggBidError As Exception = Nothing
                        Dim aggAskError As Exception = Nothing
                        ' A premium is computed only for a non-zero vol and a positive forward.
                        ' Otherwise it stays 0 with no error.
                        If Not (aggVols(0).Raw = 0) And aggBidForward > 0 Then
                            Try
                                aggBidRaw = calculateRawPremium(bidCache.underlying.PriceFor(PriceValueTypes.Bid), aggBidStrike, aggTime, aggVols(0).Raw, aggRates(0), bidCache.daysToExpire.daysInYear)
                            Catch ex As Exception
                                aggBidError = ex
                            End Try
                        End If
                        If Not (aggVols(1).Raw = 0) And aggAskForward > 0 Then
                            Try
                                aggAskRaw = calculateRawPremium(bidCache.underlying.PriceFor(PriceValueTypes.Ask), aggAskStrike, aggTime, aggVols(1).Raw, aggRates(1), bidCache.daysToExpire.daysInYear)
                            Catch ex As Exception
                                aggAskError = ex
                            End Try
                        End If
                        ' The synthetic premiums reuse the bid level's option type handling, with
                        ' the aggregated strike, forward and raw premium for each side.
                        Dim aggBidPremium As New premiumCache(aggBidRaw, aggBidForward, aggBidStrike, internalOptionType, PriceValueTypes.Bid)
                        Dim aggAskPremium As New premiumCache(aggAskRaw, aggAskForward, aggAskStrike, internalOptionType, PriceValueTypes.Ask)
                        ' The synthetic interpolation settings hold an empty quote list in
                        ' ExactMatch mode, with the side's aggregated rates and spot and the best
                        ' bid level's day cache and option date.
                        Dim aggBidInterp As New InterpolationSettings(New CurveSnapshot(New List(Of CalendarContext), Date.UtcNow, InterpolationMode.ExactMatch, aggRates(0), bidCache.daysToExpire, aggSpots(0), bidCache.daysToExpire), bidCache.daysToExpire, bidCache.DateOfOption)
                        Dim aggAskInterp As New InterpolationSettings(New CurveSnapshot(New List(Of CalendarContext), Date.UtcNow, InterpolationMode.ExactMatch, aggRates(1), bidCache.daysToExpire, aggSpots(1), bidCache.daysToExpire), bidCache.daysToExpire, bidCache.DateOfOption)
                        Dim aggBidSite As New siteOptionDataCache(aggBidPremium, aggFeed, aggVols(0), bidCache.DateOfOption, aggRates(0), aggBidError, aggBidInterp, aggBidDeltaCache, bidCache.underlying)
                        Dim aggAskSite As New siteOptionDataCache(aggAskPremium, aggFeed, aggVols(1), bidCache.DateOfOption, aggRates(1), aggAskError, aggAskInterp, aggAskDeltaCache, bidCache.underlying)
                        ' The feed value is resolved with no quote-point settings, only the
                        ' synthetic feed and the model settings.
                        Dim aggFeedValue As Double = ResolveFeedValue(Nothing, aggFeed, modelSettings)
                        Dim aggValues As New Dictionary(Of PriceValueTypes, Double)
                        ' Here the premium caches are indexed directly, whereas the per-feed path
                        ' indexes the site caches.
                        aggValues.Add(PriceValueTypes.Bid, aggBidPremium(aggFeedValue))
                        aggValues.Add(PriceValueTypes.Ask, aggAskPremium(aggFeedValue))
                        Dim aggErrors As New Dictionary(Of PriceValueTypes, Exception)
                        aggErrors.Add(PriceValueTypes.Bid, aggBidSite.exception)
                        aggErrors.Add(PriceValueTypes.Ask, aggAskSite.exception)
                        ' The synthetic level is rounded once, with the global increments and
                        ' minimum spread.
                        Dim aggPriceLevels As Dictionary(Of PriceValueTypes, priceDataLevels) = BuildPriceLevels(aggValues, aggErrors, bidIncrement, askIncrement, minSpread)
                        Dim aggBidLevels As priceDataLevels = aggPriceLevels(PriceValueTypes.Bid)
                        Dim aggAskLevels As priceDataLevels = aggPriceLevels(PriceValueTypes.Ask)
                        ' Synthetic levels have no vol cap or settings-age limit, feed index 0 and
                        ' no interpolation feed lists.
                        Dim aggBidAccount As New accountOptionDataCache(aggBidSite, aggBidLevels, Double.MaxValue, aggFeedValue, Double.MaxValue, settingsTimestamp, isManual, feedRows, bidCache.TimeValue, 0, Nothing, Nothing, settingsCurrent, bidCache.ExpiryTable)
                        Dim aggAskAccount As New accountOptionDataCache(aggAskSite, aggAskLevels, Double.MaxValue, aggFeedValue, Double.MaxValue, settingsTimestamp, isManual, feedRows, bidCache.TimeValue, 0, Nothing, Nothing, settingsCurrent, bidCache.ExpiryTable)
                        ' Whether depth is shown comes from configuration, unless the quote
                        ' carries its own override.
                        Dim showDepth As Boolean = _companyPrices2.AggregateShowDepth
                        If _aggregateShowDepthOverride.HasValue Then
                            showDepth = _aggregateShowDepthOverride.GetValueOrDefault(showDepth)
                        End If
                        ' Without depth, only the synthetic level remains. With depth, it is
                        ' inserted above the per-feed levels.
                        If Not showDepth Then
                            depthEntry.AccountDataLevels(PriceValueTypes.Bid).Clear()
                            depthEntry.AccountDataLevels(PriceValueTypes.Ask).Clear()
                        End If
                        ' The synthetic level takes index 0 on each side. It then becomes bidCache
                        ' and askCache, which drive the reported Bid and Ask and the mid and
                        ' reference step.
                        depthEntry.AccountDataLevels(PriceValueTypes.Bid).Insert(0, aggBidAccount)
                        depthEntry.AccountDataLevels(PriceValueTypes.Ask).Insert(0, aggAskAccount)
                        bidCache = aggBidAccount
                        askCache = aggAskAccount
                        TraceCall("")
                    End If
                End If

                ' With no level at all, the side reports 0 plus an error built from every row's
                ' problem messages.
                If bidCache Is Nothing Then
                    Dim bidProblemText As String = ""
                    For Each problem As KeyValuePair(Of Integer, List(Of String)) In bidProblems
                        Dim messages As List(Of String) = problem.Value
                        If messages.Count > 0 Then
                            bidProblemText &= String.Format("", problem.Key, String.Join("", messages.ToArray()))
                        End If
                    Next
                    rawValues.Add(PriceValueTypes.Bid, 0)
                    errors.Add(PriceValueTypes.Bid, New Exception(String.Format("", bidProblemText)))
                ElseIf bidCache.value.Exception Is Nothing And bidCache.status = PriceDataStatus.OK Then
                    rawValues.Add(PriceValueTypes.Bid, bidCache.value.Raw)
                    errors.Add(PriceValueTypes.Bid, bidCache.value.Exception)
                Else
                    errors.Add(PriceValueTypes.Bid, New Exception(""))
                End If

                If askCache Is Nothing Then
                    Dim askProblemText As String = ""
                    For Each problem As KeyValuePair(Of Integer, List(Of String)) In askProblems
                        Dim messages As List(Of String) = problem.Value
                        If messages.Count > 0 Then
                            askProblemText &= String.Format("", problem.Key, String.Join("", messages.ToArray()))
                        End If
                    Next
                    rawValues.Add(PriceValueTypes.Ask, 0)
                    errors.Add(PriceValueTypes.Ask, New Exception(String.Format("", askProblemText)))
                ElseIf askCache.value.Exception Is Nothing And askCache.status = PriceDataStatus.OK Then
                    rawValues.Add(PriceValueTypes.Ask, askCache.value.Raw)
                    errors.Add(PriceValueTypes.Ask, askCache.value.Exception)
                Else
                    errors.Add(PriceValueTypes.Ask, New Exception(""))
                End If
                TraceCall("")
            End If

            ' Mid, theoretical and reference values are derived only for requests other than Bid
            ' or Ask. They need both sides.
            If Not (r = PriceValueTypes.Bid) And Not (r = PriceValueTypes.Ask) Then
                TraceCall("")
                ' Both sides must have a level. If either is missing, no Mid, Theoretical or
                ' reference value is added, and those levels keep their earlier contents.
                If bidCache IsNot Nothing And askCache IsNot Nothing Then
                    ' The existing mid account decides whether the mid and theoretical values need
                    ' rebuilding. If it is still current, its raw value is reported as it is.
                    Dim midAccount As accountOptionDataCache = GetAccountCache(PriceValueTypes.Mid)
                    ' The theoretical value is nested inside this block, so it is refreshed only
                    ' when the mid is being refreshed.
                    If midAccount Is Nothing OrElse midAccount.NeedsRecalculation(x, Me) Then
                        Dim midStatus As genericStatus
                        ' For example, a Success bid with an OutOfRange ask gives a Failed mid
                        ' status.
                        If bidCache.volatility.Status = genericStatus.Success And askCache.volatility.Status = genericStatus.Success Then
                            midStatus = genericStatus.Success
                        Else
                            midStatus = genericStatus.Failed
                        End If
                        Dim midStrike As Double
                        If bidCache.strikeStatus = genericStatus.Failed Or askCache.strikeStatus = genericStatus.Failed Then
                            midStrike = 0
                        Else
                            ' For example, strikes of 1.1000 and 1.1020 give a mid strike of
                            ' 1.1010.
                            midStrike = (bidCache.Strike + askCache.Strike) / 2
                        End If
                        ' The mid trader vol is the mean of the two raw vols, not of the trader
                        ' vols. The strike is 0 if either side's strike failed.
                        Dim midVolStatus As volStatusCache = volStatusCache.CreateCache((bidCache.volatility.Raw + askCache.volatility.Raw) / 2, (bidCache.volatility.Raw + askCache.volatility.Raw) / 2, midStatus, midStrike, (bidCache.volatility.Underlying + askCache.volatility.Underlying) / 2)
                        Dim midVol As volCache = volCache.CreateCache(midVolStatus)
                        ' For example, domestic rates of 0.03 and 0.05 give 0.04. The foreign rate
                        ' is averaged the same way.
                        Dim midIrValues As New IRValues((bidCache.interestRates.Domestic + askCache.interestRates.Domestic) / 2, (bidCache.interestRates.Foreign + askCache.interestRates.Foreign) / 2)
                        Dim midRates As New InterestRates(midIrValues)
                        ' The mid forward uses the ask's mid underlying price with the averaged
                        ' rates, and the bid's time value and days in year.
                        Dim midForward As Double = ComputeForwardRate(askCache.underlying.MidPrice, midRates, bidCache.dte_calculate_value, bidCache.settings.DayCache.daysInYear)
                        ' The mid premium is priced at the bid strike with the mid vol and mid
                        ' rates, not at the averaged strike.
                        Dim midPremium As New premiumCache(calculateRawPremium(bidCache.underlying.MidPrice, bidCache.Strike, bidCache.dte_calculate_value, midVol.Raw, midRates, bidCache.settings.DayCache.daysInYear), midForward, bidCache.Strike, internalOptionType, PriceValueTypes.Mid)
                        Dim midSite As New siteOptionDataCache(midPremium, bidCache.feedInfoUsed, midVol, valueDate, midRates, Nothing, bidCache.settings, bidCache.Delta, bidCache.underlying)
                        ' The mid account has no price levels, no vol cap, feed value 0 and feed
                        ' index 0. It reuses the bid level's settings and delta.
                        midAccount = New accountOptionDataCache(midSite, Nothing, Double.MaxValue, 0, maxSettingsAge, settingsTimestamp, isManual, feedRows, bidCache.TimeValue, 0, _companyPrices2.DenyAnyInterpolationFeedIDs, _companyPrices2.AllowFixedInterpolationFeedIDs, settingsCurrent, _companyPrices2.CachedConfigs)
                        depthEntry.AccountDataLevels(PriceValueTypes.Mid) = New accountOptionDataCacheList(midAccount)
                        depthEntry.AccountDataLevels(PriceValueTypes.Mid).Add(midAccount)

                        Dim theoAccount As accountOptionDataCache = GetAccountCache(PriceValueTypes.Theoretical)
                        If theoAccount Is Nothing OrElse theoAccount.NeedsRecalculation(x, Me) Then
                            ' The theoretical value uses the Theoretical underlying price, the
                            ' bid's raw vol and the mid rates, at the bid strike.
                            Dim theoForward As Double = ComputeForwardRate(bidCache.underlying.PriceFor(PriceValueTypes.Theoretical), midRates, bidCache.dte_calculate_value, bidCache.settings.DayCache.daysInYear)
                            Dim theoPremium As New premiumCache(calculateRawPremium(bidCache.underlying.PriceFor(PriceValueTypes.Theoretical), bidCache.Strike, bidCache.dte_calculate_value, bidCache.volatility.Raw, midRates, bidCache.settings.DayCache.daysInYear), theoForward, bidCache.Strike, internalOptionType, PriceValueTypes.Theoretical)
                            Dim theoSite As New siteOptionDataCache(theoPremium, bidCache.feedInfoUsed, bidCache.volatility, valueDate, midRates, Nothing, bidCache.settings, bidCache.Delta, bidCache.underlying)
                            theoAccount = New accountOptionDataCache(theoSite, Nothing, Double.MaxValue, 0, maxSettingsAge, settingsTimestamp, isManual, feedRows, bidCache.TimeValue, 0, _companyPrices2.DenyAnyInterpolationFeedIDs, _companyPrices2.AllowFixedInterpolationFeedIDs, settingsCurrent, _companyPrices2.CachedConfigs)
                            depthEntry.AccountDataLevels(PriceValueTypes.Theoretical) = New accountOptionDataCacheList(theoAccount)
                            rawValues.Add(PriceValueTypes.Theoretical, theoAccount.value.Raw)
                        End If
                    End If
                    ' Mid is reported from either the new or the still-current account. A current
                    ' account's raw value is reported without being recomputed.
                    rawValues.Add(PriceValueTypes.Mid, midAccount.value.Raw)

                    Dim askRefAccount As accountOptionDataCache = GetAccountCache(PriceValueTypes.AskReference)
                    If askRefAccount Is Nothing OrElse askRefAccount.NeedsRecalculation(x, Me) Then
                        ' The ask reference is priced from the AskReference underlying price with
                        ' the ask level's own rates, time value and raw vol.
                        Dim askRefForward As Double = ComputeForwardRate(askCache.underlying.PriceFor(PriceValueTypes.AskReference), askCache.interestRates, askCache.dte_calculate_value, askCache.daysToExpire.daysInYear)
                        Dim askRefPremium As New premiumCache(calculateRawPremium(askCache.underlying.PriceFor(PriceValueTypes.AskReference), askCache.Strike, askCache.dte_calculate_value, askCache.volatility.Raw, askCache.interestRates, askCache.settings.DayCache.daysInYear), askRefForward, askCache.Strike, internalOptionType, PriceValueTypes.AskReference)
                        ' The ask reference keeps the larger of the premium at +ReferencePrice and
                        ' at -ReferencePrice plus 0.0001. For example, 0.0150 against 0.0148 +
                        ' 0.0001 = 0.0149 keeps 0.0150. On a tie the first value is used.
                        Dim refValue As Double = askRefPremium(askCache.ReferencePrice)
                        Dim reverseValue As Double = askRefPremium(-1 * askCache.ReferencePrice) + 0.0001
                        If refValue >= reverseValue Then
                            askRefPremium = New premiumCache(refValue, askRefForward, askCache.Strike, internalOptionType, PriceValueTypes.AskReference)
                        Else
                            askRefPremium = New premiumCache(reverseValue, askRefForward, askCache.Strike, internalOptionType, PriceValueTypes.AskReference)
                        End If
                        Dim askRefSite As New siteOptionDataCache(askRefPremium, askCache.feedInfoUsed, askCache.volatility, valueDate, askCache.interestRates, Nothing, askCache.settings, askCache.Delta, askCache.underlying)
                        askRefAccount = New accountOptionDataCache(askRefSite, Nothing, Double.MaxValue, 0, maxSettingsAge, settingsTimestamp, isManual, feedRows, bidCache.TimeValue, 0, _companyPrices2.DenyAnyInterpolationFeedIDs, _companyPrices2.AllowFixedInterpolationFeedIDs, settingsCurrent, _companyPrices2.CachedConfigs)
                        depthEntry.AccountDataLevels(PriceValueTypes.AskReference) = New accountOptionDataCacheList(askRefAccount)
                    End If
                    ' AskReference is always reported from the cached or new account. BidReference
                    ' (754) and Theoretical (725) are added only when recomputed.
                    rawValues.Add(PriceValueTypes.AskReference, askRefAccount.value.Raw)

                    Dim bidRefAccount As accountOptionDataCache = GetAccountCache(PriceValueTypes.BidReference)
                    If bidRefAccount Is Nothing OrElse bidRefAccount.NeedsRecalculation(x, Me) Then
                        ' The bid reference mirrors the ask reference, using the bid level's
                        ' BidReference price, rates, time value and vol. Unlike the ask reference,
                        ' it takes no maximum over both signs.
                        Dim bidRefForward As Double = ComputeForwardRate(bidCache.underlying.PriceFor(PriceValueTypes.BidReference), bidCache.interestRates, bidCache.dte_calculate_value, bidCache.daysToExpire.daysInYear)
                        Dim bidRefPremium As New premiumCache(calculateRawPremium(bidCache.underlying.PriceFor(PriceValueTypes.BidReference), bidCache.Strike, bidCache.dte_calculate_value, bidCache.volatility.Raw, bidCache.interestRates, bidCache.settings.DayCache.daysInYear), bidRefForward, bidCache.Strike, internalOptionType, PriceValueTypes.BidReference)
                        Dim bidRefSite As New siteOptionDataCache(bidRefPremium, bidCache.feedInfoUsed, bidCache.volatility, valueDate, bidCache.interestRates, Nothing, bidCache.settings, bidCache.Delta, bidCache.underlying)
                        ' The bid reference carries ReferencePrice as its feed value. The ask
                        ' reference instead folds it into the premium at 734.
                        bidRefAccount = New accountOptionDataCache(bidRefSite, Nothing, Double.MaxValue, bidCache.ReferencePrice, maxSettingsAge, settingsTimestamp, isManual, feedRows, bidCache.TimeValue, 0, _companyPrices2.DenyAnyInterpolationFeedIDs, _companyPrices2.AllowFixedInterpolationFeedIDs, settingsCurrent, _companyPrices2.CachedConfigs)
                        depthEntry.AccountDataLevels(PriceValueTypes.BidReference) = New accountOptionDataCacheList(bidRefAccount)
                        rawValues.Add(PriceValueTypes.BidReference, bidRefAccount.value.Raw)
                    End If
                End If
                TraceCall("")
            End If

            TraceCall("")
            ' Only keys present in finalLevels are overwritten. On the cached path rawValues has
            ' no Bid or Ask entries, so those levels keep their earlier values.
            Dim finalLevels As Dictionary(Of PriceValueTypes, priceDataLevels) = BuildPriceLevels(rawValues, errors, bidIncrement, askIncrement, minSpread)
            ' Each type present in the result replaces the depth entry's level for that key.
            ' Levels of other types are left as they were.
            For Each level As KeyValuePair(Of PriceValueTypes, priceDataLevels) In finalLevels
                depthEntry.PriceLevels(level.Key) = level.Value
            Next
            TraceCall("")
        End SyncLock
    End Sub

End Class
End Namespace
