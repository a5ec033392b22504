Imports FxBPricesInterfaces

Namespace FxBPrices
    Partial Public Class COptionQuote

        ''' <summary>Volatility states named by the search loops: NONE means no volatility is available.</summary>
        Friend NotInheritable Class volStatus
            Friend Const NONE As genericStatus = genericStatus.Failed
        End Class

        Private _callProduct As String
        Private _putProduct As String

        ''' <summary>The tenor the expiry is given by (Nothing when it is given by date); setting one clears the date.</summary>
        Public Property ExpirationTenor As String Implements IOptionQuote.ExpirationTenor
            Get
                Return _expiration.TextValue
            End Get
            Set(value As String)
                _expiration.SetText(value)
                _cachedExpiryOffset = Nothing
            End Set
        End Property

        Public ReadOnly Property SymbolObject As ISymbol Implements IOptionQuote.SymbolObject
            Get
                Return _companyPrices?.Symbol
            End Get
        End Property

        Public ReadOnly Property Symbol As String Implements IOptionQuote.Symbol
            Get
                Return _companyPrices?.Prices?.Symbol
            End Get
        End Property

        Public ReadOnly Property SymbolLongName As String Implements IOptionQuote.SymbolLongName
            Get
                Return SymbolObject?.SymbolLongName
            End Get
        End Property

        ''' <summary>European or American; unless set, the account's configured style.</summary>
        Public Property ContractStyle As OptionContractStyle
            Get
                If _contractStyle.HasValue OrElse _companyPrices2 Is Nothing Then Return _contractStyle.GetValueOrDefault()
                Return _companyPrices2.DefaultContractStyle
            End Get
            Set(value As OptionContractStyle)
                _contractStyle = value
            End Set
        End Property

        ''' <summary>The currency a call is on (the pair's first currency unless set).</summary>
        Public Property CallProduct As String
            Get
                Return If(_callProduct, SelectCurrencyCode(1, False))
            End Get
            Set(value As String)
                _callProduct = value
            End Set
        End Property

        ''' <summary>The currency a put is on (the pair's first currency unless set).</summary>
        Public Property PutProduct As String
            Get
                Return If(_putProduct, SelectCurrencyCode(1, False))
            End Get
            Set(value As String)
                _putProduct = value
            End Set
        End Property

        Private ReadOnly Property AllowOneOfOutRangeMaxDTE As Integer
            Get
                Return If(_companyPrices2 Is Nothing, 0, _companyPrices2.AllowOneOfOfRangeMaxDTE)
            End Get
        End Property

        ''' <summary>Whether the quote of one price side can be dealt on.</summary>
        Public Function Status(ByVal priceType As PriceValueTypes) As PriceDataStatus Implements IOptionQuote.Status
            ResolvePrice(priceType, False, True)
            Dim c As accountOptionDataCache = GetAccountCache(priceType)
            If c Is Nothing OrElse c.status = PriceDataStatus.DataError OrElse c.FilteredOut Then Return PriceDataStatus.Closed
            If c.settingsDateStale Then Return PriceDataStatus.Out_of_hours
            Return PriceDataStatus.Active
        End Function

        ''' <summary>
        ''' The price of a type after (re)computing the quote: with increments and spread (incs) or as priced.
        ''' HighestBuyHighestSell is the higher of the bid and ask.
        ''' </summary>
        Private Function ResolvePrice(ByVal priceType As PriceValueTypes, ByVal gr As Boolean, ByVal incs As Boolean) As Double
            If priceType = PriceValueTypes.HighestBuyHighestSell Then Return Math.Max(ResolvePrice(PriceValueTypes.Bid, gr, incs), ResolvePrice(PriceValueTypes.Ask, gr, incs))
            Dim depth As FxOptionCache.OptionCacheEntry = getSortedPriceDepth
            SyncLock depth.SyncRoot
                UpdateOptionQuote(priceType, _cacheTimeoutMs)
                Dim levels As priceDataLevels = Nothing
                If Not depth.PriceLevels.TryGetValue(priceType, levels) Then Return 0
                Return If(incs, levels.Trader, levels.Raw)
            End SyncLock
        End Function

        ''' <summary>The trader delta of a side (its model delta after the trader's volatility).</summary>
        Private Function ResolvePriceThreshold(ByVal priceType As PriceValueTypes) As Double
            ResolvePrice(priceType, False, True)
            Dim c As accountOptionDataCache = GetAccountCache(priceType)
            Return If(c Is Nothing, 0, c.Delta.Trader)
        End Function

        ''' <summary>
        ''' Price levels of the given values: bid rounded down and ask up to their increments, then widened
        ''' around their middle to the minimum spread.
        ''' </summary>
        Private Function BuildPriceLevels(ByVal values As Dictionary(Of PriceValueTypes, Double), ByVal errors As Dictionary(Of PriceValueTypes, Exception), ByVal bidIncrement As Double, ByVal askIncrement As Double, ByVal minSpread As Double) As Dictionary(Of PriceValueTypes, priceDataLevels)
            Dim trader As New Dictionary(Of PriceValueTypes, Double)(values)
            Dim bid, ask As Double
            If values.TryGetValue(PriceValueTypes.Bid, bid) AndAlso values.TryGetValue(PriceValueTypes.Ask, ask) Then
                If bidIncrement > 0 Then bid = Math.Floor(Math.Round(bid / bidIncrement, 9)) * bidIncrement
                If askIncrement > 0 Then ask = Math.Ceiling(Math.Round(ask / askIncrement, 9)) * askIncrement
                If ask - bid < minSpread Then
                    Dim middle As Double = (bid + ask) / 2
                    bid = middle - minSpread / 2
                    ask = middle + minSpread / 2
                End If
                trader(PriceValueTypes.Bid) = Math.Max(bid, 0)
                trader(PriceValueTypes.Ask) = ask
            End If
            Dim r As New Dictionary(Of PriceValueTypes, priceDataLevels)
            For Each t As PriceValueTypes In values.Keys.Union(errors.Keys)
                Dim ex As Exception = Nothing, v As Double
                errors.TryGetValue(t, ex)
                If values.TryGetValue(t, v) Then
                    r(t) = priceDataLevels.Create(New CPrices.spotPriceCacheBase(v, v, v), trader(t), ex)
                Else
                    r(t) = priceDataLevels.Create(Nothing, 0, ex)
                End If
            Next
            Return r
        End Function

        Friend Shared Function Interpolate(ByVal x As Double, ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double) As Double
            If x2 = x1 Then Return y1
            Return y1 + (y2 - y1) * (x - x1) / (x2 - x1)
        End Function

        ''' <summary>Rates of an expiry between two tenors, interpolated on calendar days; the tenors' rates stay beside them.</summary>
        Private Shared Function BuildInterestRates(ByVal rate As CFXCalendar.dteDayCache, ByVal mat1 As CFXCalendar.dteDayCache, ByVal mat2 As CFXCalendar.dteDayCache, ByRef near As IRValues, ByRef far As IRValues) As InterestRates
            Dim r As New IRValues(Interpolate(rate.calendar, mat1.calendar, mat2.calendar, near.Domestic, far.Domestic),
                                  Interpolate(rate.calendar, mat1.calendar, mat2.calendar, near.Foreign, far.Foreign))
            Return New InterestRates(r, near, far)
        End Function

        ''' <summary>
        ''' Volatility of an expiry between two tenors (total variance interpolated on volatility weights).
        ''' Both tenors must succeed; one out of range is let through while the expiry is within the allowed
        ''' days.
        ''' </summary>
        Private Function BuildVolCache(ByVal days As CFXCalendar.dteDayCache, ByVal timeToExpiry As Double, ByVal near As CFXCalendar.dteDayCache, ByVal far As CFXCalendar.dteDayCache, ByVal nearVol As volStatusCache, ByVal farVol As volStatusCache, ByVal allowOneOutOfRangeDays As Integer) As volCache
            If farVol Is Nothing OrElse far Is Nothing Then Return volCache.CreateCache(nearVol)
            Dim raw As Double = BuildAndComputeForwardRate(days, timeToExpiry, near, far, nearVol.Raw, farVol.Raw)
            Dim trader As Double = BuildAndComputeForwardRate(days, timeToExpiry, near, far, nearVol.Trader, farVol.Trader)
            Dim status As genericStatus
            If nearVol.Status = genericStatus.Failed OrElse farVol.Status = genericStatus.Failed Then
                status = genericStatus.Failed
            ElseIf nearVol.Status = farVol.Status Then
                status = nearVol.Status
            ElseIf days.calendar <= allowOneOutOfRangeDays AndAlso (nearVol.Status = genericStatus.Success OrElse farVol.Status = genericStatus.Success) Then
                status = genericStatus.Success
            Else
                status = genericStatus.OutOfRange
            End If
            Return volCache.CreateCache(volStatusCache.CreateCache(raw, trader, status, nearVol.Strike, nearVol.Underlying), nearVol, farVol)
        End Function

        Private Function InterpolateVolCache(ByVal days As CFXCalendar.dteDayCache, ByVal daysToExpiry As Double, ByVal curve As CurveSnapshot, ByVal lowerVol As volStatusCache, ByVal upperVol As volStatusCache, ByVal allowOneOutOfRangeDays As Integer) As volCache
            If lowerVol Is Nothing Then Return modSharedFunctions.VolCache
            If upperVol Is Nothing OrElse curve.Quotes Is Nothing OrElse curve.Quotes.Count < 2 Then Return volCache.CreateCache(lowerVol)
            Return BuildVolCache(days, daysToExpiry, curve.Quotes(0).DayCache, curve.Quotes(1).DayCache, lowerVol, upperVol, allowOneOutOfRangeDays)
        End Function

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If disposing Then _cacheStamp = New FxOptionCache.OptionCache
            _companyPrices = Nothing
            _companyPrices2 = Nothing
        End Sub

    End Class
End Namespace
