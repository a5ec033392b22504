Imports BridgeTraderInterfaces
Imports ProTrader.Base
Imports ProTrader.Controls
Imports ProTrader.Forms
Imports Xunit

''' <summary>
''' The account windows (balances, dealer summaries, deal feed) against the server stand-in, opened as PTFormMain's toolstrip items open them
''' (PTFormMain docks them in its workspace; here each is shown on its own), over the signed-in fixtures.
''' </summary>
Public MustInherit Class AccountWindows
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
    End Sub

    ''' <summary>
    ''' PTFormAccounts can't be built under Mono: its account selector's list items (Models.PTListItem) carry a WPF
    ''' TextAlignment. So this goes through the calls its Update button and UpdateRows make: the user's account reloaded,
    ''' Balances, and each balance's account, balance, required margin and cash excess.
    ''' </summary>
    <Fact>
    Public Sub AnAccountsBalanceAndMarginAfterAFill()
        Buy(mApp.App, CLng(PTUser.currentUser.ID), 2)
        Dim account As IBTAccount = Reloaded(mApp.App, PTUser.currentUser.ID)

        Dim b As IBTAccountBalanceInfo = Assert.Single(account.Balances().Cast(Of IBTAccountBalanceInfo)())
        ' What the stand-in holds: its balance report, read after the positions.
        Dim report As XElement = XElement.Parse(CType(mApp.App.bridgeTrader.RemotingClient, BTRemotingClient).RunReport("BALANCE", PTUser.currentUser.ID, "", "", BridgeTraderReportFormats.Xml)).Element("row")
        Dim margin As Double = CDbl(report.Element("TotalInitialMargin"))
        Assert.Equal(PTUser.currentUser.ID, b.AccountNumber)
        ' (Amounts are compared to 1E-9: Mono's rounding to cents can be off in the 11th decimal.)
        Assert.Equal(CDbl(report.Element("EndBalance")), b.EndBalance, 0.000000001)
        Assert.True(margin > 0)
        ' Prices move between the two reports; the margin follows the mid price.
        Assert.InRange(b.InitialMargin, margin * 0.995, margin * 1.005)
        Assert.Equal(Math.Round(b.EndBalance - b.InitialMargin, 2), b.CashExcess, 0.000000001)
    End Sub
End Class

<Collection("ProTrader dealer signed in")>
Public Class DealerAccountWindowsTests
    Inherits AccountWindows
    Private ReadOnly mApp As SignedInDealer

    Public Sub New(app As SignedInDealer)
        mApp = app
    End Sub

    ''' <summary>
    ''' The dealer summaries, opened from the dealer toolstrip, hold a customer's spot and option buys placed by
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
            Reloaded(mApp.App, PTUser.currentUser.ID)
            Dim shortBefore As Double = shortQty(), netBefore As Double = netOptions()

            Buy(mApp.App, 1001, 2)
            Buy(mApp.App, 1001, 1, BridgeTraderOptionType.Call_, Math.Round(Models.Application.ApplicationModel.FxbRemoteCurrent.CompanyPrices("EURUSD").Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.Ask), 3))
            Reloaded(mApp.App, PTUser.currentUser.ID)
            Assert.True(WaitFor(Function() shortQty() = shortBefore + 200000 AndAlso netOptions() = netBefore - 100000),
                        String.Format("cash short {0} -> {1}, options net {2} -> {3}", shortBefore, shortQty(), netBefore, netOptions()))
            Assert.Equal("USD", GridRow(cash.PTDealerCashSummaryGridView, "col.product", "EUR/USD")("col.currency"))
        End Using
    End Sub

    ''' <summary>
    ''' The dealer's account, loaded once, follows a customer's market buy placed in the customer's own session: the
    ''' server's pushes have it reload, and the account windows' Update comes with the new position, no Reload of the test's.
    ''' </summary>
    <Fact>
    Public Sub TheAccountFollowsABuyPlacedInAnotherSession()
        Dim account As IBTAccount = mApp.App.bridgeTrader.Accounts.GetAccount(PTUser.currentUser.ID)
        account.OpenPositions()
        Assert.True(WaitFor(Function() CBool(Member(account, "m_blnReloadedOnce"))), "the account was not loaded")
        Dim held As New Concurrent.ConcurrentDictionary(Of Long, Boolean)
        Dim handler As AccountUpdateHandler = Sub(e) account.OpenPositions().Cast(Of IBTOpenPosition)().ToList().ForEach(Sub(p) held(p.OrderNumber) = True)
        AddHandler account.Update, handler
        Try
            AccountMarginTests.SignedIn(mApp.Server,
                Sub(customer)
                    Dim txn As Long = CLng(AccountMarginTests.MarketBuy(customer, 2)(0).ExecutionResult.TransactionNumber)
                    Assert.True(WaitFor(Function() held.ContainsKey(txn)), "no update with the new position")
                End Sub)
        Finally
            RemoveHandler account.Update, handler
        End Try
    End Sub

    ''' <summary>
    ''' PTFormAccounts opened by the dealer (its Update button's and UpdateRows' calls, as for the user's balances): one balance per
    ''' account the dealer sees, each with that account's own balance, an account without positions too.
    ''' </summary>
    <Fact>
    Public Sub EveryAccountHasItsOwnBalanceWithOrWithoutPositions()
        Dim account As IBTAccount = Reloaded(mApp.App, PTUser.currentUser.ID)
        Dim balances = account.Balances().Cast(Of IBTAccountBalanceInfo)().ToDictionary(Function(b) b.AccountNumber, Function(b) b.EndBalance)
        Dim report = XElement.Parse(CType(mApp.App.bridgeTrader.RemotingClient, BTRemotingClient).RunReport("BALANCE", "", "", "", BridgeTraderReportFormats.Xml)).Elements("row").
            ToDictionary(Function(r) r.Element("AccountNumber").Value, Function(r) CDbl(r.Element("EndBalance")))
        Assert.Equal(report.OrderBy(Function(a) a.Key), balances.OrderBy(Function(a) a.Key))
        Dim traded As New HashSet(Of String)(account.OpenPositions().Cast(Of IBTOpenPosition)().Where(Function(p) p.OrderNumber <> 0).Select(Function(p) p.AccountNumber))
        Assert.Contains(balances.Keys, Function(a) Not traded.Contains(a))
    End Sub

    ''' <summary>
    ''' PTFormAccounts with a customer picked by the dealer (its UpdateAccountGrid's GetAccount and UpdateRows' Balances): the
    ''' customer's account, a sub-account of the dealer's, has the balance, margin and excess the dealer's own account has for it.
    ''' </summary>
    <Fact>
    Public Sub APickedCustomersAccountHasTheDealersBalanceForIt()
        Buy(mApp.App, 1001, 2)
        Dim dealer As IBTAccount = Reloaded(mApp.App, PTUser.currentUser.ID)
        Dim shown = Function(a As IBTAccount) a.Balances().Cast(Of IBTAccountBalanceInfo)().Where(Function(b) b.AccountNumber = "1001").
                        Select(Function(b) {b.EndBalance, b.InitialMargin, b.CashExcess}).Single()
        Dim own As Double() = Nothing, picked As Double() = Nothing
        ' A reload that the buy's pushes queued may come between two reads, with the margin at a newer price.
        Assert.True(WaitFor(Function()
                                own = shown(dealer)
                                picked = shown(mApp.App.bridgeTrader.Accounts.GetAccount("1001"))
                                Return own(1) > 0 AndAlso own.SequenceEqual(picked)
                            End Function), String.Format("dealer's {0}, picked {1}", String.Join("/", own), String.Join("/", picked)))
    End Sub

    ''' <summary>
    ''' The deal feed, opened from the deal flow toolstrip, gets a row for a deal the stand-in pushes to the
    ''' application's transaction listing (wired to DealCreated and started as CreateBridgeTraderObject and Login do).
    ''' </summary>
    <Fact>
    Public Sub ADealPushedByTheServerBecomesADealRow()
        ' The deal flow toolstrip shows as PTFormMain.BuildToolStrips decides: a dealer whose report category holds report 38.
        Dim reports As New PTReports(mApp.App)
        reports.FetchReports()
        Assert.True(PTUser.currentUser.isDealer AndAlso reports.transactionListingIsAvailable, "no deal flow toolstrip")
        Using feed As New PTFormTransListing(False, True)
            feed.Show()
            ' The form's first timer tick fills the grid and subscribes it to the listing.
            Assert.True(WaitFor(Function() feed.Timer.Interval = 1000), "the deal feed didn't start")
            Dim deal As IOrderResult = Buy(mApp.App, 1001, 3)
            Dim row As Dictionary(Of String, Object) = Nothing
            Assert.True(WaitFor(Function()
                                    row = GridRow(feed.PtGridView, "col.order", CDbl(deal.TransactionNumber))
                                    Return row IsNot Nothing
                                End Function), "no row for the deal")
            Assert.Equal("EUR/USD", row("col.product"))
            Assert.Equal(3.0, CDbl(row("col.quantity")))
            Assert.Equal("lbl.order.buy", row("col.buy.or.sell"))
            Assert.Equal(1001.0, CDbl(row("col.customer.number")))
            Assert.Equal("lbl.processed", row("col.status"))
        End Using
    End Sub
End Class
