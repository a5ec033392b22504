Imports Xunit
Imports BridgeTraderInterfaces
Imports FxBPrices

''' <summary>An account's positions read from the position report and valued; commissions from the service's configuration.</summary>
Public Class AccountTests
    Private Shared Function Row(orderNumber As Integer, side As String, quantity As Integer, filled As Double, cost As Double) As String
        Return String.Format(System.Globalization.CultureInfo.InvariantCulture,
            "<row><AccountNumber>1001</AccountNumber><Product>EURUSD</Product><OrderNumber>{0}</OrderNumber><buyInd>{1}</buyInd>" &
            "<Quantity>{2}</Quantity><ContractSize>100000</ContractSize><Filled>{3}</Filled><Cost>{4}</Cost><txn_type>0</txn_type>" &
            "<openind>1</openind><processedind>2</processedind><value_currency>USD</value_currency></row>", orderNumber, side, quantity, filled, cost)
    End Function

    <Fact>
    Public Sub PositionsAreReadSummarisedAndValued()
        Using calendar As New CFXCalendar(False, IO.Path.GetTempPath())
            Using account As New CBTAccount("1001", SessionTests.SignedIn(calendar))
                account.ImportXml("<queryresults>" & Row(11, "BUY", 2, 1.1, -4) & Row(12, "SELL", 1, 1.11, -2) & "</queryresults>", True, Nothing)
                Dim acct As IBTAccount = account
                Assert.Equal(2, acct.OpenPositions().Count)

                Dim summary = acct.SpotSummary("1001", "EURUSD").Single()
                Assert.Equal(2.0, summary.QuantityBuy)
                Assert.Equal(1.0, summary.QuantitySell)
                Assert.Equal(1.1, summary.AverageBuy, 10)
                Assert.Equal(1.11, summary.AverageSell, 10)

                ' (1.1050 - 1.1000) x 100000 x 2 less 4 of cost; the sell gains (1.1100 - 1.1050) x 100000 less 2.
                Assert.Equal(996.0, acct.OpenPosition(11).HypotheticalPnL(1.105))
                Assert.Equal(498.0, acct.OpenPosition(12).HypotheticalPnL(1.105))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ReloadOfTheFeedsAccountsTakesTheirNewPositions()
        Using calendar As New CFXCalendar(False, IO.Path.GetTempPath())
            Using account As New CBTAccount("1001", SessionTests.SignedIn(calendar))
                account.ImportXml("<queryresults>" & Row(11, "BUY", 2, 1.1, -4) & "</queryresults>", True, Nothing)
                ' A reload of only the accounts in the feed replaces their positions with the feed's.
                account.ImportXml("<queryresults>" & Row(11, "BUY", 2, 1.1, -4) & Row(13, "SELL", 3, 1.12, -6) & "</queryresults>", False, Nothing)
                Dim acct As IBTAccount = account
                Assert.Equal(2, acct.OpenPositions().Count)
                Assert.Equal(3, acct.OpenPosition(13).Quantity)
            End Using
        End Using
    End Sub

    ''' <summary>An account whose closed and cancelled deals report comes back empty.</summary>
    Private Class AccountWithEmptyDealsReport
        Inherits CBTAccount
        Public Sub New(bt As IBridgeTrader)
            MyBase.New("1001", bt)
        End Sub
        Protected Overrides Function GetClosedPositions(RequestDate As Date, DateCoverage As BridgeTraderReportCoverages) As String
            Return ""
        End Function
    End Class

    <Fact>
    Public Sub EmptyDealsReportGivesNoClosedPositions()
        Using calendar As New CFXCalendar(False, IO.Path.GetTempPath())
            Using account As New AccountWithEmptyDealsReport(SessionTests.SignedIn(calendar))
                Assert.Empty(DirectCast(account, IBTAccount).ClosedCancelledPositions(Date.Today, BridgeTraderReportCoverages.Completed))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CommissionIsTheConfiguredRateWithItsMinimum()
        Using calendar As New CFXCalendar(False, IO.Path.GetTempPath())
            Dim bt = SessionTests.SignedIn(calendar)
            Configure(bt, Setting("COMMTYPE", "2"), Setting("COMMRATE", "0.00002"), Setting("COMMMIN", "5"))

            ' 100000 x 1.2 x 0.00002 = 2.4 is raised to the minimum 5; 1000000 x 1.2 x 0.00002 = 24 is kept; both x rate 1.1 x 2 lots.
            Assert.Equal(11.0, NewSpotPosition(bt, 100000).Fees, 10)
            Assert.Equal(52.8, NewSpotPosition(bt, 1000000).Fees, 10)
        End Using
    End Sub

    <Fact>
    Public Sub CloseWithoutCommissionOverrideTakesTheConfiguredCommission()
        Using calendar As New CFXCalendar(False, IO.Path.GetTempPath())
            Dim bt = SessionTests.SignedIn(calendar)
            Configure(bt, New FxBRemotingClient.ConfigurationRow With {.Category = "COMMLOT", .Tag = "SPOTCLOSE", .Value = "3"})
            Dim position As New CBTOpenPosition
            position.ImportOpenOrder(NewClose(Nothing), DirectCast(NewSpotPosition(bt, 100000), IBTOpenPosition), bt, Date.Today, 1, "USD")
            ' 3 a lot for closing spot, x 2 lots.
            Assert.Equal(6.0, position.Fees, 10)
        End Using
    End Sub

    <Fact>
    Public Sub CommissionOverrideIsChargedPerLotOnOpenAndClose()
        Using calendar As New CFXCalendar(False, IO.Path.GetTempPath())
            Dim bt = SessionTests.SignedIn(calendar)
            Configure(bt, Setting("COMMLOT", "7"), New FxBRemotingClient.ConfigurationRow With {.Category = "COMMLOT", .Tag = "SPOTCLOSE", .Value = "3"})
            Dim open = NewSpotPosition(bt, 100000, 2.5)
            Dim closing As New CBTOpenPosition
            closing.ImportOpenOrder(NewClose(4), DirectCast(open, IBTOpenPosition), bt, Date.Today, 1, "USD")
            ' The overrides replace the configured 7 and 3 a lot: 2.5 x 2 lots and 4 x 2 lots.
            Assert.Equal(5.0, open.Fees, 10)
            Assert.Equal(8.0, closing.Fees, 10)
        End Using
    End Sub

    <Fact>
    Public Sub AnImportedOpenOrderGivesItsOrderTypeAndTimeInForce()
        Using calendar As New CFXCalendar(False, IO.Path.GetTempPath())
            Dim order = NewSpotOrder(Nothing)
            order.OrderType = BridgeTraderOrderType.Limit
            order.TimeInForce = BridgeTraderTimeInForce.ImmediateOrCancel
            Dim position As New CBTOpenPosition
            position.ImportOpenOrder(order, SessionTests.SignedIn(calendar), "EURUSD", Date.Today, 1.1, "USD", 100000, 0)
            Assert.Equal(BridgeTraderOrderType.Limit, position.OrderType)
            Assert.Equal(BridgeTraderTimeInForce.ImmediateOrCancel, position.TimeInForce)
        End Using
    End Sub

    <Fact>
    Public Sub AnImportedCloseGivesItsOrderTypeAndTimeInForce()
        Using calendar As New CFXCalendar(False, IO.Path.GetTempPath())
            Dim bt = SessionTests.SignedIn(calendar)
            Dim close = NewClose(Nothing)
            close.OrderType = BridgeTraderOrderType.Limit
            close.TimeInForce = BridgeTraderTimeInForce.FillOrKill
            Dim closing As New CBTOpenPosition
            closing.ImportOpenOrder(close, DirectCast(NewSpotPosition(bt, 100000), IBTOpenPosition), bt, Date.Today, 1, "USD")
            Assert.Equal(BridgeTraderOrderType.Limit, closing.OrderType)
            Assert.Equal(BridgeTraderTimeInForce.FillOrKill, closing.TimeInForce)
        End Using
    End Sub

    <Fact>
    Public Sub LimitAndStopTimeInForceReadBackAsSet()
        Dim position As New CBTOpenPosition
        position.LimitTimeInForce = BridgeTraderTimeInForce.ImmediateOrCancel
        position.StopTimeInForce = BridgeTraderTimeInForce.FillOrKill
        Assert.Equal(BridgeTraderTimeInForce.ImmediateOrCancel, position.LimitTimeInForce)
        Assert.Equal(BridgeTraderTimeInForce.FillOrKill, position.StopTimeInForce)
    End Sub

    Private Shared Function Setting(key As String, value As String) As FxBRemotingClient.ConfigurationRow
        Return New FxBRemotingClient.ConfigurationRow With {.Category = key, .Tag = "SPOTOPEN", .Value = value}
    End Function

    Friend Shared Sub Configure(bt As CBridgeTrader, ParamArray rows As FxBRemotingClient.ConfigurationRow())
        GetType(BTRemotingClient).GetField("m_configuration", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(bt.RemotingClient, New CConfiguration(rows))
    End Sub

    ''' <summary>A market close of 2 lots, with the commission override given (Nothing for none).</summary>
    Private Shared Function NewClose(commissionOverride As Double?) As IOrderClose
        Dim close As IOrderClose = New COrderClose
        close.Quantity = 2
        close.CommissionOverride = commissionOverride
        close.OrderType = BridgeTraderOrderType.Market
        close.TimeInForce = BridgeTraderTimeInForce.Day
        Return close
    End Function

    ''' <summary>A spot open of 2 lots EURUSD at 1.2, with the commission override given (Nothing for none).</summary>
    Private Shared Function NewSpotOrder(commissionOverride As Double?) As IOrderOpenSpot
        Dim order As IOrderOpenSpot = New COrderOpenSpot
        order.Symbol = "EURUSD"
        order.Quantity = 2
        order.PersonNumber = "1001"
        order.RequestedPrice = 1.2
        order.CommissionOverride = commissionOverride
        Return order
    End Function

    Private Shared Function NewSpotPosition(bt As IBridgeTrader, contractSize As Double, Optional commissionOverride As Double? = Nothing) As IBTPosition
        Dim position As New CBTOpenPosition
        position.ImportOpenOrder(NewSpotOrder(commissionOverride), bt, "EURUSD", Date.Today, 1.1, "USD", contractSize, 0)
        Return position
    End Function
End Class

''' <summary>
''' The what-if margin against the server stand-in: of new orders (as the margin calculator asks it), and of an account that
''' holds positions, where the margin booked for the product is taken off.
''' </summary>
Public Class AccountMarginTests
    Implements IClassFixture(Of ServerStandIn)

    Private ReadOnly mServer As ServerStandIn

    Public Sub New(server As ServerStandIn)
        mServer = server
    End Sub

    ''' <summary>The steps, signed in to the stand-in as the customer with the session's prices configured.</summary>
    Friend Shared Sub SignedIn(server As ServerStandIn, steps As Action(Of IBridgeTrader))
        Using calendar As New CFXCalendar(False, IO.Path.GetTempPath())
            Dim bt As IBridgeTrader = New CBridgeTrader(calendar)
            bt.Login(server.SiteUrl, "customer", "customer1")
            Try
                bt.ConfigureFxBRemote()
                steps(bt)
            Finally
                bt.Logout()
            End Try
        End Using
    End Sub

    ''' <summary>A market buy of EURUSD lots for the customer's account 1001, executed in the session given.</summary>
    Friend Shared Function MarketBuy(bt As IBridgeTrader, lots As Integer) As IOrders
        Dim buy As IOrderOpenSpot = New COrderOpenSpot
        buy.Symbol = "EURUSD"
        buy.PersonNumber = "1001"
        buy.Quantity = lots
        buy.BuyIndicator = BridgeTraderBuyIndicator.Buy
        buy.OrderType = BridgeTraderOrderType.Market
        Dim orders As IOrders = New COrdersIndependent
        orders.Add(buy)
        bt.Execute(orders)
        Return orders
    End Function

    <Fact>
    Public Sub NewOrdersGiveTheMarginOfTheWorstScenario()
        SignedIn(mServer,
            Sub(bt)
                Dim spot As IOrderOpenSpot = New COrderOpenSpot
                spot.Symbol = "EURUSD"
                spot.PersonNumber = "1001"
                spot.Quantity = 1
                spot.BuyIndicator = BridgeTraderBuyIndicator.Buy
                Dim account As IBTAccount = bt.Accounts.GetAccount("1001")
                ' 1 lot of 100000 bought at 1.1 loses 2200 when the price falls by the 2% margin percent.
                Assert.Equal(2200.0, account.EstimatedBalanceInfo("1001", New ArrayList From {spot}, True, 1.1).MarginAdjustment, 2)

                ' A sold put at 1.1 loses with the spot when the price falls, less its premium.
                Dim put As IOrderOpenOption = New COrderOpenOption
                put.Symbol = "EURUSD"
                put.PersonNumber = "1001"
                put.Quantity = 1
                put.BuyIndicator = BridgeTraderBuyIndicator.Sell
                put.OptionType = BridgeTraderOptionType.Put
                put.Strike = 1.1
                ' A month on, a weekend moved to the Monday after: the price settings refuse a weekend expiry.
                put.ExpireDate = Weekday(Date.UtcNow.Date.AddDays(30))
                Assert.InRange(account.EstimatedBalanceInfo("1001", New ArrayList From {spot, put}, True, 1.1).MarginAdjustment, 3000.0, 4400.0)
            End Sub)
    End Sub

    ''' <summary>The close ticket's margin preview (PTTicketTabManager.UpdateMarginSummary with a close order): closing all of it frees the margin in use.</summary>
    <Fact>
    Public Sub ClosingAPositionFreesTheProductsBookedMargin()
        SignedIn(mServer,
            Sub(bt)
                Dim orders As IOrders = MarketBuy(bt, 2)
                Dim account As IBTAccount = bt.Accounts.GetAccount("1001")
                Dim close As IOrderClose = New COrderClose
                close.OpenTransactionNumber = orders(0).ExecutionResult.TransactionNumber
                close.Quantity = 2
                close.OrderType = BridgeTraderOrderType.Market
                close.TimeInForce = BridgeTraderTimeInForce.Day
                ' Both are read in an update, on the account's reload thread: a reload that the buy's pushes queue, at a later
                ' price, comes after them, not between.
                Dim read As Double() = Nothing
                AddHandler account.AccountUpdate, Sub(e) read = {account.BalanceInfo("1001").InitialMargin, account.EstimatedBalanceInfo("1001", New ArrayList From {close}, True).MarginAdjustment}
                account.Reload()
                Assert.True(Threading.SpinWait.SpinUntil(Function() read IsNot Nothing, 20000), "no account update")

                ' The account holds EURUSD only, so its margin in use is EURUSD's.
                Dim margins As Double() = read
                Dim booked As Double = margins(0)
                Assert.True(booked > 0)
                Assert.Equal(-booked, margins(1), 2)
            End Sub)
    End Sub

    ''' <summary>A positions report whose first row of the product is a position (order number not 0) carrying the product's margin.</summary>
    <Fact>
    Public Sub APositionRowBooksItsProductsMargin()
        SignedIn(mServer,
            Sub(bt)
                Dim account As CBTAccount = DirectCast(bt.Accounts.GetAccount("1001"), CBTAccount)
                account.ImportXml("<queryresults><row><AccountNumber>1001</AccountNumber><Product>EURUSD</Product><OrderNumber>11</OrderNumber><buyInd>BUY</buyInd>" &
                    "<Quantity>2</Quantity><ContractSize>100000</ContractSize><Filled>1.1</Filled><txn_type>0</txn_type><openind>1</openind><processedind>2</processedind>" &
                    "<value_currency>USD</value_currency><product_margin>500</product_margin></row></queryresults>", True, Nothing)
                Dim close As IOrderClose = New COrderClose
                close.OpenTransactionNumber = 11
                close.Quantity = 2
                close.OrderType = BridgeTraderOrderType.Market
                close.TimeInForce = BridgeTraderTimeInForce.Day
                ' Closing all of it frees the 500 booked.
                Assert.Equal(-500.0, account.EstimatedBalanceInfo("1001", New ArrayList From {close}, True).MarginAdjustment, 2)
            End Sub)
    End Sub
End Class
