Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports Xunit

''' <summary>
''' The client as the program joins it (CBridgeTrader, then ConfigureFxBRemote, as 017's PTApplication and 010's
''' EvtaTroTraderService do) against the server stand-in; the site is found through its URL alone.
''' </summary>
Public Class EndToEndTests
    Implements IClassFixture(Of NarrowMarket), IDisposable

    Private ReadOnly mServer As NarrowMarket
    Private mTrader As IBridgeTrader

    Public Sub New(server As NarrowMarket)
        mServer = server
    End Sub

    Private Function SignIn(user As String, password As String) As IBridgeTrader
        Dim calendar As IFXCalendar = New FxBPrices.CFXCalendar(False, IO.Path.GetTempPath())
        mTrader = New CBridgeTrader(calendar)
        mTrader.Login(mServer.SiteUrl, user, password)
        Return mTrader
    End Function

    ''' <summary>Reloads the account's positions in the background and waits for its Update, the event the account windows handle.</summary>
    Private Shared Sub ReloadAndWait(account As IBTAccount)
        Using done As New Threading.ManualResetEvent(False)
            Dim handler As AccountUpdateHandler = Sub(e) done.Set()
            AddHandler account.Update, handler
            account.Reload()
            Assert.True(done.WaitOne(20000))
            RemoveHandler account.Update, handler
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mTrader IsNot Nothing AndAlso mTrader.SessionID <> "" Then mTrader.Logout()
    End Sub

    <Fact>
    Public Sub SignInReadsTheSession()
        Dim bt As IBridgeTrader = SignIn("customer", "customer1")
        Assert.True(bt.SessionID.Length > 5)
        Assert.Equal("1001", bt.UserID)
        Assert.Equal("USD", bt.BaseCurrency)
        Assert.InRange(bt.ServerDateTime(), Date.UtcNow.AddMinutes(-5), Date.UtcNow.AddMinutes(5))
    End Sub

    <Fact>
    Public Sub CompanyPricesHaveBidBelowAskAndMove()
        Dim remote As IFxBPricesRemote2 = SignIn("customer", "customer1").ConfigureFxBRemote()
        remote.Subscribe("EURUSD")
        Dim prices As IPrices = remote.CompanyPrices("EURUSD").Prices
        Dim bid As Double = prices.PriceData(PriceValueTypes.Bid)
        Assert.InRange(bid, 0.5, prices.PriceData(PriceValueTypes.Ask) - 0.00001)
        Assert.InRange(prices.PriceData(PriceValueTypes.Last), 0.5, 2.0)
        Dim deadline As Date = Date.UtcNow.AddSeconds(20)
        Do While remote.CompanyPrices("EURUSD").Prices.PriceData(PriceValueTypes.Bid) = bid AndAlso Date.UtcNow < deadline
            Threading.Thread.Sleep(100)
        Loop
        Assert.NotEqual(bid, remote.CompanyPrices("EURUSD").Prices.PriceData(PriceValueTypes.Bid))
    End Sub

    <Fact>
    Public Sub AnOptionQuoteIsPriced()
        Dim bt As IBridgeTrader = SignIn("customer", "customer1")
        Dim remote As IFxBPricesRemote2 = bt.ConfigureFxBRemote()
        Dim spot As Double = remote.CompanyPrices("EURUSD").Prices.PriceData(PriceValueTypes.Mid)
        Dim expiry As Date = Date.UtcNow.Date.AddDays(30)
        Do While expiry.DayOfWeek = DayOfWeek.Saturday OrElse expiry.DayOfWeek = DayOfWeek.Sunday
            expiry = expiry.AddDays(1)
        Loop
        Dim q As IOptionQuote = CType(bt, IBTConnector).AccountOptionQuote(bt.UserID, "EURUSD", expiry, Math.Round(spot, 3), False, OptionStrategies.Vanilla, 0)
        Dim premium As Double = q.PriceData(PriceValueTypes.Ask)
        Assert.InRange(premium, 0.001, 0.05)
        Assert.True(q.PriceData(PriceValueTypes.Bid) < premium)
    End Sub

    <Fact>
    Public Sub ASpotOrderBecomesAPositionThenCloses()
        Dim bt As IBridgeTrader = SignIn("customer", "customer1")
        Dim remote As IFxBPricesRemote2 = bt.ConfigureFxBRemote()
        remote.Subscribe("EURUSD")
        Dim open As IOrderOpenSpot = New COrderOpenSpot
        open.ClientOrderID = Guid.NewGuid().ToString()
        open.Symbol = "EURUSD"
        open.PersonNumber = bt.UserID
        open.Quantity = 2
        open.BuyIndicator = BridgeTraderBuyIndicator.Buy
        open.OrderType = BridgeTraderOrderType.Market
        open.TimeInForce = BridgeTraderTimeInForce.Day
        Dim orders As IOrders = New COrdersIndependent
        orders.Add(open)
        bt.Execute(orders)
        Assert.True(open.ExecutionResult.Success, open.ExecutionResult.ExceptionMessage)
        Dim txn As Long = CLng(open.ExecutionResult.TransactionNumber)

        Dim account As IBTAccount = bt.Accounts.GetAccount(bt.UserID)
        ReloadAndWait(account)
        Dim position As IBTOpenPosition = account.OpenPosition(txn)
        Assert.NotNull(position)
        Assert.Equal(2L, position.Quantity)
        Assert.True(position.isBuy)

        ' A sell stop close a tenth of a pip under the bid, no lower than the lowest bid the market reaches, waits for the bid
        ' to fall to it, then fills at it. One the bid has already reached when it arrives is refused: sent again from the
        ' bid then.
        Dim prices As IPrices = remote.CompanyPrices("EURUSD").Prices
        Dim stopPrice As Double
        Dim close As IOrderClose = Nothing
        Assert.True(WaitFor(Function()
                                If close IsNot Nothing AndAlso close.ExecutionResult.Success Then Return True
                                stopPrice = Math.Round(prices.PriceData(PriceValueTypes.Bid) - 0.00001, 5)
                                If stopPrice < mServer.LowestBid("EURUSD") Then Return False
                                close = New COrderClose
                                close.OpenTransactionNumber = CStr(txn)
                                close.OrderType = BridgeTraderOrderType.Stop
                                close.TimeInForce = BridgeTraderTimeInForce.GoodUntilCancel
                                close.RequestedPrice = stopPrice
                                Dim closing As IOrders = New COrdersClose
                                closing.Add(close)
                                bt.Execute(closing)
                                Return close.ExecutionResult.Success
                            End Function), "no stop close placed")
        ' A reload asked for while an earlier one (the open's push) still runs may be answered by that one's rows.
        Assert.True(WaitFor(Function()
                                ReloadAndWait(account)
                                Return account.OpenPosition(txn) Is Nothing
                            End Function, 60), "the stop close did not fill")
        ' The close is booked at the stop with the PnL of the move between the two fills (2 lots of 100,000 in USD).
        Dim closed As IBTPosition = ClosedPositions(account, Date.UtcNow, BridgeTraderReportCoverages.btlReportCoverageDaily).Single(Function(p) p.PositionNumber = txn)
        Assert.True(closed.isSell)
        Assert.Equal(stopPrice, closed.Filled, 5)
        Assert.Equal(2 * Math.Round((stopPrice - open.ExecutionResult.SettledPrice) * 100000, 2), closed.PnL, 2)
    End Sub
End Class

''' <summary>
''' The server stand-in on a copy of its data whose prices stay within 0.01% of their spots (maxMove), about a pip for
''' EUR/USD: a stop set in that band is reached within seconds.
''' </summary>
Public Class NarrowMarket
    Inherits ServerStandIn

    Private Shared ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "narrow-" & Guid.NewGuid().ToString("N"))
    Private Const MaxMove As Double = 0.0001

    Public Sub New()
        MyBase.New(Narrowed())
    End Sub

    Private Shared Function Narrowed() As String
        Dim data As XDocument = XDocument.Load(Built("BridgeTraderServer", "BridgeTraderServer.xml"))
        data.Root.SetAttributeValue("maxMove", MaxMove)
        IO.Directory.CreateDirectory(Folder)
        data.Save(IO.Path.Combine(Folder, "data.xml"))
        Return IO.Path.Combine(Folder, "data.xml")
    End Function

    ''' <summary>The lowest bid of the symbol: its mid no lower than spot * (1 - maxMove), less half the spread, rounded to its decimals.</summary>
    Public Function LowestBid(symbol As String) As Double
        Dim s As XElement = XDocument.Load(IO.Path.Combine(Folder, "data.xml")).Root.Elements("symbol").Single(Function(e) e.@name = symbol)
        Return Math.Round(CDbl(s.@spot) * (1 - MaxMove) - CDbl(s.@spread) / 2, CInt(s.@decimals))
    End Function

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        IO.Directory.Delete(Folder, True)
    End Sub
End Class
