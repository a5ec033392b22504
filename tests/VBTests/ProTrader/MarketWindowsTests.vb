Imports FxBPricesInterfaces
Imports Models.Application
Imports ProTrader.Base
Imports ProTrader.Forms
Imports ProTrader.workspace
Imports Xunit

''' <summary>
''' Option quotes, option map, OptionQuant and charts on the signed-in fixture, the main window shown as Main.Main shows
''' it after the login (MainWindow.Open). The test thread is the windows' UI thread; their Invoke calls and the history
''' worker's completion run while it pumps.
''' Members the windows keep to themselves (Friend, Protected) are read by reflection or late-bound.
''' </summary>
<Collection("ProTrader signed in")>
Public Class MarketWindowsTests
    Implements IDisposable

    Private ReadOnly mApp As SignedInProTrader

    Public Sub New(app As SignedInProTrader)
        mApp = app
        ApplicationModel.FxbRemoteCurrent.Subscribe("EURUSD")
        ' The pointer rests off the windows: over a chart it holds back the chart's redraw (mouseOverChartPanel).
        System.Windows.Forms.Cursor.Position = New Drawing.Point(0, 0)
        Open()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseMain()
    End Sub

    ''' <summary>
    ''' PTFormOptionQuotes and PTFormOptionQuotesSheet can't be made under Mono: PTFormCashQuoteExp's constructor
    ''' lists the company symbols as PTListItem, whose WPF TextAlignment property Mono can't load. This is their grids'
    ''' data path (UpdateGrid, UpdateOptionGrid): the first expiry's tenor as GetSymbolExpiries reads it and the range
    ''' PricesDataProvider gives for the type chosen, read strike by strike. There is a tab per tenor the stand-in sends,
    ''' 1M and 1MF, which expire the same day, too.
    ''' </summary>
    <Fact>
    Public Sub AnOptionChainWithCallsChosenHoldsCalls()
        Dim cp As ICompanyPrices = EurUsd()
        Assert.Equal({"1W", "1M", "1MF", "3M"}, cp.ConfiguredTenors().Cast(Of IPricesSettings)().Select(Function(s) s.Tenor))
        Dim tenor As String = cp.ConfiguredTenors().Cast(Of IPricesSettings)().First().Tenor
        For Each chosen As fxbOptionType In {fxbOptionType.fxbCall, fxbOptionType.fxbPut}
            Dim range As IOptionQuoteRange = ProTrader.PricesDataProvider.CurrentOptionQuoteRange(chosen, tenor, cp)
            Dim quotes As List(Of IOptionQuote) = Enumerable.Range(1, range.Count).Select(Function(j) range.Item(j)).OrderBy(Function(q) q.StrikePrice).ToList()
            Assert.True(quotes.Count > 2)
            Assert.All(quotes, Sub(q) Assert.Equal(chosen, q.OptionType))
            ' Priced as what they are: a call is dearer the lower its strike, a put the higher.
            Assert.Equal(chosen = fxbOptionType.fxbCall, quotes.First().PriceData(PriceValueTypes.Ask) > quotes.Last().PriceData(PriceValueTypes.Ask))
        Next
    End Sub

    ''' <summary>
    ''' PTFormOptionMap hosts the WPF OptionMapView and can't be made under Mono, nor can its product list
    ''' (Models.Products.ProductList holds PTListItem). These are CreateExpiryLabels' calls for the first product that
    ''' list holds once PTPresentationAdapters.UpdateProductList fills it from the company's symbols at the main
    ''' window's load, subscribed as the price thread subscribes them; the expiries are the tenors
    ''' GetSymbolExpiries lists for ExpiryList. Per expiry, the 10 and 25 delta puts, ATM, 25 and 10 delta calls.
    ''' </summary>
    <Fact>
    Public Sub TheOptionMapPricesEachExpiryAcrossItsDeltas()
        Dim product As String = ApplicationModel.SymbolsCompany.Item(1).Symbol
        ApplicationModel.FxbRemoteCurrent.Subscribe(product)
        WaitFor(Function() ApplicationModel.FxbRemoteCurrent.CompanyPrices(product) IsNot Nothing, 20)
        Dim cp As ICompanyPrices = mApp.App.GetCurrentPrice(ApplicationModel.SymbolShortName(product))
        Dim tenors As List(Of IPricesSettings) = cp.ConfiguredTenors().Cast(Of IPricesSettings)().ToList()
        Assert.NotEmpty(tenors)
        For Each tenor As IPricesSettings In tenors
            Dim row As PTOptionQuoteRow = ProTrader.PricesDataProvider.CurrentPTOptionQuoteRow(tenor.Tenor, cp)
            Dim cells As New List(Of IOptionQuote)
            For Each cell In {(fxbOptionType.Put, 1.325, -0.1), (fxbOptionType.Put, 1.33, -0.25), (fxbOptionType.Call, 1.335, 0.5), (fxbOptionType.Call, 1.34, 0.25), (fxbOptionType.Call, 1.345, 0.1)}
                Dim quote As IOptionQuote = row.GetOptionQuote(cell.Item1, cell.Item2, False, DateTime.UtcNow)
                quote.Delta = cell.Item3
                quote.PriceData(PriceValueTypes.Ask)
                cells.Add(quote)
            Next
            ' Every cell is priced (CreateOptionMapCell skips an invalid one) at its delta's strike, the strikes rising
            ' from the 10 delta put to the 10 delta call, and the ATM is the dearest.
            Assert.All(cells, Sub(q) Assert.NotEqual(PriceDataStatus.Invalid, q.Status))
            Dim strikes As List(Of Double) = cells.Select(Function(q) q.GreekData(GreekValueTypes.Strike)).ToList()
            Assert.True(strikes.Zip(strikes.Skip(1), Function(lower, higher) lower < higher).All(Function(rises) rises), String.Join(" ", strikes))
            Dim mids As List(Of Double) = cells.Select(Function(q) q.PriceData(PriceValueTypes.Bid) + q.PriceData(PriceValueTypes.Ask)).ToList()
            Assert.Equal(mids.Max(), mids(2))
        Next
    End Sub

    ''' <summary>
    ''' The OptionQuant window opened as PTFormMain's Tools item opens it (OpenWindow: registered in the workspace
    ''' and docked). When shown it reads the report optionquantfx and updateRow makes a row of each FXpair; the main
    ''' window's status bar shows the report's time. (The trade advice follows the market: it may change between reads.)
    ''' A spot side advised to trade has its nets worked from the report's levels and the pair's price (a buy's ask, a sell's
    ''' bid): a stop on the losing side, a target on the winning one; one advised to wait keeps the report's.
    ''' </summary>
    <Fact>
    Public Sub OptionQuantRowsParseFromTheReport()
        Dim pairs As Xml.XmlNodeList = PTFormOptionQuant.GetQuantXML().SelectNodes("//FXpair")
        Assert.NotEqual(0, pairs.Count)
        ProTrader.Main.Main.mainForm.OpenPTFormInWorkspace(New PTFormOptionQuant(False, True), GetType(PTWorkspaceWinOptionQuant))
        Dim view As Object = Member(OpenedWindow(Of PTWorkspaceWinOptionQuant)(), "PTOptionQuantGridView")
        WaitFor(Function() view.DataRowCount = pairs.Count, 20)
        Assert.Equal(pairs.Count, CInt(view.DataRowCount))
        For i As Integer = 0 To pairs.Count - 1
            Dim pair As Xml.XmlNode = pairs(i), row As Object = view.GetDataRow(i)
            Assert.Equal(pair("Symbol").InnerText, CStr(row.Item("col.product")))
            Dim expiry As String = pair("Option1Expiration").InnerText
            Assert.Equal(expiry.Substring(4, 2) & "/" & expiry.Substring(6, 2) & "/" & expiry.Substring(0, 4), CStr(row.Item("OptionExpiration")))
            Assert.Equal((Val(pair("AtMImpliedVolatility").InnerText) * 100).ToString("0.00") & "%", CStr(row.Item("OptionATMVol")))
            ' The trend arrows are the shipped images, by their full path.
            Assert.True(IO.File.Exists(CStr(row.Item("SpotTrendIcon"))), CStr(row.Item("SpotTrendIcon")))
            Assert.True(IO.File.Exists(CStr(row.Item("OptionVIIcon"))), CStr(row.Item("OptionVIIcon")))
            Dim text = Function(column As String) CStr(row.Item(column))
            Dim riskNet As Double = CDbl(text("SpotRiskNet")), targetNet As Double = CDbl(text("SpotTargetNet"))
            If text("SpotTradeable") <> "no" Then
                Dim sign As Integer = If(text("SpotTradeable") = "sell", -1, 1)
                Dim rate As Double = ApplicationModel.FxbRemoteCurrent.CompanyPrices(pair("Symbol").InnerText).Prices.PriceData(If(sign = 1, PriceValueTypes.iAskPrice, PriceValueTypes.iBidPrice))
                ' The row's own levels (its report, read apart from the test's), against the price now: within 10 pips.
                Assert.InRange(riskNet - sign * (rate - CDbl(text("SpotRiskPips"))), -0.001, 0.001)
                Assert.InRange(targetNet - sign * (rate - CDbl(text("SpotTargetPips"))), -0.001, 0.001)
            End If
            Assert.True(riskNet > 0 AndAlso targetNet < 0, riskNet & " " & targetNet)
        Next
        ' A side advised to wait keeps the report's nets, as no live price applies: each pair read as advised to wait shows
        ' its price's distances to its levels, signed as a buy's when the stop is under the target, else as a sell's.
        For Each pair As Xml.XmlNode In pairs
            pair("SpotTrade").InnerText = "wait"
            Dim row As Object = Run(OpenedWindow(Of PTWorkspaceWinOptionQuant)(), "updateRow", pair)
            Dim level = Function(column As String) CDbl(row.Item(column).ToString())
            Dim sign As Integer = If(level("SpotRiskPips") < level("SpotTargetPips"), 1, -1)
            Assert.Equal(sign * (Val(row.Item("SpotPrice").ToString()) - level("SpotRiskPips")), level("SpotRiskNet"), 6)
            Assert.Equal(sign * (Val(row.Item("SpotPrice").ToString()) - level("SpotTargetPips")), level("SpotTargetNet"), 6)
        Next
        Dim updated As Date = Date.FromOADate(Val(pairs(0)("ReportTimeStamp").InnerText))
        Assert.EndsWith(" " & updated.ToString("d", ProTrader.Main.Main.currentCulture), CStr(Member(ProTrader.Main.Main.mainForm, "OptionQuantDateLabel").Text))
    End Sub

    ''' <summary>
    ''' OptionQuant's spot cell is a trade button (a click builds the order: a sell for "sell", else a buy) only where the
    ''' report advises a buy or a sell; a row whose advice is missing or a word the window doesn't know isn't tradeable.
    ''' </summary>
    <Fact>
    Public Sub OptionQuantOffersNoSpotTradeWithoutABuyOrSellAdvice()
        Dim pair As Xml.XmlNode = PTFormOptionQuant.GetQuantXML().SelectSingleNode("//FXpair")
        Using window As New PTFormOptionQuant(False, True)
            For Each advice As String In {"", "hold"}
                pair("SpotTrade").InnerText = advice
                Assert.Equal("no", Run(window, "updateRow", pair).Item("SpotTradeable").ToString())
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A strategy of several legs in the report (a call spread: Option1 bought, Option2 sold) becomes one order a leg, at its
    ''' strike and the report's expiry, also where the culture writes dates day first (the window shows the expiry month
    ''' first). The orders are those a click on the strategy's cell gives the order result window.
    ''' </summary>
    <Fact>
    Public Sub AnOptionQuantSpreadOrdersEachLegAtTheReportsExpiryInADayFirstCulture()
        Dim pair As Xml.XmlNode = PTFormOptionQuant.GetQuantXML().SelectSingleNode("//FXpair")
        ' The report's expiry (a weekday: options are priced to one), on a day that isn't its month (that reads the same
        ' either way round).
        Dim expiry As Date = Date.ParseExact(pair("Option1Expiration").InnerText, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
        If expiry.Day = expiry.Month Then expiry = Weekday(expiry.AddDays(1))
        pair("Option1Expiration").InnerText = expiry.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
        Dim strike As Double = Math.Round(Val(pair("Last").InnerText), 2), upper As Double = Math.Round(strike + 0.01, 2)
        pair("OptionTrade").InnerText = "call spread"
        For Each leg In {(1, "buy", strike), (2, "sell", upper)}
            For Each field In {("PC", "call"), ("BS", leg.Item2), ("Strike", leg.Item3.ToString(Globalization.CultureInfo.InvariantCulture))}
                Dim name As String = "Option" & leg.Item1 & field.Item1
                If pair(name) Is Nothing Then pair.AppendChild(pair.OwnerDocument.CreateElement(name))
                pair(name).InnerText = field.Item2
            Next
        Next
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Try
            Using window As New PTFormOptionQuant(False, True)
                ' The row as the grid holds it, copied cell by cell as PTOptionQuantGridView_MouseUp copies it.
                Dim view As Object = Member(window, "PTOptionQuantGridView")
                view.AddData(Run(window, "updateRow", pair), False)
                Dim shown As System.Data.DataRow = view.GetDataRow(0), row As New ProTrader.Controls.PTGridRow
                For Each column As System.Data.DataColumn In shown.Table.Columns
                    row(column.ColumnName) = shown(column)
                Next
                Dim orders As IEnumerable = CType(Run(window, "createIndependantOrders", 1, "OptionTrade", row, True), IEnumerable)
                Assert.NotNull(orders)
                Dim legs As List(Of BridgeTraderInterfaces.IOrderOpenOption) = orders.Cast(Of BridgeTraderInterfaces.IOrderOpenOption)().ToList()
                Assert.Equal({strike, upper}, legs.Select(Function(o) Math.Round(o.Strike, 5)))
                Assert.Equal({True, False}, legs.Select(Function(o) o.BuyIndicator = BridgeTraderInterfaces.BridgeTraderBuyIndicator.Buy))
                Assert.All(legs, Sub(o) Assert.Equal(expiry, o.ExpireDate.Date))
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ''' <summary>
    ''' A daily chart opened as the quote windows' "show chart" menu opens it (PTChartManager.LaunchChart: a
    ''' PTFormChartFX registered in the workspace and docked) loads its history, a bar a day, each dated at its day's end.
    ''' Live prices, fed to the application as its price thread feeds them, move today's bar, which the chart dates by its
    ''' latest price; no bar opens before its day's end. The user's EUR/USD position and pending order each draw
    ''' a line at their price: the fill, the price asked.
    ''' </summary>
    <Fact>
    Public Sub ADailyChartHoldsABarADayAndLivePricesMoveTodays()
        Dim account As Long = CLng(PTUser.currentUser.ID)
        Dim stopAt As Double = Math.Round(EurUsd().Prices.PriceData(PriceValueTypes.Ask) + 0.01, 5)
        Dim pending As Long = CLng(Placed(mApp.App, Sub(o) o.OpenOrder(BridgeTraderInterfaces.BridgeTraderBuyIndicator.Buy, BridgeTraderInterfaces.BridgeTraderOrderType.Stop,
            BridgeTraderInterfaces.BridgeTraderTimeInForce.GoodUntilCancel, "EURUSD", stopAt, 1, account, 0, BridgeTraderInterfaces.BridgeTraderOptionType.otSpot, Date.Today, -1,
            New PTOrder.extraDataParams(PTOrder.orderMethods.spot_ticket), HedgeType.NOT_USED, PTApplication.ASYNC_ORDER_PROCESSING)).Orders(0).ExecutionResult.TransactionNumber)
        Dim filled As Long = CLng(Buy(mApp.App, account, 1).TransactionNumber)
        Dim positions As BridgeTraderInterfaces.IBTAccount = Holding(mApp.App, PTUser.currentUser.ID, pending, filled)
        ProTrader.Utilities.PTChartManager.LaunchChart("EURUSD", "menu.show.chart.daily.titlecase")
        Dim chart As Object = OpenedWindow(Of PTWorkspaceWinChartFX)()
        WaitFor(Function() Not CBool(Member(chart, "mNoHistoryData")), 30)
        Dim fx As Object = Member(chart, "ChartFXChart")
        Dim lines = CType(fx.AxisY.CustomGridLines, IEnumerable).OfType(Of OpenPosPendingOrderGridLine)().ToDictionary(Function(l) CLng(l.OrderNo), Function(l) l.Value)
        Assert.Equal(stopAt, lines(pending))
        Assert.Equal(positions.OpenPosition(filled).Filled, lines(filled))
        Dim days As List(Of Date) = BarDates(fx)
        Assert.True(days.Count > 1, days.Count & " bar(s)")
        Assert.Equal(days.Select(Function(d) d.Date).Distinct().OrderBy(Function(d) d), days.Select(Function(d) d.Date))
        Assert.True(days.Last() > Date.UtcNow)

        Dim closes = Function() BarValues(fx, "Close").Cast(Of Double)().Last()
        Dim close As Double = closes()
        mApp.StartPrices()
        Try
            Assert.True(WaitFor(Function() closes() <> close, 20), "today's bar never moved")
        Finally
            mApp.StopPrices()
        End Try
        Dim withLive As List(Of Date) = BarDates(fx)
        Assert.Equal(days.Take(days.Count - 1), withLive.Take(withLive.Count - 1))
        Assert.InRange(withLive.Last(), days.Last().AddDays(-1), days.Last())
    End Sub

    ''' <summary>
    ''' A chart of a symbol the prices server has no company prices for (one a saved workspace kept, say) asks for no
    ''' history when it opens. A later history request, as the number-of-bars dialog's OK makes (GetHistory), finds none
    ''' either and gives the window back: menus, toolbar and product list enabled, no wait cursor, the no-data text,
    ''' live prices let through again.
    ''' </summary>
    <Fact>
    Public Sub AHistoryRequestForASymbolWithNoPricesGivesTheChartBack()
        ProTrader.Utilities.PTChartManager.LaunchChart("XXXYYY", "menu.show.chart.daily.titlecase")
        Dim chart As Object = OpenedWindow(Of PTWorkspaceWinChartFX)()
        Assert.Equal("XXXYYY", chart.Symbol)
        chart.GetHistory()
        Assert.True(chart.MainMenuStrip.Enabled)
        Assert.True(Member(chart, "StudiesToolStripDropDownButton").Enabled)
        Assert.True(Member(chart, "InstrumentToolStripComboBox").Enabled)
        Assert.Equal(System.Windows.Forms.Cursors.Default, chart.Cursor)
        Assert.Equal(System.Windows.Forms.Cursors.Default, Member(chart, "ChartFXChart").Cursor)
        Assert.Equal(1, CInt(Member(chart, "mChartDataStatus")))
        Assert.True(CBool(Member(chart, "readyForRealTimeUpdates")))
    End Sub

    ''' <summary>
    ''' After each live price the chart merges its live copy into its bars; a bar opened while the chart holds fewer
    ''' bars than it asked for (a tick chart, a short history) comes after the updated last bar and doesn't replace it.
    ''' </summary>
    <Fact>
    Public Sub ALiveBarOpenedBeforeTheChartIsFullFollowsTheLastBar()
        Dim chart As Object = New ProTrader.Controls.PTChartFX()
        Dim bars As Object = chart.DataSource
        Dim day As New Date(2026, 1, 5)
        ' Two history bars as AddData adds them, then what UpdatePrice does: the last bar's close moves, a new bar opens.
        bars.Rows.Add(day, 1.1, 1.2, 1.0, 1.15, Date.MinValue)
        bars.Rows.Add(day.AddDays(1), 1.15, 1.2, 1.1, 1.16, Date.MinValue)
        Dim live As Object = chart.UpdatesDT
        live.Rows(1).Item("Close") = 1.18
        live.Rows.Add(day.AddDays(2), 1.18, 1.18, 1.18, 1.18, day.AddDays(2))
        chart.SyncUpdateswithChartData()
        Assert.Equal({day, day.AddDays(1), day.AddDays(2)}, BarDates(chart))
        Assert.Equal(1.18, CDbl(bars.Rows(1).Item("Close")))
    End Sub

    ''' <summary>
    ''' A chart that holds a single bar: a live quote in that bar moves the bar's date to the quote's time, as the chart
    ''' window's price update does, and the merge of the live copy keeps the chart's bar with the quote in it.
    ''' </summary>
    <Fact>
    Public Sub AChartWithOneBarKeepsItWhenALiveQuoteMovesTheBarsDate()
        Dim chart As Object = New ProTrader.Controls.PTChartFX()
        Dim bars As Object = chart.DataSource
        Dim day As New Date(2026, 1, 5)
        bars.Rows.Add(day, 1.1, 1.2, 1.0, 1.15, Date.MinValue)
        Dim live As Object = chart.UpdatesDT
        live.Rows(0).Item("Date") = day.AddHours(10)
        live.Rows(0).Item("Close") = 1.18
        chart.SyncUpdateswithChartData()
        Assert.Equal(1, CInt(bars.Rows.Count))
        Assert.Equal(1.18, CDbl(bars.Rows(0).Item("Close")))
    End Sub

    ''' <summary>The window of this kind that PTFormMain's workspace group registered last.</summary>
    Private Shared Function OpenedWindow(Of T As PTWorkspaceWindow)() As Object
        Return ProTrader.Main.Main.workspace.mainGroup.Items.OfType(Of T)().Last().Form
    End Function

    ''' <summary>
    ''' A PTChartFX's bars, read under the lock of its merge of live bars (SyncUpdateswithChartData, on the price update's
    ''' pool thread), which removes the last bar before it adds the updated one: a read in between would miss it.
    ''' </summary>
    Private Shared Function BarValues(chart As Object, column As String) As List(Of Object)
        SyncLock Member(chart, "m_lock")
            Return CType(chart.DataSource.Rows, IEnumerable).Cast(Of Object)().Select(Function(r) r.Item(column)).ToList()
        End SyncLock
    End Function

    Private Shared Function BarDates(chart As Object) As List(Of Date)
        Return BarValues(chart, "Date").Select(Function(d) CDate(d)).ToList()
    End Function

    Private Shared Function EurUsd() As ICompanyPrices
        Dim cp As ICompanyPrices = Nothing
        WaitFor(Function()
                    cp = ApplicationModel.FxbRemoteCurrent.CompanyPrices("EURUSD")
                    Return cp IsNot Nothing
                End Function, 20)
        Return cp
    End Function
End Class
