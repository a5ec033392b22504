Imports System.Collections.Concurrent
Imports FxBPricesInterfaces
Imports Models.Application
Imports ProTrader.Base
Imports Xunit

''' <summary>Price alerts checked by PTPriceAlertManager on the application's price updates from the server stand-in.</summary>
<Collection("ProTrader signed in")>
Public Class PTPriceAlertTests
    Private ReadOnly mApp As SignedInProTrader

    Public Sub New(app As SignedInProTrader)
        mApp = app
    End Sub

    ''' <summary>An alert as PTFormAlert fills it: target price and the quote seen when it was made.</summary>
    Private Shared Function Alert(isBuy As Boolean, price As Double, askWhenCreated As Double, bidWhenCreated As Double) As PTPriceAlert
        Return New PTPriceAlert With {.productShortName = "EURUSD", .productLongName = "EUR/USD", .isCash = True, .isBuy = isBuy,
                                      .price = price, .askWhenCreated = askWhenCreated, .bidWhenCreated = bidWhenCreated}
    End Function

    <Fact>
    Public Sub AlertsFireWhenThePriceCrossesTheirTarget()
        Dim remote As IFxBPricesRemote2 = ApplicationModel.FxbRemoteCurrent
        remote.Subscribe("EURUSD")
        Dim prices As IPrices = remote.CompanyPrices("EURUSD").Prices
        Dim ask As Double = prices.PriceData(PriceValueTypes.Ask), bid As Double = prices.PriceData(PriceValueTypes.Bid)
        ' Made while the price was a hundred pips away; the market has since gone past the target, or not reached it.
        Dim buyAbove As PTPriceAlert = Alert(True, ask - 0.005, ask - 0.01, bid - 0.01)
        Dim sellBelow As PTPriceAlert = Alert(False, bid + 0.005, ask + 0.01, bid + 0.01)
        Dim notYet As PTPriceAlert = Alert(True, ask + 0.05, ask - 0.01, bid - 0.01)

        Dim reached As New ConcurrentQueue(Of PTPriceAlert)
        Dim manager As New PTPriceAlertManager(mApp.App)
        ' As PTFormMain's handler: the alert is marked shown so it fires once.
        AddHandler manager.TargetReached, Sub(s, e)
                                              e.Alert.popupShown = True
                                              reached.Enqueue(e.Alert)
                                          End Sub
        manager.Update(New ArrayList From {buyAbove, notYet, sellBelow})
        mApp.StartPrices()
        Try
            Dim deadline As Date = Date.UtcNow.AddSeconds(20)
            Do While reached.Count < 2 AndAlso Date.UtcNow < deadline
                Threading.Thread.Sleep(100)
            Loop
            Threading.Thread.Sleep(1500)
        Finally
            mApp.StopPrices()
            manager.Dispose()
        End Try
        Assert.Equal(New PTPriceAlert() {buyAbove, sellBelow}, reached.OrderBy(Function(a) a.isBuy = False).ToArray())
        Assert.False(notYet.popupShown)
    End Sub

    ''' <summary>
    ''' A TargetReached handler that takes its alert out of the manager at once: the manager stays usable, and the list it
    ''' is given after that is checked.
    ''' </summary>
    <Fact>
    Public Sub AHandlerThatRemovesItsAlertLeavesTheManagerWorking()
        Dim remote As IFxBPricesRemote2 = ApplicationModel.FxbRemoteCurrent
        remote.Subscribe("EURUSD")
        Dim prices As IPrices = remote.CompanyPrices("EURUSD").Prices
        Dim ask As Double = prices.PriceData(PriceValueTypes.Ask), bid As Double = prices.PriceData(PriceValueTypes.Bid)
        Dim first As PTPriceAlert = Alert(True, ask - 0.005, ask - 0.01, bid - 0.01)
        Dim second As PTPriceAlert = Alert(False, bid + 0.005, ask + 0.01, bid + 0.01)

        Dim reached As New ConcurrentQueue(Of PTPriceAlert)
        Dim manager As New PTPriceAlertManager(mApp.App)
        AddHandler manager.TargetReached, Sub(s, e)
                                              manager.RemoveAlert(e.Alert)
                                              reached.Enqueue(e.Alert)
                                          End Sub
        manager.Update(New ArrayList From {first})
        mApp.StartPrices()
        Try
            WaitFor(Function() reached.Count >= 1, 20)
            manager.Update(New ArrayList From {second})
            WaitFor(Function() reached.Count >= 2, 20)
        Finally
            mApp.StopPrices()
            manager.Dispose()
        End Try
        Assert.Equal(New PTPriceAlert() {first, second}, reached.ToArray())
    End Sub
End Class
