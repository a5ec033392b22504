Imports BridgeTraderInterfaces
Imports ProTrader.Base
Imports Xunit

''' <summary>A dealer signed in to a stand-in of its own, for the group positions its group orders make.</summary>
<CollectionDefinition("Group positions dealer")>
Public Class GroupPositionsDealerCollection
    Implements ICollectionFixture(Of SignedInDealer)
End Class

<Collection("Group positions dealer")>
Public Class GroupOrderTests
    Private ReadOnly mApp As SignedInDealer

    Public Sub New(app As SignedInDealer)
        mApp = app
    End Sub

    ''' <summary>
    ''' PTFormGroupOrder lists the balances of the account its office number names (one row per account); two group
    ''' orders of two products, each sent as it sends them (ProcessOrderForm with GetOrderInputs: one order per row with a
    ''' size, under a group number of the dealer's), reach each account of the group and are two group positions in the
    ''' dealer's reloaded account (CBTAccount builds one per GroupOrderNumber, copying its first position through XML)
    ''' holding each order's quantities, and each account's member is found by its group's number as UpdateRow finds it.
    ''' </summary>
    <Fact>
    Public Sub EachGroupOrderReachesTheGroupAndIsAGroupPositionOfItsOwn()
        Dim app As PTApplication = mApp.App
        Dim accounts As List(Of String) = Reloaded(app, PTUser.currentUser.officeNumber).Balances().Cast(Of IBTAccountBalanceInfo).Select(Function(b) b.AccountNumber).OrderBy(Function(a) a).ToList()
        Assert.Equal({"1001", "1002", "2001"}, accounts)
        For Each symbol As String In {"EURUSD", "GBPUSD"}
            Dim group As Integer = app.GroupNumber()
            Assert.True(group > 0)
            Dim inputs As List(Of PTOrder.orderInputs) = accounts.Select(Function(a) New PTOrder.orderInputs With {.person_number = CLng(a), .qty = If(symbol = "EURUSD", 2, 3), .symbol = symbol}).ToList()
            Dim status = Placed(app, Sub(o) o.OpenOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.Market, CType(0, BridgeTraderTimeInForce), symbol, 0, 2, 0, 0,
                                                        BridgeTraderOptionType.Call, DateSerial(1990, 1, 1), -1, group, inputs,
                                                        BridgeTraderTimeInForce.GoodForSession, 0, BridgeTraderTimeInForce.GoodForSession, 0,
                                                        New PTOrder.extraDataParams(PTOrder.orderMethods.group_ticket), FxBPricesInterfaces.HedgeType.NOT_USED, True))
            Assert.IsAssignableFrom(Of IOrdersGroupOpen)(status.Orders)
            Dim reached = status.Orders.Cast(Of IOrder).Select(Function(o) o.ExecutionResult).ToList()
            Assert.All(reached, Sub(r) Assert.True(r.Success, r.ExceptionMessage))
            Assert.Equal(accounts, reached.Select(Function(r) r.PersonNumber.ToString()).OrderBy(Function(a) a))
        Next
        Dim account As IBTAccount = Reloaded(app, PTUser.currentUser.officeNumber)
        Dim groups As List(Of IBTOpenPosition) = account.GroupPositions().Cast(Of IBTOpenPosition).OrderBy(Function(p) p.Product).ToList()
        Assert.Equal({"EUR/USD", "GBP/USD"}, groups.Select(Function(p) p.Product))
        Assert.Equal({6L, 9L}, groups.Select(Function(p) p.Quantity))
        Assert.All(groups, Sub(g) Assert.Equal(g.Product, account.OpenPositionByGroupOrderNumber(g.GroupOrderNumber, "1002").Product))
    End Sub
End Class
