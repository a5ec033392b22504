Imports Xunit
Imports BridgeTraderInterfaces

''' <summary>The what-if margin of an account that holds positions: the margin booked for the product is taken off.</summary>
Public Class BookedMarginTests
    Implements IClassFixture(Of ServerStandIn)

    Private ReadOnly mServer As ServerStandIn

    Public Sub New(server As ServerStandIn)
        mServer = server
    End Sub

    ''' <summary>The close ticket's margin preview (PTTicketTabManager.UpdateMarginSummary with a close order): closing all of it frees the margin in use.</summary>
    <Fact>
    Public Sub ClosingAPositionFreesTheProductsBookedMargin()
        AccountMarginTests.SignedIn(mServer,
            Sub(bt)
                Dim buy As IOrderOpenSpot = New COrderOpenSpot
                buy.Symbol = "EURUSD"
                buy.PersonNumber = "1001"
                buy.Quantity = 2
                buy.BuyIndicator = BridgeTraderBuyIndicator.Buy
                buy.OrderType = BridgeTraderOrderType.Market
                Dim orders As IOrders = New COrdersIndependent
                orders.Add(buy)
                bt.Execute(orders)
                Dim account As IBTAccount = bt.Accounts.GetAccount("1001")
                Dim updated As Boolean = False
                AddHandler account.AccountUpdate, Sub(e) updated = True
                account.Reload()
                Assert.True(Threading.SpinWait.SpinUntil(Function() updated, 20000), "no account update")

                ' The account holds EURUSD only, so its margin in use is EURUSD's.
                Dim booked As Double = account.BalanceInfo("1001").InitialMargin
                Assert.True(booked > 0)
                Dim close As IOrderClose = New COrderClose
                close.OpenTransactionNumber = orders(0).ExecutionResult.TransactionNumber
                close.Quantity = 2
                close.OrderType = BridgeTraderOrderType.Market
                close.TimeInForce = BridgeTraderTimeInForce.Day
                Assert.Equal(-booked, account.EstimatedBalanceInfo("1001", New ArrayList From {close}, True).MarginAdjustment, 2)
            End Sub)
    End Sub
End Class
