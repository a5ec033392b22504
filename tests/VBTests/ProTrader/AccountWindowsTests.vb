Imports System.Reflection
Imports System.Windows.Forms
Imports BridgeTraderInterfaces
Imports ProTrader.Base
Imports ProTrader.Controls
Imports ProTrader.Forms
Imports ProTrader.workspace
Imports Xunit

''' <summary>
''' The account windows (jobs 12, 13, 16) against the server stand-in, opened as PTFormMain's toolstrip items open them
''' (PTFormMain docks them in its workspace; here each is shown on its own). Main's workspace is the one Main.Main
''' loads, left unconstructed (its constructor pushes styles into WPF views) and given its content.
''' </summary>
Public MustInherit Class AccountWindows
    ''' <summary>Main's strings, configuration, workspace and current user, as Main.Main and PTApplication.Login set them.</summary>
    Protected Shared Sub SetUpMain(app As SignedInProTrader)
        ProTrader.Main.Main.config = New ProTrader.config.PTConfiguration
        ' Main.SetLanguage's steps before its WPF command texts (PresentationCore doesn't load under Mono).
        ProTrader.Main.Main.currentCulture = Globalization.CultureInfo.InvariantCulture
        ProTrader.Main.Main.Strings = New CybeBex.Strings.PTStrings(ProTrader.Main.Main.config.parameters.language)
        Models.Application.ApplicationModel.ResourceStrings = ProTrader.Main.Main.Strings
        Models.MainReferences.Strings = ProTrader.Main.Main.Strings
        Dim content As New PTWorkspace.PersistentWorkspace With {.version = 2, .revision = 1, .mainGroup = New PTWorkspaceWindowGroup,
            .styles = New PTWorkspaceStyles, .preferencesForm = New PTWorkspaceWindow, .priceAlert = New PTWorkspacePriceAlerts, .workspaceDockLayout = New PTWorkspaceDockLayout}
        For Each section As FieldInfo In GetType(PTWorkspaceStyles).GetFields().Where(Function(f) GetType(IPTStyle).IsAssignableFrom(f.FieldType))
            If section.GetValue(content.styles) Is Nothing Then section.SetValue(content.styles, Activator.CreateInstance(section.FieldType))
            CType(section.GetValue(content.styles), IPTStyle).Reset()
        Next
        Dim ws As PTWorkspace = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(PTWorkspace)), PTWorkspace)
        GetType(PTWorkspace).GetField("mPersistentWorkSpace", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(ws, content)
        ProTrader.Main.Main.workspace = ws
        PTUser.currentUser.SetFrom(app.App.bridgeTrader, False)
    End Sub

    ''' <summary>A market buy of EURUSD lots (spot, or an at-the-money option a month out) for the account, placed as the order windows place it (PTOrder).</summary>
    Protected Shared Function Buy(app As PTApplication, account As Long, lots As Long, Optional putOrCall As BridgeTraderOptionType = BridgeTraderOptionType.otSpot) As IOrderResult
        Dim status As PTOrder.BTLPlaceOrderStatusEventArgs = Nothing
        Dim expiry As Date = Date.Today.AddDays(30)
        Do While expiry.DayOfWeek = DayOfWeek.Saturday OrElse expiry.DayOfWeek = DayOfWeek.Sunday
            expiry = expiry.AddDays(1)
        Loop
        Dim strike As Double = If(putOrCall = BridgeTraderOptionType.otSpot, 0, Math.Round(Models.Application.ApplicationModel.FxbRemoteCurrent.CompanyPrices("EURUSD").Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.Ask), 3))
        Using done As New Threading.ManualResetEvent(False), order As New PTOrder(app)
            AddHandler order.BTLPlaceOrderStatus, Sub(s, e)
                                                      status = e
                                                      done.Set()
                                                  End Sub
            order.OpenOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.Market, BridgeTraderTimeInForce.Day, "EURUSD", 0, lots, account, strike, putOrCall, expiry, -1,
                            New PTOrder.extraDataParams(PTOrder.orderMethods.spot_ticket), FxBPricesInterfaces.HedgeType.NOT_USED, PTApplication.ASYNC_ORDER_PROCESSING)
            Assert.True(WaitPumping(Function() done.WaitOne(0), 30), "no order status")
        End Using
        Assert.True(String.IsNullOrEmpty(status.ExceptionMessage), status.ExceptionMessage)
        Dim result As IOrderResult = status.Orders(0).ExecutionResult
        Assert.True(result.Success, result.ExceptionMessage)
        Return result
    End Function

    ''' <summary>Pumps the windows' messages until the condition holds or the time is up.</summary>
    Protected Shared Function WaitPumping(condition As Func(Of Boolean), Optional seconds As Integer = 20) As Boolean
        Dim deadline As Date = Date.UtcNow.AddSeconds(seconds)
        Do Until condition() OrElse Date.UtcNow > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Return condition()
    End Function

    ''' <summary>The account reloaded as the account windows' Update button reloads it; True once its Update came.</summary>
    Protected Shared Function Reload(account As IBTAccount) As Boolean
        Dim updated As Boolean = False
        Dim handler As AccountUpdateHandler = Sub(e) updated = True
        AddHandler account.AccountUpdate, handler
        Try
            account.Reload()
            Return WaitPumping(Function() updated)
        Finally
            RemoveHandler account.AccountUpdate, handler
        End Try
    End Function

    ''' <summary>The values of the grid's row whose column holds the value, or Nothing.</summary>
    Protected Shared Function GridRow(view As PTGridDEView, column As String, value As Object) As Dictionary(Of String, Object)
        Return view.DataQueryRows("").Cast(Of PTGridRow)().Select(Function(r) r.ToDictionary(Function(c) c.Key, Function(c) c.Value.Value)).
            FirstOrDefault(Function(r) Equals(r(column), value))
    End Function
End Class

<Collection("ProTrader signed in")>
Public Class AccountWindowsTests
    Inherits AccountWindows
    Private ReadOnly mApp As SignedInProTrader

    Public Sub New(app As SignedInProTrader)
        mApp = app
        SetUpMain(app)
    End Sub

    ''' <summary>
    ''' Job 12. PTFormAccounts can't be built under Mono: its account selector's list items (Models.PTListItem) carry a WPF
    ''' TextAlignment. So this goes through the calls its Update button and UpdateRows make: the user's account reloaded,
    ''' Balances, and each balance's account, balance, required margin and cash excess.
    ''' </summary>
    <Fact>
    Public Sub AnAccountsBalanceAndMarginAfterAFill()
        Buy(mApp.App, CLng(PTUser.currentUser.ID), 2)
        Dim account As IBTAccount = mApp.App.bridgeTrader.Accounts.GetAccount(PTUser.currentUser.ID)
        Assert.True(Reload(account), "no account update")

        Dim b As IBTAccountBalanceInfo = Assert.Single(account.Balances().Cast(Of IBTAccountBalanceInfo)())
        ' What the stand-in holds: its balance report, read after the positions.
        Dim report As XElement = XElement.Parse(CType(mApp.App.bridgeTrader.RemotingClient, BTRemotingClient).RunReport("BALANCE", PTUser.currentUser.ID, "", "", BridgeTraderReportFormats.Xml)).Element("row")
        Dim margin As Double = CDbl(report.Element("TotalInitialMargin").Value)
        Assert.Equal(PTUser.currentUser.ID, b.AccountNumber)
        Assert.Equal(CDbl(report.Element("EndBalance").Value), b.EndBalance)
        Assert.True(margin > 0)
        ' Prices move between the two reports; the margin follows the mid price.
        Assert.InRange(b.InitialMargin, margin * 0.995, margin * 1.005)
        Assert.Equal(Math.Round(b.EndBalance - b.InitialMargin, 2), b.CashExcess)
    End Sub
End Class

<Collection("ProTrader dealer signed in")>
Public Class DealerAccountWindowsTests
    Inherits AccountWindows
    Private ReadOnly mApp As SignedInDealer

    Public Sub New(app As SignedInDealer)
        mApp = app
        SetUpMain(app)
    End Sub

    ''' <summary>
    ''' Job 13. The dealer summaries, opened from the dealer toolstrip, hold a customer's spot and option buys placed by
    ''' the dealer for that account, on the dealer's side: the customer's buy is the dealer's short.
    ''' </summary>
    <Fact>
    Public Sub TheDealerSummariesHoldACustomersDeals()
        ' The dealer toolstrip shows as PTFormMain.BuildToolStrips decides: a dealer whose report category holds report 39.
        Dim reports As New PTReports(mApp.App)
        reports.FetchReports()
        Assert.True(PTUser.currentUser.isDealer AndAlso reports.dealerSummaryIsAvailable, "no dealer toolstrip")
        Using cash As New PTFormDealerCashSummary(False, True), options As New PTFormDealerOptionSummary(False, True)
            cash.Show()
            options.Show()
            Dim shortQty = Function() CDbl(If(GridRow(cash.PTDealerCashSummaryGridView, "col.product", "EUR/USD")?("col.short.total.qty"), 0.0))
            Dim netOptions = Function() CDbl(If(GridRow(options.PTDealerOptionSummaryGridView, "col.product", "EUR/USD")?("col.net.qty"), 0.0))
            Dim account As IBTAccount = mApp.App.bridgeTrader.Accounts.GetAccount(PTUser.currentUser.ID)
            Assert.True(Reload(account), "no account update")
            Dim shortBefore As Double = shortQty(), netBefore As Double = netOptions()

            Buy(mApp.App, 1001, 2)
            Buy(mApp.App, 1001, 1, BridgeTraderOptionType.Call_)
            Assert.True(Reload(account), "no account update")
            Assert.True(WaitPumping(Function() shortQty() = shortBefore + 200000 AndAlso netOptions() = netBefore - 100000),
                        String.Format("cash short {0} -> {1}, options net {2} -> {3}", shortBefore, shortQty(), netBefore, netOptions()))
            Assert.Equal("USD", GridRow(cash.PTDealerCashSummaryGridView, "col.product", "EUR/USD")("col.currency"))
        End Using
    End Sub

    ''' <summary>
    ''' PTFormAccounts opened by the dealer (its Update button's and UpdateRows' calls, as for job 12): one balance per
    ''' account the dealer sees, each with that account's own balance, an account without positions too.
    ''' </summary>
    <Fact>
    Public Sub EveryAccountHasItsOwnBalanceWithOrWithoutPositions()
        Dim account As IBTAccount = mApp.App.bridgeTrader.Accounts.GetAccount(PTUser.currentUser.ID)
        Assert.True(Reload(account), "no account update")
        Dim balances = account.Balances().Cast(Of IBTAccountBalanceInfo)().ToDictionary(Function(b) b.AccountNumber, Function(b) b.EndBalance)
        Dim report = XElement.Parse(CType(mApp.App.bridgeTrader.RemotingClient, BTRemotingClient).RunReport("BALANCE", "", "", "", BridgeTraderReportFormats.Xml)).Elements("row").
            ToDictionary(Function(r) r.Element("AccountNumber").Value, Function(r) CDbl(r.Element("EndBalance").Value))
        Assert.Equal(report.OrderBy(Function(a) a.Key), balances.OrderBy(Function(a) a.Key))
        Dim traded As New HashSet(Of String)(account.OpenPositions().Cast(Of IBTOpenPosition)().Where(Function(p) p.OrderNumber <> 0).Select(Function(p) p.AccountNumber))
        Assert.Contains(balances.Keys, Function(a) Not traded.Contains(a))
    End Sub

    ''' <summary>
    ''' Job 16. The deal feed, opened from the deal flow toolstrip, gets a row for a deal the stand-in pushes: the
    ''' application's transaction listing is wired to DealCreated and started as CreateBridgeTraderObject and Login do.
    ''' </summary>
    <Fact>
    Public Sub ADealPushedByTheServerBecomesADealRow()
        ' The deal flow toolstrip shows as PTFormMain.BuildToolStrips decides: a dealer whose report category holds report 38.
        Dim reports As New PTReports(mApp.App)
        reports.FetchReports()
        Assert.True(PTUser.currentUser.isDealer AndAlso reports.transactionListingIsAvailable, "no deal flow toolstrip")
        Dim listing As New PTTransactionListing(mApp.App)
        mApp.App.transactionListing = listing
        AddHandler mApp.App.bridgeTrader.RemotingClient.DealCreated, AddressOf listing.DealCreated
        listing.StartDealFlow()
        Try
            Using feed As New PTFormTransListing(False, True)
                feed.Show()
                ' The form's first timer tick fills the grid and subscribes it to the listing.
                Assert.True(WaitPumping(Function() feed.Timer.Interval = 1000), "the deal feed didn't start")
                Dim deal As IOrderResult = Buy(mApp.App, 1001, 3)
                Dim row As Dictionary(Of String, Object) = Nothing
                Assert.True(WaitPumping(Function()
                                            row = GridRow(feed.PtGridView, "col.order", CDbl(deal.TransactionNumber))
                                            Return row IsNot Nothing
                                        End Function), "no row for the deal")
                Assert.Equal("EUR/USD", row("col.product"))
                Assert.Equal(3.0, CDbl(row("col.quantity")))
                Assert.Equal("lbl.order.buy", row("col.buy.or.sell"))
                Assert.Equal(1001.0, CDbl(row("col.customer.number")))
                Assert.Equal("lbl.processed", row("col.status"))
            End Using
        Finally
            RemoveHandler mApp.App.bridgeTrader.RemotingClient.DealCreated, AddressOf listing.DealCreated
            listing.Dispose()
        End Try
    End Sub
End Class
