Imports System.Windows.Forms
Imports BridgeTraderInterfaces
Imports ProTrader.Base
Imports ProTrader.Forms
Imports Xunit

''' <summary>The windows made as PTFormMain's handlers make them, each shown on its own, over the signed-in fixtures.</summary>
<Collection("ProTrader signed in")>
Public Class ToolsWindowTests
    Private ReadOnly mApp As SignedInProTrader

    Public Sub New(app As SignedInProTrader)
        mApp = app
    End Sub

    <Fact>
    Public Sub OptionCalculatorExecuteShowsTheOrderResult()
        ' PTFormMain offers the tool where the configuration's PTP_SHOW_TOOL_<type> allows it.
        Assert.True(mApp.App.ShowTool(PTFormFXTools.FXToolTypes.OptionCalculator))
        Using tools As New PTFormFXTools(False, True, PTFormFXTools.FXToolTypes.OptionCalculator, "")
            tools.Show()
            Assert.True(WaitFor(Function() CBool(Member(tools, "m_isControlLoaded"))), "tool loaded")
            Dim execute As Control = tools.Controls.Find("btnExecute", True).Single()
            Assert.True(WaitFor(Function() execute.Enabled), "execute enabled")
            CType(execute, DevExpress.XtraEditors.SimpleButton).PerformClick()
            Assert.True(WaitFor(Function() Application.OpenForms.OfType(Of PTFormOrderResult)().Any()), "result window")
            Dim result As PTFormOrderResult = Application.OpenForms.OfType(Of PTFormOrderResult)().Single()
            Dim grid As DataGridView = result.PTOrderResultGrid
            Dim row As DataGridViewRow = Assert.Single(grid.Rows.Cast(Of DataGridViewRow)())
            Assert.True(WaitFor(Function() row.Cells("col.order.number").Value IsNot Nothing), CStr(row.Cells("col.status").Value))
            Assert.Equal(PTOrder.ResultToString(PTOrder.PTActivitySuccessEnum.asSuccess, ProTrader.Main.Main.Strings), row.Cells("col.status").Value)
            Assert.Equal({"lbl.buy", "lbl.call"}.Select(Function(k) ProTrader.Main.Main.Strings.GetValue(k)), {row.Cells("col.buy.or.sell").Value, row.Cells("col.option.type").Value})
            Assert.True(CLng(row.Cells("col.order.number").Value) > 0)
            ' The tool's working indicator is stopped before its controls are enabled again (HideWorking); a window closed while it works leaves its thread running.
            Assert.True(WaitFor(Function() execute.Enabled), "execute enabled again")
            result.Close()
        End Using
    End Sub
End Class

<Collection("ProTrader signed in")>
Public Class ReportsWindowTests
    Private ReadOnly mApp As SignedInProTrader

    Public Sub New(app As SignedInProTrader)
        mApp = app
    End Sub

    ''' <summary>
    ''' PTFormReports binds its lists with PTListItem (a WPF value inside), which Mono can't load, and shows the page in
    ''' WebView2: the contract specification's URL is built by the calls RunContractSpecification and GetURL make and
    ''' fetched as the browser loads it.
    ''' </summary>
    <Fact>
    Public Sub ContractSpecificationPageListsTheCompanysSymbols()
        Dim category As PTReports.PTReportCategory = mApp.App.reportsInfo.GetCategory(PTReports.contractSpecCategory)
        Dim report As PTReports.PTReport = category.GetReport(PTReports.contractSpecReportId)
        ' The first coverage the window lists, at the current (not closed) time: the server time is asked for.
        Dim coverage As BridgeTraderReportCoverages = {BridgeTraderReportCoverages.DTD, BridgeTraderReportCoverages.MTD, BridgeTraderReportCoverages.YTD, BridgeTraderReportCoverages.ITD}.
            Where(Function(c, i) {report.enableDTD, report.enableMTD, report.enableYTD, report.enableITD}(i)).First()
        Dim url As String = mApp.App.reportsInfo.GetQueryString(category.id, report.id, PTUser.currentUser.ID, coverage, False, Date.Now)
        Dim page As XElement
        Using web As New Net.WebClient()
            page = XElement.Parse(web.DownloadString(New Uri(PTInternet.GetUniqueURL(url))))
        End Using
        Assert.Equal(report.name, page.Element("head").Element("title").Value)
        Dim rows = page.Descendants("tr").ToList()
        Dim symbolColumn As Integer = rows(0).Elements("th").Select(Function(h) h.Value).ToList().IndexOf("Symbol")
        Dim symbols = Models.Application.ApplicationModel.SymbolsCompany
        Assert.Equal(Enumerable.Range(1, symbols.Count).Select(Function(i) symbols.Item(i).Symbol).OrderBy(Function(s) s),
                     rows.Skip(1).Select(Function(r) r.Elements("td")(symbolColumn).Value).OrderBy(Function(s) s))
    End Sub
End Class

<Collection("ProTrader dealer signed in")>
Public Class DealerWindowsTests
    Private ReadOnly mApp As SignedInDealer

    Public Sub New(app As SignedInDealer)
        mApp = app
    End Sub

    ''' <summary>
    ''' The routes window toggles an LP through the update route; the server's push refreshes its rows. PTFormConfiguration
    ''' lists its rows with PTListItem (WPF inside, which Mono can't load): its LP classifications are read by the calls its
    ''' InitializeTheRows makes.
    ''' </summary>
    <Fact>
    Public Sub RouteToggledOffReadsOffAfterThePushAndHasItsConfigurationRows()
        Using routes As New PTFormLiquidityProviders(False, True)
            routes.Show()
            Dim grid As ProTrader.Controls.PTGridDEView = routes.PtGridView
            Dim row As Integer = Enumerable.Range(0, grid.DataRowCount).First(Function(r) CInt(grid.GetRowCellValue(r, "dealer_enabled")) = 1)
            Dim lpID As Integer = CInt(grid.GetRowCellValue(row, "LPID"))
            ' The row's context menu: the right click names the row, its toggle item runs the handler.
            grid.MenuShownForRowHandle = row
            routes.MenuItemToggleEnabled_Click(Nothing, EventArgs.Empty)
            Try
                Assert.True(WaitFor(Function() CInt(grid.GetRowCellValue(row, "dealer_enabled")) = 0), "pushed")
                Assert.Equal(lpID, CInt(grid.GetRowCellValue(row, "LPID")))
                Assert.Equal(ProTrader.Main.Main.Strings.GetValue("status.lp.off"), grid.GetRowCellValue(row, "col.lp.route.status"))
            Finally
                routes.MenuItemToggleEnabled_Click(Nothing, EventArgs.Empty)
                WaitFor(Function() CInt(grid.GetRowCellValue(row, "dealer_enabled")) = 1)
            End Try
        End Using
        For Each lp As DictionaryEntry In mApp.App.BTRemotingClient.LiquidityProviders()
            Dim rows = mApp.App.BTRemotingClient.GetConfigRows(CType(lp.Value, lpRowStruct).lpID.ToString()).Cast(Of CConfiguration.CConfigurationRow)()
            Assert.Contains(rows, Function(r) r.category.Contains("ROUTE"))
        Next
    End Sub
End Class

''' <summary>The same, signed in as the stand-in's cash trader (person 1002, trader type 1).</summary>
Public Class SignedInTrader
    Inherits SignedInProTrader

    Public Sub New()
        MyBase.New("trader", "trader1")
    End Sub
End Class

<CollectionDefinition("ProTrader cash trader signed in")>
Public Class SignedInTraderCollection
    Implements ICollectionFixture(Of SignedInTrader)
End Class

''' <summary>Runs the chat server stand-in (stubs/ChatServer) as a child process on a free 127.0.0.1 port.</summary>
Public Class ChatServerStandIn
    Inherits StandIn

    Public ReadOnly Port As Integer = FreePort()

    Public Sub New()
        Start("ChatServer", CStr(Port))
    End Sub
End Class
