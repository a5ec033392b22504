Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports BridgeTraderInterfaces
Imports Models.Application
Imports ProTrader.Base
Imports ProTrader.Controls
Imports ProTrader.Forms
Imports ProTrader.workspace
Imports Xunit

''' <summary>
''' The order windows' steps against the server stand-in. PTFormOrder, PTFormGroupOrder, PTFormOpenPositions and
''' PTFormClosedCancelledPositions can't be made under Mono (their account selector and combos hold Models.PTListItem,
''' whose WPF TextAlignment property Mono can't load), nor can the WPF ticket; the tests make the calls those windows make.
''' </summary>
Public MustInherit Class OrderWindows
    ''' <summary>Runs one of PTOrder's calls as the order windows make it (async) and returns the status it raises.</summary>
    Protected Shared Function Placed(app As PTApplication, send As Action(Of PTOrder)) As PTOrder.BTLPlaceOrderStatusEventArgs
        Dim status As PTOrder.BTLPlaceOrderStatusEventArgs = Nothing
        Using done As New ManualResetEvent(False), order As New PTOrder(app)
            AddHandler order.BTLPlaceOrderStatus, Sub(s, e)
                                                      status = e
                                                      done.Set()
                                                  End Sub
            send(order)
            Assert.True(done.WaitOne(30000), "no order status")
        End Using
        Assert.True(String.IsNullOrEmpty(status.ExceptionMessage), status.ExceptionMessage)
        Return status
    End Function

    ''' <summary>The account reloaded, as a window holds it after its Update.</summary>
    Protected Shared Function Reloaded(app As PTApplication, accountNumber As String) As IBTAccount
        Dim account As IBTAccount = app.bridgeTrader.Accounts.GetAccount(accountNumber)
        Using done As New ManualResetEvent(False)
            Dim handler As AccountUpdateHandler = Sub(e) done.Set()
            AddHandler account.AccountUpdate, handler
            account.Reload()
            Assert.True(done.WaitOne(20000), "no account update")
            RemoveHandler account.AccountUpdate, handler
        End Using
        Return account
    End Function

    ''' <summary>A market spot order as PTFormOrder.ProcessOrderForm sends it for one account; its transaction number.</summary>
    Protected Shared Function SpotPosition(app As PTApplication, qty As Long) As Long
        Dim status = Placed(app, Sub(o) o.OpenOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.Market, CType(0, BridgeTraderTimeInForce), "EURUSD", 0, qty,
                                                    CLng(app.bridgeTrader.UserID), 0, BridgeTraderOptionType.Call, DateSerial(1990, 1, 1), -1, -1, Nothing,
                                                    BridgeTraderTimeInForce.GoodForSession, 0, BridgeTraderTimeInForce.GoodForSession, 0,
                                                    New PTOrder.extraDataParams(PTOrder.orderMethods.winform_ticket), FxBPricesInterfaces.HedgeType.NOT_USED, True))
        Assert.True(status.Orders(0).ExecutionResult.Success)
        Return CLng(status.Orders(0).ExecutionResult.TransactionNumber)
    End Function

    ''' <summary>Calls a window's private member, for a window Mono can't construct.</summary>
    Protected Shared Function Run(target As Object, name As String, ParamArray args As Object()) As Object
        Dim type As Type = If(TryCast(target, Type), target.GetType())
        Return type.GetMethod(name, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic).Invoke(If(TypeOf target Is Type, Nothing, target), args)
    End Function

    ''' <summary>What a PTForm reads from Main at construction: strings and an empty workspace (PTWorkspace's constructor pushes WPF styles).</summary>
    Protected Shared Sub FormsReady()
        If ProTrader.Main.Main.workspace IsNot Nothing Then Return
        ProTrader.Main.Main.config = New ProTrader.config.PTConfiguration
        ProTrader.Main.Main.currentCulture = New Globalization.CultureInfo(ProTrader.Main.Main.config.parameters.language, False)
        ProTrader.Main.Main.Strings = New CybeBex.Strings.PTStrings(ProTrader.Main.Main.config.parameters.language)
        Dim content As New PTWorkspace.PersistentWorkspace With {.mainGroup = New PTWorkspaceWindowGroup, .styles = New PTWorkspaceStyles}
        For Each section As FieldInfo In GetType(PTWorkspaceStyles).GetFields().Where(Function(f) GetType(IPTStyle).IsAssignableFrom(f.FieldType))
            section.SetValue(content.styles, Activator.CreateInstance(section.FieldType))
            CType(section.GetValue(content.styles), IPTStyle).Reset()
        Next
        Dim ws As PTWorkspace = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(PTWorkspace)), PTWorkspace)
        GetType(PTWorkspace).GetField("mPersistentWorkSpace", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(ws, content)
        ProTrader.Main.Main.workspace = ws
    End Sub
End Class

<Collection("ProTrader signed in")>
Public Class OrderWindowsTests
    Inherits OrderWindows
    Private ReadOnly mApp As SignedInProTrader

    Public Sub New(app As SignedInProTrader)
        mApp = app
    End Sub

    ''' <summary>
    ''' Job 10: the types PTFormOrder.FillOrderTypeCombo and FillExtCombos offer from PRODUCT_SETTINGS/ALLOW_POSITION_TYPES,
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
        Dim status = Placed(mApp.App, Sub(o) o.OpenOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.Stop, BridgeTraderTimeInForce.GoodUntilCancel, "EURUSD", Math.Round(ask + 0.01, 5), 4,
                                                         CLng(bt.UserID), 0, BridgeTraderOptionType.Call, DateSerial(1990, 1, 1), -1, -1, Nothing,
                                                         BridgeTraderTimeInForce.GoodForSession, 0, BridgeTraderTimeInForce.GoodForSession, 0,
                                                         New PTOrder.extraDataParams(PTOrder.orderMethods.winform_ticket), FxBPricesInterfaces.HedgeType.NOT_USED, True))
        Dim result As IOrderResult = status.Orders(0).ExecutionResult
        Assert.True(result.Success, result.ExceptionMessage)
        Dim pending As IBTOpenPosition = Reloaded(mApp.App, bt.UserID).OpenPosition(CLng(result.TransactionNumber))
        Assert.True(pending.isPending)
        Assert.Equal(BridgeTraderOrderType.Stop, pending.OrderType())
        Assert.Equal(4L, pending.Quantity)
    End Sub

    ''' <summary>
    ''' Job 11: the ticket's RFQ (PTTicketMultilegOptionsTabManager.DealableRequestChanged): the legs GetMultilegOrderInputData
    ''' builds go to QuoteRequest; QuoteResponseReceived takes the answer only when dealable and tradeable, and
    ''' SubmitQuoteOrder executes the quoted orders (ProcessMultilegOrder's ExecuteAsync).
    ''' </summary>
    <Fact>
    Public Sub TheTicketsQuoteRequestIsAnsweredTradeableAndTrades()
        Dim bt As IBridgeTrader = mApp.App.bridgeTrader
        ' One call leg as GetMultilegOrderInputData builds it (its delta passed where the builder takes the strike).
        Dim request As IOrders = New COrdersIndependent()
        request.Add(ApplicationModel.OrderBuilderInstance().GetOpenOptionOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.Market, BridgeTraderTimeInForce.GFD, "EURUSD",
                                                                         0.01, 2, CInt(bt.UserID), 0.5, BridgeTraderOptionType.Call, Date.Today.AddDays(30), -1.0, FxBPricesInterfaces.HedgeType.NONE))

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
                Assert.True(leg.RequestedPrice > 0 AndAlso leg.RequestedPrice <> 0.01)

                bt.ExecuteAsync(quote.Orders)
                Assert.True(done.WaitOne(30000), "no execution status")
            Finally
                RemoveHandler bt.QuoteResponse, onQuote
                RemoveHandler bt.ExecutionStatus, onExecuted
            End Try
        End Using
        Dim result As IOrderResult = executed.Orders(0).ExecutionResult
        Assert.True(result.Success, result.ExceptionMessage)
        Assert.Equal(2L, Reloaded(mApp.App, bt.UserID).OpenPosition(CLng(result.TransactionNumber)).Quantity)
    End Sub

    ''' <summary>
    ''' Job 14: a position closed by PTFormOpenPositions' close-selected handler: the row its builder makes (the hidden pos
    ''' column the handler reads, the price cells, and HasSymbolForUpdate on the row's product), the market close
    ''' createCloseOrder makes, and the PTFormOrderResult window openOrderResultsForm shows, which sends it.
    ''' </summary>
    <Fact>
    Public Sub APositionClosesFromTheOpenPositionsWindow()
        FormsReady()
        Dim txn As Long = SpotPosition(mApp.App, 3)
        Dim positions As ArrayList = Reloaded(mApp.App, mApp.App.bridgeTrader.UserID).OpenPositions()
        Dim window As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(PTFormOpenPositions))
        Dim row As PTGridRow = CType(Run(window, "rowData", positions.Cast(Of IBTOpenPosition).Single(Function(p) p.OrderNumber = txn)), PTGridRow)
        Dim pos As IBTOpenPosition = DirectCast(DirectCast(row("pos"), PTGridCell).Value, IBTOpenPosition)
        Assert.Equal(txn, pos.OrderNumber)

        ' The price ticks reach the row: its product is the long name a price's symbol carries.
        GetType(PTFormOpenPositions).GetField("mAccountLock", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(window, New Object)
        GetType(PTFormOpenPositions).GetField("mOpenPositions", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(window, positions)
        Dim symbol As FxBPricesInterfaces.ISymbol = Enumerable.Range(1, ApplicationModel.SymbolsCompany.Count).Select(Function(i) ApplicationModel.SymbolsCompany.Item(i)).Single(Function(s) s.Symbol = "EURUSD")
        Assert.True(CBool(Run(window, "HasSymbolForUpdate", symbol)))
        Dim prices As PTGridRow = CType(Run(window, "rowPriceData", pos, Nothing), PTGridRow)
        Assert.All({"col.offset", "col.net", "col.unrealised.pl"}, Sub(c) Assert.IsType(Of Double)(CType(prices(c), PTGridCell).Value))
        Assert.NotEqual(0.0, CDbl(CType(prices("col.offset"), PTGridCell).Value))

        Dim orders As IOrders = New COrdersClose
        orders.Add(CType(Run(GetType(PTFormOpenPositions), "createCloseOrder", pos), IOrder))
        Using result As New PTFormOrderResult(False, False, orders, False, PTOrder.orderMethods.openpos_grid, Nothing)
            result.Show()
            Dim deadline As Date = Date.UtcNow.AddSeconds(30)
            Do While result.PTOrderResultGrid.Rows(0).Cells("col.order.number").Value Is Nothing AndAlso Date.UtcNow < deadline
                Application.DoEvents()
                Thread.Sleep(50)
            Loop
            Assert.NotNull(result.PTOrderResultGrid.Rows(0).Cells("col.price").Value)
        End Using
        Assert.Null(Reloaded(mApp.App, mApp.App.bridgeTrader.UserID).OpenPosition(txn))
    End Sub

    ''' <summary>
    ''' Job 15: PTFormClosedCancelledPositions "after" a date: GetClosedPositions asks for AllNewerThanDate from the
    ''' picker's date, and createRows keeps the rows dated after it.
    ''' </summary>
    <Fact>
    Public Sub ClosedPositionsAfterADateHoldTheNewerCloses()
        Dim txn As Long = SpotPosition(mApp.App, 5)
        Dim closed = Placed(mApp.App, Sub(o) o.CloseOrder(txn, "EURUSD", BridgeTraderOrderType.Market, CType(0, BridgeTraderTimeInForce), 0, 5, -1, -1, Nothing,
                                                          New PTOrder.extraDataParams(PTOrder.orderMethods.winform_ticket), True))
        Assert.True(closed.Orders(0).ExecutionResult.Success)
        Dim account As IBTAccount = Reloaded(mApp.App, mApp.App.bridgeTrader.UserID)
        Dim picked As Date = Date.Today.AddDays(-1)
        Dim rows = account.ClosedCancelledPositions(picked, BridgeTraderReportCoverages.AllNewerThanDate).Cast(Of IBTPosition).
            Where(Function(p) p.OrderNumber <> 0 AndAlso ProTrader.Utilities.Conversion.CompareDates(p.OrderDate, picked) > 0).ToList()
        Dim close As IBTPosition = Assert.Single(rows, Function(p) p.PositionNumber = txn)
        Assert.Equal(5L, close.Quantity)
    End Sub
End Class

''' <summary>A dealer signed in to a stand-in of its own: a group order's positions stay out of the shared dealer fixture's accounts.</summary>
<CollectionDefinition("Group order dealer")>
Public Class GroupOrderDealerCollection
    Implements ICollectionFixture(Of SignedInDealer)
End Class

<Collection("Group order dealer")>
Public Class GroupOrderWindowTests
    Inherits OrderWindows
    Private ReadOnly mApp As SignedInDealer

    Public Sub New(app As SignedInDealer)
        mApp = app
    End Sub

    ''' <summary>
    ''' Job 10: PTFormGroupOrder lists the balances of the account its office number names (one row per account) and
    ''' sends one order per row with a size, under the dealer's group number (ProcessOrderForm with GetOrderInputs).
    ''' </summary>
    <Fact>
    Public Sub AGroupOrderReachesEachAccountOfTheGroup()
        Dim app As PTApplication = mApp.App
        PTUser.currentUser.SetFrom(app.bridgeTrader, False)
        Dim rows As List(Of String) = Reloaded(app, PTUser.currentUser.officeNumber).Balances().Cast(Of IBTAccountBalanceInfo).Select(Function(b) b.AccountNumber).ToList()
        Assert.Equal({"1001", "1002", "2001"}, rows.OrderBy(Function(a) a))
        Dim group As Integer = app.GroupNumber()
        Assert.True(group > 0)

        Dim inputs As List(Of PTOrder.orderInputs) = rows.Select(Function(a) New PTOrder.orderInputs With {.person_number = CLng(a), .qty = 2, .symbol = "EURUSD"}).ToList()
        Dim status = Placed(app, Sub(o) o.OpenOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.Market, CType(0, BridgeTraderTimeInForce), "EURUSD", 0, 2, 0, 0,
                                                    BridgeTraderOptionType.Call, DateSerial(1990, 1, 1), -1, group, inputs,
                                                    BridgeTraderTimeInForce.GoodForSession, 0, BridgeTraderTimeInForce.GoodForSession, 0,
                                                    New PTOrder.extraDataParams(PTOrder.orderMethods.group_ticket), FxBPricesInterfaces.HedgeType.NOT_USED, True))
        Assert.IsAssignableFrom(Of IOrdersGroupOpen)(status.Orders)
        Dim reached = status.Orders.Cast(Of IOrder).Select(Function(o) o.ExecutionResult).ToList()
        Assert.All(reached, Sub(r) Assert.True(r.Success, r.ExceptionMessage))
        Assert.Equal(rows.OrderBy(Function(a) a), reached.Select(Function(r) r.PersonNumber.ToString()).OrderBy(Function(a) a))
    End Sub
End Class
