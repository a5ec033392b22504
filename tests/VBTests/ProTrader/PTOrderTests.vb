Imports BridgeTraderInterfaces
Imports Models.Application
Imports ProTrader.Base
Imports Xunit

''' <summary>Orders placed through PTOrder as the spot ticket places them (MainWindow.Buy: async, result through BTLPlaceOrderStatus).</summary>
<Collection("ProTrader signed in")>
Public Class PTOrderTests
    Private ReadOnly mApp As SignedInProTrader

    Public Sub New(app As SignedInProTrader)
        mApp = app
    End Sub

    ''' <summary>Opens one order through OpenOrder and returns its successful result, seen by OnOrderExecuted and held by the order.</summary>
    Private Function Place(strike As Double, optionType As BridgeTraderOptionType, qty As Long) As IOrderResult
        Dim executed As ArrayList = Nothing, order As PTOrder = Nothing
        Dim onExecuted As PTOrder.OnOrderExecutedEventHandler = Sub(r, op) If op = PTOrder.PTOperation.open Then executed = New ArrayList(r)
        AddHandler PTOrder.OnOrderExecuted, onExecuted
        Try
            Dim result As IOrderResult = Buy(mApp.App, CLng(mApp.App.bridgeTrader.UserID), qty, optionType, strike, Sub(o) order = o)
            Assert.Same(result, Assert.Single(executed))
            Assert.Same(result, order.mOrderResults(0))
            Return result
        Finally
            RemoveHandler PTOrder.OnOrderExecuted, onExecuted
        End Try
    End Function

    <Fact>
    Public Sub ASpotAndAnOptionOrderBecomePositions()
        Dim spot As IOrderResult = Place(0, BridgeTraderOptionType.otSpot, 3)
        Dim strike As Double = Math.Round(spot.SettledPrice, 3)
        Dim opt As IOrderResult = Place(strike, BridgeTraderOptionType.Put, 2)

        Dim account As IBTAccount = Holding(mApp.App, mApp.App.bridgeTrader.UserID, CLng(spot.TransactionNumber), CLng(opt.TransactionNumber))
        Dim spotPosition As IBTOpenPosition = account.OpenPosition(CLng(spot.TransactionNumber))
        Assert.Equal("EUR/USD", spotPosition.Product)
        Assert.Equal(3L, spotPosition.Quantity)
        Assert.True(spotPosition.isBuy)
        Assert.Equal(0.0, spotPosition.Strike)

        Dim optionPosition As IBTOpenPosition = account.OpenPosition(CLng(opt.TransactionNumber))
        Assert.Equal(2L, optionPosition.Quantity)
        Assert.True(optionPosition.isPut)
        Assert.Equal(strike, optionPosition.Strike, 5)
        ' Buy's expiry.
        Assert.Equal(Weekday(Date.Today.AddDays(30)), optionPosition.ExpirationDate.Date)
    End Sub

    ''' <summary>
    ''' The ticket's cost and margin panes for a market order: ProcessOrderTicket's preview order, sent as GFD as
    ''' the ticket sends every market order, estimated as PTTicketTabManager.UpdateMarginSummary estimates it.
    ''' </summary>
    <Fact>
    Public Sub TheTicketEstimatesAMarketOrder()
        Dim bt As IBridgeTrader = mApp.App.bridgeTrader
        Dim orders As IOrders = PTOrder.GetOpenSpotOrderForMarginCalculations(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.Market, BridgeTraderTimeInForce.GFD, "EURUSD", 0, 2,
                                                                              CLng(bt.UserID), 0, mApp.App.GroupNumber(), Nothing, BridgeTraderTimeInForce.GTC, 0, BridgeTraderTimeInForce.GTC, 0)
        Dim account As IBTAccount = bt.Accounts.GetAccount(bt.UserID)
        Dim mid As Func(Of Double) = Function() ApplicationModel.FxbRemoteCurrent.CompanyPrices("EURUSD").Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.Mid)
        Dim before As Double = mid()
        Dim info As IBTAccountBalanceInfo = account.EstimatedBalanceInfo(account.AccountNumber, New ArrayList(orders.Cast(Of IOrder).ToList()), True)
        Dim after As Double = mid()
        ' The margin pane: 2 lots of 100000 at EURUSD's 2 % margin, at the mid of the account's own prices (updated apart
        ' from the shown ones, which the stand-in's walk can move apart by over 10 pips: within 1 %); a spot order costs nothing.
        Assert.InRange(info.MarginAdjustment, 4000 * Math.Min(before, after) * 0.99, 4000 * Math.Max(before, after) * 1.01)
        Assert.Equal(0.0, info.BalanceAdjustment)
    End Sub

    ''' <summary>A pending limit's order-type text (Format.FormatOrderType, the positions windows' order type cell) keeps its requested price's digits.</summary>
    <Fact>
    Public Sub APendingLimitShowsItsRequestedPrice()
        Dim status = Placed(mApp.App, Sub(o) o.OpenOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.Limit, BridgeTraderTimeInForce.GTC, "EURUSD", 1.06474, 1,
                                                         CLng(mApp.App.bridgeTrader.UserID), 0, BridgeTraderOptionType.otSpot, Date.Today, -1,
                                                         New PTOrder.extraDataParams(PTOrder.orderMethods.winform_ticket), FxBPricesInterfaces.HedgeType.NOT_USED, True))
        Dim txn As Long = CLng(status.Orders(0).ExecutionResult.TransactionNumber)
        Dim pending As IBTOpenPosition = Holding(mApp.App, mApp.App.bridgeTrader.UserID, txn).OpenPosition(txn)
        Dim strings = ProTrader.Main.Main.Strings
        Assert.Equal(strings.GetValue("lbl.order.limit.good.until.cancel") & strings.GetValue("lbl.open.position.limit.prefix") & "1.06474",
                     ProTrader.Utilities.Format.FormatOrderType(pending))
    End Sub
End Class
