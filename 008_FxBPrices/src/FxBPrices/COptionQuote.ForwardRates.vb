' Converts day-cache entries into interest rates and blends two maturity values into one value for
' a target date, alongside a few quote helpers. BuildAndComputeForwardRate packs its two inputs
' into a list for ComputeForwardRate. ComputeForwardRate scales each value by the square root of
' its year fraction, interpolates, and then divides by the target's root year fraction. The
' price-depth property discards its whole cache once the company prices report a reset newer than
' the cache's creation time.
Imports FxBPricesInterfaces

Namespace FxBPrices

    Partial Public Class COptionQuote

        Friend Shared Function ResolveInterestRates(ByVal rate As CFXCalendar.dteDayCache, ByVal interest As List(Of CFXCalendar.dteDayCache), ByRef spotint As IRValues, ByRef fwdcrit As IRValues) As InterestRates
            ' Only entries 0 and 1 of interest are read, so the list needs at least two entries;
            ' any further entries are ignored.
            Return BuildInterestRates(rate, interest(0), interest(1), spotint, fwdcrit)
        End Function

        Private Shared Function ComputeForwardRate(ByVal rate As CFXCalendar.dteDayCache, ByVal atthevol As Double, ByVal mat1 As CFXCalendar.dteDayCache, ByVal mat2 As CFXCalendar.dteDayCache, ByVal by As List(Of Double)) As Double
            Dim vol2 As Double
            Dim weig1, weig2 As Double
            Dim weigtot As Double

            ' With a single value, or when either bracketing maturity is missing, the first value
            ' is returned unchanged.
            Select Case by.Count
                Case 1
                    Return by(0)
                Case Else
                    If mat1 Is Nothing OrElse mat2 Is Nothing Then
                        Return by(0)
                    End If
                    ' Each value is turned into a root-time amount before interpolating. For
                    ' example, 0.10 at 90 calendar days in a 360-day year becomes 0.10 × √0.25 =
                    ' 0.05. The interpolated amount is divided by the target's own root year
                    ' fraction.
                    If rate.calendar <> 0 Then
                        Dim vals As New List(Of Double)
                        vals.Add(by(0) * Math.Sqrt(mat1.calendar / rate.daysInYear))
                        vals.Add(by(1) * Math.Sqrt(mat2.calendar / rate.daysInYear))
                        weigtot = rate.volweight
                        weig1 = mat1.volweight
                        weig2 = mat2.volweight
                        ' Equal vol weights leave nothing to interpolate across, so calendar days
                        ' become the weights instead.
                        If weig1 = weig2 Then
                            weigtot = rate.calendar
                            weig1 = mat1.calendar
                            weig2 = mat2.calendar
                        End If
                        Return Interpolate(weigtot, weig1, weig2, vals(0), vals(1)) / Math.Sqrt(rate.calendar / rate.daysInYear)
                    Else
                        ' With a zero target calendar, only the second value is used. It is scaled
                        ' by vol2·atthevol / (vol2·atthevol + mat2.volweight), and a zero mat1
                        ' weight becomes 0.1 so this factor cannot collapse to zero.
                        vol2 = mat1.volweight
                        If vol2 = 0 Then
                            vol2 = 0.1
                        End If
                        Dim mx = by(1) * Math.Sqrt(mat2.calendar / rate.daysInYear)
                        Return vol2 * atthevol / (vol2 * atthevol + mat2.volweight) * mx / Math.Sqrt(atthevol / rate.daysInYear)
                    End If
            End Select
        End Function

        Friend Shared Function BuildAndComputeForwardRate(ByVal rate As CFXCalendar.dteDayCache, ByVal atthevol As Double, ByVal mat1 As CFXCalendar.dteDayCache, ByVal mat2 As CFXCalendar.dteDayCache, ByVal by As Double, ByVal secondby As Double) As Double
            Dim res As New List(Of Double)
            res.Add(by)
            res.Add(secondby)
            Return ComputeForwardRate(rate, atthevol, mat1, mat2, res)
        End Function

        Private Function HasRateOverrides() As Boolean
            Return OverrideVolatility IsNot Nothing OrElse OverrideDomesticInterest.HasValue OrElse OverrideForeignInterest.HasValue OrElse OverrideUnderlyingValue IsNot Nothing OrElse OverrideForwardRate.HasValue OrElse Not OverrideDateOfOption Is Nothing OrElse Not OverrideAggregateFeedType Is Nothing
        End Function

        Private ReadOnly Property getSortedPriceDepth As FxOptionCache.OptionCacheEntry
            Get
                TraceCall("GetSortedPriceDepth")

                ' Replacing the cache drops every entry created before the account reset.
                If _companyPrices2 IsNot Nothing AndAlso _cacheStamp.CreatedUtc < _companyPrices2.AccountCacheResetDate Then
                    _cacheStamp = New FxOptionCache.OptionCache
                End If

                ' Entries are looked up by feed setting, option type, expiry, cached underlying
                ' price and spot override.
                Dim res = _cacheStamp.GetOrCreateEntry(Me.UseSettingsFeeds, internalOptionType, ExpirationDate, _cachedUnderlyingPrice, SpotOverride)

                TraceCall("GetSortedPriceDepth")
                Return res
            End Get
        End Property

        Protected Overridable Function GetPriceIncrement(ByVal pricetype As FxBPricesInterfaces.PriceValueTypes) As Double
            ' Ask gets the ask increment; any other price type falls through to the bid increment.
            If pricetype = FxBPricesInterfaces.PriceValueTypes.Ask Then
                Return _companyPrices2.OptionAskIncrement
            Else
                Return _companyPrices2.OptionBidIncrement
            End If
        End Function

        Protected Overridable Function GetMinSpread(settings As FxBPricesInterfaces.IPricesSettings) As Double
            Return settings.SettingsData(FxBPricesInterfaces.SettingValueTypes.MinimumSpread)
        End Function
    End Class
End Namespace
