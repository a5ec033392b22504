Imports BridgeTraderInterfaces
Imports ProTrader.Base
Imports Xunit

''' <summary>Orders placed through PTOrder as the order windows place them (async, result through BTLPlaceOrderStatus).</summary>
<Collection("ProTrader signed in")>
Public Class PTOrderTests
    Private ReadOnly mApp As SignedInProTrader

    Public Sub New(app As SignedInProTrader)
        mApp = app
    End Sub

    ''' <summary>Opens one order through OpenOrder and returns its successful result, waiting for the status and OnOrderExecuted.</summary>
    Private Function Place(strike As Double, optionType As BridgeTraderOptionType, expiry As Date, qty As Long) As IOrderResult
        Dim status As PTOrder.BTLPlaceOrderStatusEventArgs = Nothing
        Dim executed As ArrayList = Nothing
        Using done As New Threading.ManualResetEvent(False), order As New PTOrder(mApp.App)
            AddHandler order.BTLPlaceOrderStatus, Sub(s, e)
                                                      status = e
                                                      done.Set()
                                                  End Sub
            Dim onExecuted As PTOrder.OnOrderExecutedEventHandler = Sub(r, op) If op = PTOrder.PTOperation.open Then executed = New ArrayList(r)
            AddHandler PTOrder.OnOrderExecuted, onExecuted
            Try
                order.OpenOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.Market, BridgeTraderTimeInForce.Day, "EURUSD", 0, qty,
                                CLng(mApp.App.bridgeTrader.UserID), strike, optionType, expiry, -1, New PTOrder.extraDataParams(PTOrder.orderMethods.spot_ticket),
                                FxBPricesInterfaces.HedgeType.NOT_USED, PTApplication.ASYNC_ORDER_PROCESSING)
                Assert.True(done.WaitOne(30000), "no order status")
            Finally
                RemoveHandler PTOrder.OnOrderExecuted, onExecuted
            End Try
            Assert.True(String.IsNullOrEmpty(status.ExceptionMessage), status.ExceptionMessage)
            Assert.Single(status.Orders.Cast(Of IOrder))
            Dim result As IOrderResult = status.Orders(0).ExecutionResult
            Assert.True(result.Success, result.ExceptionMessage)
            Assert.Same(result, Assert.Single(executed))
            Assert.Same(result, order.mOrderResults(0))
            Return result
        End Using
    End Function

    Private Function Position(txn As Long) As IBTOpenPosition
        Dim account As IBTAccount = mApp.App.bridgeTrader.Accounts.GetAccount(mApp.App.bridgeTrader.UserID)
        Using done As New Threading.ManualResetEvent(False)
            Dim handler As AccountUpdateHandler = Sub(e) done.Set()
            AddHandler account.AccountUpdate, handler
            account.Reload()
            Assert.True(done.WaitOne(20000))
            RemoveHandler account.AccountUpdate, handler
        End Using
        Return account.OpenPosition(txn)
    End Function

    <Fact>
    Public Sub ASpotAndAnOptionOrderBecomePositions()
        Dim spot As IOrderResult = Place(0, BridgeTraderOptionType.otSpot, Date.Now, 3)
        Dim expiry As Date = Date.Today.AddDays(30)
        Do While expiry.DayOfWeek = DayOfWeek.Saturday OrElse expiry.DayOfWeek = DayOfWeek.Sunday
            expiry = expiry.AddDays(1)
        Loop
        Dim strike As Double = Math.Round(spot.SettledPrice, 3)
        Dim opt As IOrderResult = Place(strike, BridgeTraderOptionType.Put, expiry, 2)

        Dim spotPosition As IBTOpenPosition = Position(CLng(spot.TransactionNumber))
        Assert.Equal("EUR/USD", spotPosition.Product)
        Assert.Equal(3L, spotPosition.Quantity)
        Assert.True(spotPosition.isBuy)
        Assert.Equal(0.0, spotPosition.Strike)

        Dim optionPosition As IBTOpenPosition = Position(CLng(opt.TransactionNumber))
        Assert.Equal(2L, optionPosition.Quantity)
        Assert.True(optionPosition.isPut)
        Assert.Equal(strike, optionPosition.Strike, 5)
        Assert.Equal(expiry, optionPosition.ExpirationDate.Date)
    End Sub
End Class
