Imports BridgeTraderInterfaces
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

        Dim account As IBTAccount = Reloaded(mApp.App, mApp.App.bridgeTrader.UserID)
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
End Class
