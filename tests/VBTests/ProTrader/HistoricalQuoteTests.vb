Imports FxBPricesInterfaces
Imports Models.Application
Imports ProTrader.Forms
Imports Xunit

''' <summary>
''' A program signed in of its own for the past prices: the option rows PricesDataProvider keeps for them would be served
''' to the live option windows of the shared fixture (and theirs to it).
''' </summary>
<CollectionDefinition("ProTrader signed in for history")>
Public Class SignedInForHistoryCollection
    Implements ICollectionFixture(Of SignedInProTrader)
End Class

''' <summary>
''' The historical quote windows (cash and option quotes) against the server stand-in, opened as PTFormMain's History strip opens
''' them (PTFormMain docks them in its workspace; here each is shown on its own).
''' </summary>
<Collection("ProTrader signed in for history")>
Public Class HistoricalQuoteTests
    Private ReadOnly mApp As SignedInProTrader

    Public Sub New(app As SignedInProTrader)
        mApp = app
    End Sub

    Private Shared Function ToTheSecond(d As Date) As Date
        Return New Date(d.Ticks - d.Ticks Mod TimeSpan.TicksPerSecond)
    End Function

    ''' <summary>
    ''' PTFormHistoricalCashQuote: EUR/USD chosen in the window's row (what its symbol combo writes), then Update at the picker's first value
    ''' (the server time) and at a date 30 days back: the past row holds that date and its own price, the day's prices until
    ''' then around it and the change from the day's close; Update again gives the same price. A pip is worth the contract
    ''' size (the data file's 100,000 for EUR/USD) times 0.0001 dollars, today and then.
    ''' </summary>
    <Fact>
    Public Sub AHistoricalCashQuoteHoldsThePriceOfItsDate()
        Using form As New PTFormHistoricalCashQuote(False, True)
            form.Show()
            form.PTQuoteGridView.GetDataRow(0)("col.cross.rate") = "EUR/USD"
            Dim cell = Function(column As String) form.PTQuoteGridView.GetRowCellValue(0, column)
            form.ButtonUpdate.PerformClick()
            Dim todaysBid As Object = cell("col.bid")
            Assert.False(IsDBNull(todaysBid))
            Assert.Equal(100000 * 0.0001, CDbl(cell("col.pip.dollar")), 9)

            Dim past As Date = form.DateTimePicker.Value.AddDays(-30)
            form.DateTimePicker.Value = past
            form.ButtonUpdate.PerformClick()
            Assert.Equal(ToTheSecond(past), CDate(cell("col.time")))
            Dim bid As Double = CDbl(cell("col.bid"))
            Assert.NotEqual(CDbl(todaysBid), bid)
            Assert.InRange(CDbl(cell("col.last")), CDbl(cell("col.low")), CDbl(cell("col.high")))
            Assert.InRange(CDbl(cell("col.open")), CDbl(cell("col.low")), CDbl(cell("col.high")))
            ' The change is from the previous close, which for the stand-in is the price at midnight, the day's open.
            Assert.Equal(CDbl(cell("col.last")) - CDbl(cell("col.open")), CDbl(cell("col.chg")), 0.000001)
            Assert.Equal(100000 * 0.0001, CDbl(cell("col.pip.dollar")), 9)
            form.ButtonUpdate.PerformClick()
            Assert.Equal(bid, CDbl(cell("col.bid")))
        End Using
    End Sub

    ''' <summary>
    ''' The historical cash quote window asked six times, half a second apart, for a moment of the live walk (after the test began) a
    ''' few seconds ago within the current minute (the walk steps every half second) shows that moment, the same bid and the
    ''' same day's high and low until then each time. GBP/USD, whose live prices this program hasn't loaded: the prices
    ''' client answers a time after its first load from its own record of them.
    ''' </summary>
    <Fact>
    Public Sub AMomentOfTheCurrentMinuteKeepsItsPrice()
        Assert.True(WaitFor(Function() mApp.App.GetServerTime().Second < 40, 30))
        Dim moment As Date = ToTheSecond(mApp.App.GetServerTime()).AddSeconds(1)
        WaitFor(Function() mApp.App.GetServerTime() > moment.AddSeconds(2), 10)
        Using form As New PTFormHistoricalCashQuote(False, True)
            form.Show()
            form.PTQuoteGridView.GetDataRow(0)("col.cross.rate") = "GBP/USD"
            form.DateTimePicker.Value = moment
            Dim cell = Function(column As String) form.PTQuoteGridView.GetRowCellValue(0, column)
            Dim quotes As New List(Of String)
            For i As Integer = 1 To 6
                form.ButtonUpdate.PerformClick()
                Assert.Equal(moment, CDate(cell("col.time")))
                quotes.Add(cell("col.bid") & " " & cell("col.high") & " " & cell("col.low"))
                Threading.Thread.Sleep(500)
            Next
            Assert.Single(quotes.Distinct())
        End Using
    End Sub

    ''' <summary>
    ''' PTFormHistoricalOptionQuotes can't be built under Mono: PTFormCashQuoteExp's constructor and the expiry tabs
    ''' (PTApplication.GetSymbolExpiries) use Models.PTListItem, whose WPF TextAlignment field doesn't load. So this makes the
    ''' calls of its Update for EUR/USD at a date 30 days back: PTApplication.GetHistoricPrice (GetHistoricPrice), the prices'
    ''' ConfiguredTenors (what GetSymbolExpiries lists as tabs), and the first tab's historical calls (UpdateGrid's
    ''' CurrentPTOptionQuoteRow(...).newUpdatedOptionQuoteRange). The 1W expiry is a week from that date (a weekend moved to
    ''' Monday), and the calls are priced at that date, from its spot and its 1W volatility, with the days from it to that expiry.
    ''' </summary>
    <Fact>
    Public Sub HistoricalOptionQuotesArePricedAtTheirDate()
        Dim past As Date = ToTheSecond(mApp.App.GetServerTime().AddDays(-30))
        Dim prices As ICompanyPrices = mApp.App.GetHistoricPrice("EURUSD", past)
        Dim tenor As IPricesSettings = prices.ConfiguredTenors().Cast(Of IPricesSettings)().First()
        Dim week As Date = Weekday(past.Date.AddDays(7))
        Assert.Equal("1W", tenor.Tenor)
        Assert.Equal(week, tenor.ExpirationDate.Date)

        Dim range As IOptionQuoteRange = ProTrader.PricesDataProvider.CurrentPTOptionQuoteRow(tenor.Tenor, prices).newUpdatedOptionQuoteRange(fxbOptionType.fxbCall, True, past)
        Dim quote As IOptionQuote = range(range.AtTheMoneyIndex)
        Assert.Equal(PriceDataStatus.PriceDataStatusLive, quote.Status)
        Assert.True(quote.PriceData(PriceValueTypes.RequestedPriceBidType) > 0)
        Assert.Equal(fxbOptionType.fxbCall, quote.OptionType)
        Assert.Equal(past, quote.DateOfOption)
        Assert.Equal(tenor.ExpirationDate.Date, quote.ExpirationDate.Date)
        Assert.InRange(quote.DaysToExpire, 6, 10)
        Assert.Equal(tenor.SettingsData(SettingValueTypes.VolatilityPercent), quote.OptionCalcData(OptionCalcValueTypes.Volatility))
        Dim spot As Double = prices.Prices.PriceData(PriceValueTypes.Mid)
        Assert.Equal(spot, quote.UnderlyingValue(PriceValueTypes.Mid), 0.000001)
        Assert.NotEqual(ApplicationModel.FxbRemoteCurrent.CompanyPrices("EURUSD").Prices.PriceData(PriceValueTypes.Mid), spot)
    End Sub
End Class
