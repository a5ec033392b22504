Imports FxBPricesInterfaces

Namespace FxBPrices
    Partial Public Class CCompanyPrices

        ''' <summary>Company prices of no account, fed by the given prices remote.</summary>
        Public Sub New(ByRef remote As IFxBPricesRemote2)
            Me.New(remote, False)
        End Sub

        ''' <summary>A live instance follows the remote's calendar and configuration events.</summary>
        Public Sub New(ByRef remote As IFxBPricesRemote2, ByVal isLive As Boolean)
            Me.New(remote, Nothing, Nothing, Nothing, isLive)
        End Sub

        ''' <summary>
        ''' The bid and ask curves of an expiry from the settings models of the two rows: the tenor on the
        ''' expiry day, or the tenors either side of it (rates interpolated on calendar days), or the
        ''' nearest tenor past either end.
        ''' </summary>
        Friend Function BuildQuoteSet(ByVal bidRow As Integer, ByVal askRow As Integer, ByVal tenors As String(), ByVal valueDate As Date, ByVal expiry As Date, ByVal isCurrent As Boolean) As COptionQuote.InterestRateTable
            ' One day cache for the whole value-date-to-expiry span is shared by the bid and ask
            ' curves.
            Dim days As CFXCalendar.dteDayCache = GetDayCache(valueDate, expiry, False)
            Dim bidCurve As COptionQuote.CurveSnapshot = BuildCurve(bidRow, valueDate, expiry, days)
            Dim askCurve As COptionQuote.CurveSnapshot = BuildCurve(askRow, valueDate, expiry, days)
            ' If either row has no model or no usable tenor, the whole table is Nothing rather
            ' than half filled.
            If bidCurve Is Nothing OrElse askCurve Is Nothing Then Return Nothing
            Return New COptionQuote.InterestRateTable From {{PriceValueTypes.Bid, bidCurve}, {PriceValueTypes.Ask, askCurve}}
        End Function

        Private Function BuildCurve(ByVal row As Integer, ByVal valueDate As Date, ByVal expiry As Date, ByVal days As CFXCalendar.dteDayCache) As COptionQuote.CurveSnapshot
            Dim model As ICompanySettings = SettingsModels(row)
            If model Is Nothing Then Return Nothing
            Dim near As IPricesSettings = Nothing, far As IPricesSettings = Nothing
            ' With settings enumerated in expiry order, near ends as the last tenor expiring on or
            ' before the expiry day and far as the first one after it.
            For Each ps As IPricesSettings In model
                If ps.ExpirationDate.Date <= expiry.Date Then
                    near = ps
                Else
                    far = ps
                    Exit For
                End If
            Next
            Dim points As New List(Of IPricesSettings)
            If near IsNot Nothing Then points.Add(near)
            ' Far is added only when there is no exact hit. With tenors expiring 1 Mar and 1 Apr,
            ' a 15 Mar expiry gives two points, while 1 Mar gives near alone. Past the last tenor
            ' only near exists, and before the first only far.
            If far IsNot Nothing AndAlso (near Is Nothing OrElse near.ExpirationDate.Date <> expiry.Date) Then points.Add(far)
            ' An empty model leaves no point to quote from.
            If points.Count = 0 Then Return Nothing
            Dim quotes As New List(Of COptionQuote.CalendarContext)
            For Each ps In points
                ' Each point gets its own day cache from the value date to its own expiry, and
                ' these serve as the interpolation anchors.
                quotes.Add(New COptionQuote.CalendarContext(ps, GetDayCache(valueDate, ps.ExpirationDate, False)))
            Next
            Dim ir As New List(Of COptionQuote.IRValues)
            For Each ps In points
                ir.Add(New COptionQuote.IRValues(ps.SettingsData(SettingValueTypes.DOM_INTEREST), ps.SettingsData(SettingValueTypes.FOR_INTEREST)))
            Next
            Dim rates As COptionQuote.InterestRates
            ' The ATM volatility starts from the first point, which is the final value whenever
            ' only one point exists.
            Dim atm As Double = points(0).SettingsData(SettingValueTypes.VolatilityPercent)
            Dim mode As COptionQuote.InterpolationMode = COptionQuote.InterpolationMode.ExactMatch
            ' A single point covers both an exact match and a target beyond either end, and both
            ' are tagged ExactMatch.
            If points.Count = 1 Then
                rates = New COptionQuote.InterestRates(ir(0))
            Else
                mode = COptionQuote.InterpolationMode.InterpolateStandardTenors
                ' With two points, the rates and the ATM volatility are both interpolated by where
                ' the target's calendar days fall between the two tenors' calendars.
                rates = COptionQuote.ResolveInterestRates(days, New List(Of CFXCalendar.dteDayCache) From {quotes(0).DayCache, quotes(1).DayCache}, ir(0), ir(1))
                atm = COptionQuote.Interpolate(days.calendar, quotes(0).DayCache.calendar, quotes(1).DayCache.calendar, atm, points(1).SettingsData(SettingValueTypes.VolatilityPercent))
            End If
            Return New COptionQuote.CurveSnapshot(quotes, valueDate, mode, rates, days, atm, days)
        End Function

    End Class
End Namespace
