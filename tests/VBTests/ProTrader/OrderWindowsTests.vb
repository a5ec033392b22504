Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports BridgeTraderInterfaces
Imports Models.Application
Imports ProTrader.Base
Imports ProTrader.Controls
Imports ProTrader.Forms
Imports Xunit

''' <summary>
''' The order windows' steps against the server stand-in. PTFormOrder, PTFormGroupOrder, PTFormOpenPositions and
''' PTFormClosedCancelledPositions can't be made under Mono (their account selector and combos hold Models.PTListItem,
''' whose WPF TextAlignment property Mono can't load), nor can the WPF ticket; the tests make the calls those windows make.
''' </summary>
<Collection("ProTrader signed in")>
Public Class OrderWindowsTests
    Private ReadOnly mApp As SignedInProTrader

    Public Sub New(app As SignedInProTrader)
        mApp = app
    End Sub

    ''' <summary>A spot order as PTFormOrder.ProcessOrderForm sends it for the user's account; its result, a success.</summary>
    Private Function Sent(type As BridgeTraderOrderType, timeInForce As BridgeTraderTimeInForce, price As Double, qty As Long) As IOrderResult
        Dim status = Placed(mApp.App, Sub(o) o.OpenOrder(BridgeTraderBuyIndicator.Buy, type, timeInForce, "EURUSD", price, qty,
                                                         CLng(mApp.App.bridgeTrader.UserID), 0, BridgeTraderOptionType.Call, DateSerial(1990, 1, 1), -1, -1, Nothing,
                                                         BridgeTraderTimeInForce.GoodForSession, 0, BridgeTraderTimeInForce.GoodForSession, 0,
                                                         New PTOrder.extraDataParams(PTOrder.orderMethods.winform_ticket), FxBPricesInterfaces.HedgeType.NOT_USED, True))
        Dim result As IOrderResult = status.Orders(0).ExecutionResult
        Assert.True(result.Success, result.ExceptionMessage)
        Return result
    End Function

    ''' <summary>A market spot order sent so; its transaction number.</summary>
    Private Function SpotPosition(qty As Long) As Long
        Return CLng(Sent(BridgeTraderOrderType.Market, CType(0, BridgeTraderTimeInForce), 0, qty).TransactionNumber)
    End Function

    ''' <summary>
    ''' The types PTFormOrder.FillOrderTypeCombo and FillExtCombos offer from PRODUCT_SETTINGS/ALLOW_POSITION_TYPES,
    ''' and a stop order good until cancel sent as ProcessOrderForm sends it, waiting as a pending order.
    ''' </summary>
    <Fact>
    Public Sub TheOrderWindowOffersItsTypesAndAStopOrderWaits()
        Dim bt As IBridgeTrader = mApp.App.bridgeTrader
        Dim allowed As String = bt.RemotingClient.Configuration.GetConfigurationString(CInt(bt.UserID), "", "PRODUCT_SETTINGS", "ALLOW_POSITION_TYPES", "")
        Assert.Contains("1", allowed)
        Assert.Contains({BridgeTraderSpotCommon.spotLimit, BridgeTraderSpotCommon.spotStop, BridgeTraderSpotCommon.optionLimit}, Function(s) allowed.Contains(s))
        Assert.Contains({BridgeTraderSpotCommon.optionTakeProfit, BridgeTraderSpotCommon.spotTakeProfit, BridgeTraderSpotCommon.optionMarketIfTouched}, Function(s) allowed.Contains(s))
        Assert.Contains(CStr(CInt(BridgeTraderPositionExt.Buystop)), allowed)

        Dim ask As Double = ApplicationModel.FxbRemoteCurrent.CompanyPrices("EURUSD").Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.Ask)
        Dim result As IOrderResult = Sent(BridgeTraderOrderType.Stop, BridgeTraderTimeInForce.GoodUntilCancel, Math.Round(ask + 0.01, 5), 4)
        Dim pending As IBTOpenPosition = Holding(mApp.App, mApp.App.bridgeTrader.UserID, CLng(result.TransactionNumber)).OpenPosition(CLng(result.TransactionNumber))
        Assert.True(pending.isPending)
        Assert.Equal(BridgeTraderOrderType.Stop, pending.OrderType())
        Assert.Equal(4L, pending.Quantity)
    End Sub

    ''' <summary>
    ''' The ticket's RFQ (PTTicketMultilegOptionsTabManager.DealableRequestChanged): the legs GetMultilegOrderInputData
    ''' builds go to QuoteRequest; QuoteResponseReceived takes the answer only when dealable and tradeable, and
    ''' SubmitQuoteOrder executes the quoted orders (ProcessMultilegOrder's ExecuteAsync).
    ''' </summary>
    <Fact>
    Public Sub TheTicketsQuoteRequestIsAnsweredTradeableAndTrades()
        Dim bt As IBridgeTrader = mApp.App.bridgeTrader
        ' One at-the-money call leg (strike increment 0.0005) as GetMultilegOrderInputData builds it, the leg's strike where the builder takes it.
        Dim strike As Double = Math.Round(Math.Round(ApplicationModel.FxbRemoteCurrent.CompanyPrices("EURUSD").Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.Mid) / 0.0005) * 0.0005, 4)
        Dim request As IOrders = New COrdersIndependent()
        request.Add(ApplicationModel.OrderBuilderInstance().GetOpenOptionOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.Market, BridgeTraderTimeInForce.GFD, "EURUSD",
                                                                         0.01, 2, CInt(bt.UserID), strike, BridgeTraderOptionType.Call, Date.Today.AddDays(30), -1.0, FxBPricesInterfaces.HedgeType.NONE))

        Dim quote As QuoteResponseEventArgs = Nothing, executed As ExecutionStatusEventArgs = Nothing
        Using answered As New ManualResetEvent(False), done As New ManualResetEvent(False)
            Dim onQuote As QuoteResponseEventHandler = Sub(s, e)
                                                           If e.Orders.ClientOrdersID = request.ClientOrdersID Then quote = e : answered.Set()
                                                       End Sub
            Dim onExecuted As ExecutionStatusEventHandler = Sub(s, e)
                                                                If e.Orders.ClientOrdersID = request.ClientOrdersID Then executed = e : done.Set()
                                                            End Sub
            AddHandler bt.QuoteResponse, onQuote
            AddHandler bt.ExecutionStatus, onExecuted
            Try
                bt.QuoteRequest(request)
                Assert.True(answered.WaitOne(20000), "no quote")
                Assert.Equal(QuoteStatus.Dealable, quote.Orders.QuoteAttributes.Status)
                Assert.True(quote.Orders.QuoteAttributes.Tradeable)
                Assert.True(quote.Orders.QuoteAttributes.lpID > 0 AndAlso Not String.IsNullOrEmpty(quote.Orders.QuoteAttributes.feedName))
                Assert.NotEqual(Guid.Empty, quote.Orders.QuoteAttributes.QuoteIdentifier)
                Dim leg As IOrderOpenOption = CType(quote.Orders(0), IOrderOpenOption)
                ' A month's at-the-money call at 7.8% volatility is worth about 0.01 (0.4 * 0.078 * Sqrt(30 / 365) * spot, and half the forward points); a strike of 0.5 would price 0.58.
                Assert.InRange(leg.RequestedPrice.Value, 0.007, 0.013)

                bt.ExecuteAsync(quote.Orders)
                Assert.True(done.WaitOne(30000), "no execution status")
            Finally
                RemoveHandler bt.QuoteResponse, onQuote
                RemoveHandler bt.ExecutionStatus, onExecuted
            End Try
        End Using
        Dim result As IOrderResult = executed.Orders(0).ExecutionResult
        Assert.True(result.Success, result.ExceptionMessage)
        Dim opened As IBTOpenPosition = Holding(mApp.App, mApp.App.bridgeTrader.UserID, CLng(result.TransactionNumber)).OpenPosition(CLng(result.TransactionNumber))
        Assert.Equal({2.0, strike}, {CDbl(opened.Quantity), Math.Round(opened.Strike, 4)})
    End Sub

    ''' <summary>
    ''' The multileg ticket's VWAP (UpdateData) of leg 1's quantity over its option depth, each row taking its size in
    ''' millions and the last the rest: 3,000,000 over a 1m row at 0.01 (volatility 10%) and a 5m row at 0.02 (20%).
    ''' </summary>
    <Fact>
    Public Sub TheTicketsVWAPTakesEachDepthRowsSize()
        Dim depth As New FxBPrices.COptionQuote.accountOptionDataCacheList
        For Each level In {(1.0, 0.01, 0.1), (5.0, 0.02, 0.2)}
            Dim row As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(FxBPrices.COptionQuote.accountOptionDataCache))
            row.GetType().GetField("size").SetValue(row, level.Item1)
            row.GetType().GetField("value").SetValue(row, FxBPrices.COptionQuote.priceDataLevels.Create(Nothing, level.Item2, Nothing))
            row.GetType().GetField("volatility").SetValue(row, FxBPrices.COptionQuote.volCache.CreateCache(FxBPrices.COptionQuote.volStatusCache.CreateCache(level.Item3, level.Item3, FxBPrices.COptionQuote.genericStatus.Success, 0, 0)))
            depth.Add(CType(row, FxBPrices.COptionQuote.accountOptionDataCache))
        Next
        Dim ticket As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(ProTrader.Utilities.PTTicketMultilegOptionsTabManager))
        For Each vwap In {("GetVWAPPrice", 0.05 / 3), ("GetVWAPVol", 0.5 / 3)}
            Dim method As MethodInfo = ticket.GetType().GetMethod(vwap.Item1, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing,
                                                                  {GetType(Double).MakeByRefType(), GetType(FxBPricesInterfaces.PriceValueTypes).MakeByRefType(), depth.GetType()}, Nothing)
            For i As Integer = 1 To 10
                Assert.Equal(vwap.Item2, CDbl(method.Invoke(ticket, {3000000.0, FxBPricesInterfaces.PriceValueTypes.Bid, depth})), 9)
            Next
        Next
    End Sub

    ''' <summary>
    ''' PTFormOpenPositions' rows (rowData) for a position and a pending limit, the limit's showing its requested
    ''' price; close-selected (a market close from createCloseOrder for the position, a cancel for the pending limit) sent
    ''' by the PTFormOrderResult window openOrderResultsForm shows for the window's account: its rows name the product and
    ''' side of the positions they act on, the close's fill is the closed position's price, and the cancel, which has no
    ''' fill, succeeds with an empty price.
    ''' </summary>
    <Fact>
    Public Sub APositionClosesFromTheOpenPositionsWindow()
        Dim txn As Long = SpotPosition(3)
        Dim limitPrice As Double = Math.Round(ApplicationModel.FxbRemoteCurrent.CompanyPrices("EURUSD").Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.Ask) - 0.01, 5)
        Dim limit As Long = CLng(Sent(BridgeTraderOrderType.Limit, BridgeTraderTimeInForce.GoodUntilCancel, limitPrice, 2).TransactionNumber)
        Dim account As IBTAccount = Holding(mApp.App, mApp.App.bridgeTrader.UserID, txn, limit)
        Dim window As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(PTFormOpenPositions))
        Dim rows As PTGridRow() = {txn, limit}.Select(Function(n) CType(Run(window, "rowData", account.OpenPosition(n)), PTGridRow)).ToArray()
        Dim pos As IBTOpenPosition = DirectCast(DirectCast(rows(0)("pos"), PTGridCell).Value, IBTOpenPosition)
        Assert.Equal(txn, pos.OrderNumber)
        Dim strings As CybeBex.Strings.PTStrings = ProTrader.Main.Main.Strings, culture As Globalization.CultureInfo = mApp.App.CurrentPTPCulture
        Assert.Equal(strings.GetValue("lbl.order.good.until.cancel") & strings.GetValue("lbl.open.position.limit.prefix") & limitPrice.ToString("F5", culture),
                     CType(rows(1)("col.lmt.requested.price"), PTGridCell).Value)

        ' The price ticks reach the row: its product is the long name a price's symbol carries.
        GetType(PTFormOpenPositions).GetField("mAccountLock", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(window, New Object)
        GetType(PTFormOpenPositions).GetField("mOpenPositions", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(window, account.OpenPositions())
        Dim symbol As FxBPricesInterfaces.ISymbol = Enumerable.Range(1, ApplicationModel.SymbolsCompany.Count).Select(Function(i) ApplicationModel.SymbolsCompany.Item(i)).Single(Function(s) s.Symbol = "EURUSD")
        Assert.True(CBool(Run(window, "HasSymbolForUpdate", symbol)))
        Dim prices As PTGridRow = CType(Run(window, "rowPriceData", pos, Nothing), PTGridRow)
        Assert.All({"col.offset", "col.net", "col.unrealised.pl"}, Sub(c) Assert.IsType(Of Double)(CType(prices(c), PTGridCell).Value))
        Assert.NotEqual(0.0, CDbl(CType(prices("col.offset"), PTGridCell).Value))

        Dim orders As IOrders = New COrdersClose
        orders.Add(CType(Run(GetType(PTFormOpenPositions), "createCloseOrder", pos), IOrder))
        orders.Add(CType(Run(GetType(PTFormOpenPositions), "createCancelOrder", account.OpenPosition(limit)), IOrder))
        Using result As New PTFormOrderResult(False, False, orders, False, PTOrder.orderMethods.openpos_grid, Nothing, account)
            result.Show()
            Dim shown As DataGridViewRow() = result.PTOrderResultGrid.Rows.Cast(Of DataGridViewRow).ToArray()
            Assert.True(WaitFor(Function() shown.All(Function(r) r.Cells("col.order.number").Value IsNot Nothing)), "no results")
            Assert.All(shown, Sub(r) Assert.Equal({"EUR/USD", strings.GetValue("lbl.buy")}, {r.Cells("col.product").Value, r.Cells("col.buy.or.sell").Value}))
            Dim closed As IBTPosition = Nothing
            Assert.True(WaitFor(Function()
                                    closed = ClosedPositions(account, Date.UtcNow, BridgeTraderReportCoverages.btlReportCoverageDaily).SingleOrDefault(Function(p) p.PositionNumber = txn)
                                    Return closed IsNot Nothing
                                End Function), "no closed position")
            Assert.Equal(closed.Filled, Double.Parse(CStr(shown(0).Cells("col.price").Value), culture), 5)
            Assert.Equal({PTOrder.ResultToString(PTOrder.PTActivitySuccessEnum.asSuccess, strings), Nothing}, {shown(1).Cells("col.status").Value, shown(1).Cells("col.price").Value})
        End Using
    End Sub

    ''' <summary>
    ''' PTFormOrder.GetTotalQuantityForPosition and the ticket's GetTotalQuantity ask GetContractSize for the window's
    ''' product and take a negative size as unknown: a product whose price the stand-in doesn't carry (AUDUSD) has no
    ''' size, -1, as an empty product has, while EURUSD has its lot ratio.
    ''' </summary>
    <Fact>
    Public Sub AProductWithNoPriceHasNoContractSize()
        Dim account As String = mApp.App.bridgeTrader.UserID
        Assert.True(mApp.App.GetContractSize(account, "EURUSD") > 0)
        Assert.Equal(-1L, mApp.App.GetContractSize(account, "AUDUSD"))
        Assert.Equal(-1L, mApp.App.GetContractSize(account, ""))
    End Sub

    ''' <summary>
    ''' PTFormClosedCancelledPositions "after" a date: GetClosedPositions asks for AllNewerThanDate from the
    ''' picker's date, and createRows keeps the rows dated after it, the close's row holding its fill (col.closed).
    ''' </summary>
    <Fact>
    Public Sub ClosedPositionsAfterADateHoldTheNewerCloses()
        Dim txn As Long = SpotPosition(5)
        Dim closed = Placed(mApp.App, Sub(o) o.CloseOrder(txn, "EURUSD", BridgeTraderOrderType.Market, CType(0, BridgeTraderTimeInForce), 0, 5, -1, -1, Nothing,
                                                          New PTOrder.extraDataParams(PTOrder.orderMethods.winform_ticket), True))
        Assert.True(closed.Orders(0).ExecutionResult.Success)
        Dim account As IBTAccount = Reloaded(mApp.App, mApp.App.bridgeTrader.UserID)
        Dim picked As Date = Date.Today.AddDays(-1)
        Dim rows = ClosedPositions(account, picked, BridgeTraderReportCoverages.AllNewerThanDate).
            Where(Function(p) p.OrderNumber <> 0 AndAlso ProTrader.Utilities.Conversion.CompareDates(p.OrderDate, picked) > 0).ToList()
        Dim close As IBTPosition = Assert.Single(rows, Function(p) p.PositionNumber = txn)
        Assert.Equal(5L, close.Quantity)
        Assert.Equal(closed.Orders(0).ExecutionResult.SettledPrice, close.Filled, 5)
    End Sub
End Class
