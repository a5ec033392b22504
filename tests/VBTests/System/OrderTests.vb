Imports Xunit
Imports BridgeTraderInterfaces

''' <summary>An order set serialised for the service and the service's results read back into its orders.</summary>
Public Class OrderTests
    Private Shared Function SpotOrder(clientOrderId As String, side As BridgeTraderBuyIndicator) As IOrderOpenSpot
        Dim o As IOrderOpenSpot = New COrderOpenSpot
        o.Symbol = "EURUSD"
        o.Quantity = 2
        o.PersonNumber = "1001"
        o.BuyIndicator = side
        o.OrderType = BridgeTraderOrderType.Market
        o.ClientOrderID = clientOrderId
        Return o
    End Function

    <Fact>
    Public Sub OrderSetTravelsAndTakesItsResults()
        Dim orders As IOrders = New COrdersIndependent
        orders.Add(SpotOrder("A", BridgeTraderBuyIndicator.Buy))
        orders.Add(SpotOrder("B", BridgeTraderBuyIndicator.Sell))

        ' The set is serialised with Serialize(True) and read back through Deserialize on the same
        ' instance, so the checks below confirm the returned object is a separate
        ' COrdersIndependent that keeps the count, the set's ClientOrdersID and each order's
        ' fields.
        Dim back As IOrders = DirectCast(orders.Deserialize(orders.Serialize(True)), IOrders)
        Assert.IsType(Of COrdersIndependent)(back)
        Assert.Equal(2, back.Count)
        Assert.Equal(orders.ClientOrdersID, back.ClientOrdersID)
        ' Index 1 is the second order added, "B", a sell, so this also shows that order position
        ' survives the round trip.
        Dim second = DirectCast(back(1), IOrderOpenSpot)
        Assert.Equal("EURUSD", second.Symbol)
        Assert.Equal(BridgeTraderBuyIndicator.Sell, second.BuyIndicator)
        Assert.Equal("B", second.ClientOrderID)

        ' The transactions come back in reverse order, B before A, so the checks below pass only
        ' if results are matched by client_order_id, not by position. Here activity_success 0 with
        ' a text is a refusal, and 1 with a transaction number and settled price is a fill.
        orders.DeserializeResults("<results><order><transactions>" &
            "<transaction><tradeResponse><client_order_id>B</client_order_id><activity_success>0</activity_success>" &
            "<activity_success_text>Insufficient margin</activity_success_text></tradeResponse></transaction>" &
            "<transaction><tradeResponse><client_order_id>A</client_order_id><activity_success>1</activity_success>" &
            "<transaction_number>501</transaction_number><settled_price>1.1002</settled_price></tradeResponse></transaction>" &
            "</transactions></order></results>", Nothing, False)

        ' orders(0) is A and orders(1) is B in the original set, so A gets the fill and B the
        ' refusal despite the document's order.
        Dim filled = orders(0).ExecutionResult, refused = orders(1).ExecutionResult
        Assert.True(filled.Success)
        Assert.Equal("501", filled.TransactionNumber)
        Assert.Equal(1.1002, filled.SettledPrice)
        Assert.False(refused.Success)
        Assert.Equal("Insufficient margin", refused.ActivitySuccessText)
        ' Both transactions matched an order in the set, so no result is left over as unknown.
        Assert.Null(orders.UnknownResults)
    End Sub

    <Fact>
    Public Sub UnreadableResultsReachEveryOrderAsException()
        Dim orders As IOrders = New COrdersIndependent
        orders.Add(SpotOrder("A", BridgeTraderBuyIndicator.Buy))
        ' A reply that is not XML cannot be parsed. The failure is expected on each order as an
        ' unsuccessful result whose exception message contains "Cannot load order results".
        orders.DeserializeResults("ERROR: session expired", Nothing, False)
        Assert.False(orders(0).ExecutionResult.Success)
        Assert.Contains("Cannot load order results", orders(0).ExecutionResult.ExceptionMessage)
    End Sub

    ''' <summary>A set executed here, not through the service (SendExecutionToDealNotification 0), and asynchronously: an empty set, which that execution refuses.</summary>
    <Fact>
    Public Sub FailedLocalAsyncExecutionReachesTheListeners()
        Using calendar As New FxBPrices.CFXCalendar(False, IO.Path.GetTempPath())
            Dim bt = SessionTests.SignedIn(calendar)
            ' The configuration row is applied before ExecuteAsync so that the execution path
            ' reads it.
            AccountTests.Configure(bt, New FxBRemotingClient.ConfigurationRow With {.Category = "SendExecutionToDealNotification", .Tag = "Security", .Value = "0"})
            Dim status As ExecutionStatusEventArgs = Nothing
            ' The handler runs off the test thread. The event lets the test wait for it, and
            ' status is read only after Set has been called.
            Dim done As New Threading.ManualResetEvent(False)
            AddHandler bt.ExecutionStatus, Sub(sender, e)
                                               status = e
                                               done.Set()
                                           End Sub
            DirectCast(bt, IBridgeTrader).ExecuteAsync(New COrdersIndependent)
            Assert.True(done.WaitOne(10000), "no execution status")
            ' With no orders to carry it, the refusal comes back as exactly one unknown result.
            ' Single throws if there are none or several.
            Assert.Equal("Unexpected orders object", status.UnknownResults.Single().ExceptionMessage)
        End Using
    End Sub
End Class
