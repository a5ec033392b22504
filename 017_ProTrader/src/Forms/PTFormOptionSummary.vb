' Shows an options summary window that lists, for one trading account, one grid row per product
' and base currency with quantities, premiums, values and average and total Greeks, filtered by a
' tab choosing all, calls or puts. Rows are built in UpdateGrid from a per-product dictionary of
' summaries. That dictionary is fetched from the account on full refreshes and kept in mSummaries,
' so a price tick can re-read a single product without refetching. Full refreshes come from the
' account's Update event, language changes and the account update path; price updates arrive
' through OnFormUpdatePriceCore, gated by HasSymbolForUpdate against the cached keys. Footer
' totals for money values sum hidden columns holding each row's value converted to the
' application's base currency. Switching accounts moves the Update handler from the old account to
' the new one, and closing sets mClosing so later events are ignored.
Imports EvtaTro.ProTrader.Model.Interfaces
Imports PresentationFramework.Extensions
Imports ProTrader.Controls
Imports ProTrader.Utilities
Imports ProTrader.Config
Imports ProTrader.Main
Imports ProTrader.Base
Imports ProTrader.Strings
Imports Models.Application
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Paint
Imports DevExpress.XtraEditors.ViewInfo
Imports PresentationFramework.Theme
Imports DevExpress.Data
Imports ProTrader.Utilities.XtraGridExtensions
Imports ProTrader.Utilities.Extensions
Imports EvtaTro.Tools.Common.BEC.Headers
Imports DevExpress.XtraEditors.Controls
Imports FxB.PresentationLibrary
Imports EvtaTro.ProTrader.Model.Interfaces.LoggerConstants


Namespace Forms
    ''' <summary>
    ''' Extends the price form so that HasSymbolForUpdate and OnFormUpdatePriceCore receive price
    ''' updates; the grid itself is PTOptionSummaryGridView, whose columns are created once in the
    ''' constructor.
    ''' </summary>
    Public Class PTFormOptionSummary
        Inherits PTFormPrices
        ''' <summary>
        ''' Timing for full refreshes (account updates, account switches, language changes); its
        ''' stats are logged under their own name whenever the form is closing.
        ''' </summary>
        Private m_updateGridBM As IBenchmarker
        ''' <summary>
        ''' Timing for single-product refreshes driven by price updates, kept apart from
        ''' m_updateGridBM so the two paths are reported separately.
        ''' </summary>
        Private m_priceUpdateBM As IBenchmarker

        ''' <summary>
        ''' Account whose summaries are shown; it starts as the current user's account and is
        ''' replaced in UpdateAccountGrid, which also moves the Update handler so only one account
        ''' feeds this form at a time.
        ''' </summary>
        Private mAccount As BridgeTraderInterfaces.IBTAccount
        ''' <summary>
        ''' Summaries keyed by product, each holding a list of summary items; refilled on every full
        ''' refresh, reused on price-driven refreshes, and consulted by HasSymbolForUpdate to decide
        ''' which price ticks matter.
        ''' </summary>
        Private mSummaries As Dictionary(Of String, List(Of BridgeTraderInterfaces.IBTAccountProductSummary))
        ''' <summary>
        ''' Filter applied when summaries are fetched; set by the tab handler from the selected tab
        ''' index.
        ''' </summary>
        Private mSelectedPutCall As putCallView = putCallView.viewBoth
        Private _AccountManager As PTAccountSelectorManager
        Public ReadOnly Property AccountManager As PTAccountSelectorManager
            Get
                Return _AccountManager
            End Get
        End Property

        ''' <summary>
        ''' Keys of hidden columns that hold values converted to base currency. The footer sums of
        ''' the visible offset and floating columns point at these keys instead of their own, so
        ''' totals across currencies add up in one currency. The same strings must be used for
        ''' column creation, footer setup and row filling.
        ''' </summary>
        Private ReadOnly NetValueOffsetConvert As String = "convert_to_base_net_offset"
        Private ReadOnly NetPnLFloatingConvert As String = "covnert_to_base_net_pnl_floating"
        Private ReadOnly TotalOffsetValueLongConvert As String = "convert_to_base_offset_long"
        Private ReadOnly TotalOffsetValueShortConvert As String = "convert_to_base_offset_short"

        ''' <summary>
        ''' Tied to the tabs by index: 0 is viewBoth, 1 is viewCall and any higher index is viewPut.
        ''' </summary>
        Private Enum putCallView
            viewBoth
            viewPut
            viewCall
        End Enum


        ''' <summary>
        ''' Order matters: the designer controls must exist before the account selector is wired and
        ''' the grid columns created, and the Update handler is attached last, so UpdateGrid never
        ''' runs against a grid without columns.
        ''' </summary>
        Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockingWindow As Boolean)
            MyBase.New(LoadedByWorkspace, dockingWindow)

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            InitializeAccountSelector(AccountSelector, ToolTip)

            ' Kept so UpdateAccountGrid can compare the selected person with the current account
            ' number.
            _AccountManager = AccountSelector.AccountManager

            CreateGridColumns()

            m_updateGridBM = ApplicationModel.GetDebugBenchmarker()
            m_priceUpdateBM = ApplicationModel.GetDebugBenchmarker()

            ' Starts on the logged-in user's account; a different account can be picked later
            ' through the selector and the update button.
            mAccount = Main.ptApplication.bridgeTrader.Accounts.GetAccount(PTUser.currentUser.ID)

            AddHandler mAccount.Update, AddressOf Account_OnUpdate
        End Sub

        ''' <summary>
        ''' Runs the same path as the update button but without forcing a best fit of column widths.
        ''' </summary>
        Public Overrides Sub OnWorkspaceLoad()
            UpdateAccountGrid(False)
        End Sub

        Public Overrides Sub UpdateStyle()
            MyBase.UpdateStyle()

            ' The selected tab gets the selected-tab font and every other tab the unselected font,
            ' so the active filter stands out.
            For i As Integer = 0 To TabControlPutinds.TabPages.Count - 1
                If TabControlPutinds.SelectedTabPageIndex = i Then
                    TabControlPutinds.TabPages(i).Font = main.workspace.styles.tabStyle.fontSelectedTab.ToFont
                Else
                    TabControlPutinds.TabPages(i).Font = main.workspace.styles.tabStyle.fontUnselectedTab.ToFont
                End If
            Next
        End Sub

        Private Sub AdjustControlPositions()
            ' Lays the selector and button out left to right with 16 pixels between controls; for
            ' example a label at left 10 and width 50 puts the selector at 76, and a selector 120
            ' wide then puts the button at 212.
            Dim gap As Integer = 16
            AccountSelector.Left = LabelAcc.Left + LabelAcc.Width + gap
            ButtonUpdate.Left = AccountSelector.Left + AccountSelector.Width + gap
        End Sub

        Private Sub CreateGridColumns()

            ' Nothing is created when mStrings is Nothing, which leaves the grid without columns.
            If Not mStrings Is Nothing Then

                ' The product column's footer is a custom summary carrying the tokenized col.total
                ' text, which serves as the label of the totals row.
                PTOptionSummaryGridView.CreateDataColumn("col.product", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 0,
                                                   FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(SummaryItemType.Custom, "col.product", PTStrings.TokenizeResource("col.total")), Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.currency", GetType(String), Nothing, HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

                ' N0 shows whole numbers with group separators, so a quantity of 1500 appears as
                ' 1,500 in an English culture.
                PTOptionSummaryGridView.CreateDataColumn("col.total.qty", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 5, FormatType.None, "N0", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.net.qty", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 6, FormatType.None, "N0", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.total.delta", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 10, FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.net.value.received", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 26, FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)

                ' The visible net offset value stays in each row's own currency. Its footer sums
                ' the hidden NetValueOffsetConvert column instead and appends the base currency
                ' code, so the total is in one currency.
                PTOptionSummaryGridView.CreateDataColumn("col.net.offset.value", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 44, FormatType.None, "N2", -1,
                                                         New PTGridDEView.SummaryInfo(SummaryItemType.Sum, NetValueOffsetConvert, "{0:N2} " & main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)

                ' Hidden partner column, never shown in the grid; only the footer sum of the net
                ' offset column reads it.
                PTOptionSummaryGridView.CreateDataColumn(NetValueOffsetConvert, GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

                ' Same pattern as the net offset value: cells in the row's currency, footer total
                ' from the hidden NetPnLFloatingConvert column in base currency.
                PTOptionSummaryGridView.CreateDataColumn("col.net.floating.value.p.l", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 45, FormatType.None, "N2", -1,
                                                         New PTGridDEView.SummaryInfo(SummaryItemType.Sum, NetPnLFloatingConvert, "{0:N2} " & main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn(NetPnLFloatingConvert, GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

                ' Average strike uses N4 so four decimals are kept, while the average days to
                ' expire below uses N1.
                PTOptionSummaryGridView.CreateDataColumn("col.avg.strike", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 7, FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.avg.det", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 8, FormatType.None, "N1", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.contract.size", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 2, FormatType.None, "N0", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.conversion.factor", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 3, FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.avg.delta", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 9, FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.avg.gamma", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 11, FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.total.gamma", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 12, FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.avg.theta", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 13, FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.total.theta", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 14, FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.avg.vega", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 15, FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.total.vega", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 16, FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.avg.rho", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 17, FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.total.rho", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 18, FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.avg.psi", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 19, FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.total.psi", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 20, FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)

                ' Format P multiplies by 100 and adds a percent sign, so the average volatility is
                ' stored as a fraction; 0.125 shows as 12.50 % in an English culture.
                PTOptionSummaryGridView.CreateDataColumn("col.avg.vol.percent", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 21, FormatType.None, "P", -1, Nothing, Nothing, Nothing, Nothing)

                ' Premium columns sum their own values in the footer with N4 and no currency
                ' suffix and no conversion, unlike the value columns that sum converted hidden
                ' columns.
                PTOptionSummaryGridView.CreateDataColumn("col.total.long.premium", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 28, FormatType.None, "N4", -1,
                                                   New PTGridDEView.SummaryInfo(SummaryItemType.Sum, "col.total.long.premium", "{0:N4}"), Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.total.offset.long.premium", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 29, FormatType.None, "N4", -1,
                                                         New PTGridDEView.SummaryInfo(SummaryItemType.Sum, "col.total.offset.long.premium", "{0:N4}"), Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.net.long.premium", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 30, FormatType.None, "N4", -1,
                                                   New PTGridDEView.SummaryInfo(SummaryItemType.Sum, "col.net.long.premium", "{0:N4}"), Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.total.short.premium", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 31, FormatType.None, "N4", -1,
                                                         New PTGridDEView.SummaryInfo(SummaryItemType.Sum, "col.total.short.premium", "{0:N4}"), Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.total.offset.short.premium", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 32, FormatType.None, "N4", -1,
                                                          New PTGridDEView.SummaryInfo(SummaryItemType.Sum, "col.total.offset.short.premium", "{0:N4}"), Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.net.short.premium", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 33, FormatType.None, "N4", -1,
                                                   New PTGridDEView.SummaryInfo(SummaryItemType.Sum, "col.net.short.premium", "{0:N4}"), Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.net.premium.received", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 34, FormatType.None, "N4", -1,
                                                   New PTGridDEView.SummaryInfo(SummaryItemType.Sum, "col.net.premium.received", "{0:N4}"), Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.net.offset.premium", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 35, FormatType.None, "N4", -1,
                                                   New PTGridDEView.SummaryInfo(SummaryItemType.Sum, "col.net.offset.premium", "{0:N4}"), Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.net.floating.premium.p.l", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 36, FormatType.None, "N4", -1,
                                                         New PTGridDEView.SummaryInfo(SummaryItemType.Sum, "col.net.floating.premium.p.l", "{0:N4}"), Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.total.long.value", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 37, FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)

                ' The footer sum reads the hidden TotalOffsetValueLongConvert column, so the long
                ' offset total is in base currency while each cell is in the row's currency.
                PTOptionSummaryGridView.CreateDataColumn("col.total.offset.long.value", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 38, FormatType.None, "N2", -1,
                                                         New PTGridDEView.SummaryInfo(SummaryItemType.Sum, TotalOffsetValueLongConvert, "{0:N2} " & main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.net.long.value", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 39, FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.total.short.value", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 40, FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.total.offset.short.value", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 41, FormatType.None, "N2", -1,
                                                         New PTGridDEView.SummaryInfo(SummaryItemType.Sum, TotalOffsetValueShortConvert, "{0:N2} " & main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn("col.net.short.value", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 42, FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)

                ' Hidden converted partners for the long and short offset values, filled at the
                ' end of each row update in UpdateGrid.
                PTOptionSummaryGridView.CreateDataColumn(TotalOffsetValueLongConvert, GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

                PTOptionSummaryGridView.CreateDataColumn(TotalOffsetValueShortConvert, GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

                ' Layout is built after all columns exist; the footer must be switched on for the
                ' summaries defined above to appear.
                PTOptionSummaryGridView.CreateLayout(DockStyle.Fill, WordWrap.Wrap)
                PTOptionSummaryGridView.OptionsView.ShowFooter = True

                ' Rows are kept in ascending product order whatever order the summaries arrive in.
                PTOptionSummaryGridView.Columns("col.product").SortOrder = ColumnSortOrder.Ascending
            End If

        End Sub

        ''' <summary>
        ''' Handler for the account's Update event, also called directly by the load and tab code;
        ''' an update that carries an exception is ignored and the grid is left as it was.
        ''' </summary>
        Private Sub Account_OnUpdate(ByVal e As BridgeTraderInterfaces.accountUpdateEventArgs)

            ' if the form is closing then don't do an update

            If Not mClosing Then

                If e.Exception Is Nothing Then

                    ' Full refresh: no product filter, so summaries are refetched and the grid is
                    ' cleared and refilled, without forcing column best fit.
                    UpdateGrid(False, m_updateGridBM)

                End If
            End If

        End Sub
        ''' <summary>
        ''' With forProductOnly empty, this refetches summaries, clears the grid and merges every
        ''' row. With a product name, it reuses the cached summaries and merges only that product's
        ''' rows into the existing grid. Rows are matched by product and currency, and the update
        ''' button is re-enabled only at the end of a full refresh.
        ''' </summary>
        Private Sub UpdateGrid(ByVal forceBestFitOnAccountUpdate As Boolean, bm As IBenchmarker, Optional forProductOnly As String = Nothing)


            Try
                ' With no account there is nothing to show; the Finally block still runs and
                ' re-enables the button on a full refresh.
                If mAccount Is Nothing Then Exit Sub

                Using ApplicationModel.CreateBenchmarkingSection(bm, "all")
                    Dim bestFit As Boolean = False


                    ' Summaries are fetched on every full refresh, and also on a product refresh
                    ' when nothing is cached yet.
                    If String.IsNullOrEmpty(forProductOnly) OrElse mSummaries Is Nothing OrElse mSummaries.Count = 0 Then
                        Try
                            ' Left as Nothing for viewBoth, so no put or call type is passed to
                            ' the account.
                            Dim putCall As BridgeTraderInterfaces.BridgeTraderOptionType?
                            If mSelectedPutCall = putCallView.viewCall Then
                                putCall = BridgeTraderInterfaces.BridgeTraderOptionType.BT_CALL
                            End If
                            If mSelectedPutCall = putCallView.viewPut Then
                                putCall = BridgeTraderInterfaces.BridgeTraderOptionType.BT_PUT
                            End If
                            Using ApplicationModel.CreateBenchmarkingSection(bm, "getcustomsummaries")
                                ' Only FX option transactions are summarised; the result replaces
                                ' the whole cache.
                                mSummaries = mAccount.CustomSummaries(BridgeTraderInterfaces.BridgeTraderTxnTypes.BT_TXN_FX_OPTION, putCall, Nothing)
                            End Using
                            ' bestFit stays False unless summaries were refetched here, and even
                            ' then follows the caller's flag; price-driven calls pass False.
                            bestFit = forceBestFitOnAccountUpdate
                        Catch ex As Exception
                            ' A failed fetch is logged and the method carries on with whatever
                            ' mSummaries held before, since the assignment never happened.
                            mMsgBox.LogErrorMsg(ex)
                        End Try
                    End If

                    ' A product refresh for a product not in the cache does nothing; the grid
                    ' keeps its rows and the button is not touched.
                    If Not String.IsNullOrEmpty(forProductOnly) AndAlso
                    Not mSummaries Is Nothing AndAlso Not mSummaries.Keys.Contains(forProductOnly) Then
                        Exit Sub
                    End If

                    ' rows gathers one grid row per product and currency key, and matchData
                    ' collects the merge requests passed to MergeData at the end.
                    Dim rows As New Dictionary(Of String, PTGridRow)
                    Dim matchData As New List(Of PTGridDEView.bulkMatchUpdateData)
                    Using ApplicationModel.CreateBenchmarkingSection(bm, "updatesummaries")
                        For Each product As String In mSummaries.Keys
                            ' With a product filter, only that key's list is read; in price
                            ' updates the filter is the symbol's long name.
                            If String.IsNullOrEmpty(forProductOnly) OrElse product = forProductOnly Then
                                For Each sumitm As BridgeTraderInterfaces.IBTAccountProductSummary In mSummaries.Item(product)
                                    Using ApplicationModel.CreateBenchmarkingSection(bm, "updatesummaryrow")
                                        Dim r As PTGridRow
                                        ' The key is product and currency joined with no
                                        ' separator; for example, product ABC and currency USD
                                        ' give ABCUSD. A second summary item with the same key
                                        ' reuses the row, and its values overwrite the first
                                        ' item's rather than adding to them.
                                        If Not rows.TryGetValue(sumitm.Product & sumitm.BaseCurrency, r) Then
                                            Using ApplicationModel.CreateBenchmarkingSection(bm, "addrow")
                                                r = New PTGridRow
                                                r("col.product") = sumitm.Product
                                                r("col.currency") = sumitm.BaseCurrency
                                                rows.Add(sumitm.Product & sumitm.BaseCurrency, r)
                                            End Using
                                        End If
                                        Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow")
                                            Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-qty")
                                                r("col.total.qty") = sumitm.TotalQuantity
                                                r("col.net.qty") = sumitm.NetTotalQuantity
                                            End Using
                                            Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-netvalue")
                                                r("col.net.value.received") = sumitm.NetCost
                                                r("col.net.offset.value") = sumitm.NetUnrealizedValue
                                                r("col.net.floating.value.p.l") = sumitm.NetPNL
                                            End Using
                                            r("col.avg.strike") = sumitm.AverageStrike
                                            r("col.avg.det") = sumitm.AverageDaysToExpire
                                            Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-lotsize")
                                                ' Contract size comes from the application per
                                                ' product, not from the summary item.
                                                r("col.contract.size") = main.ptApplication.ContractSize(sumitm.Product, Nothing)
                                            End Using
                                            ' The summary's offset exchange rate is shown as the
                                            ' conversion factor; it is not used for the
                                            ' base-currency conversion below.
                                            r("col.conversion.factor") = sumitm.OffsetExchangeRate
                                            Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-ttlgreeks")
                                                r("col.total.delta") = sumitm.TotalGreek(FxBPricesInterfaces.GreekValueTypes.Delta)
                                                r("col.total.gamma") = sumitm.TotalGreek(FxBPricesInterfaces.GreekValueTypes.Gamma)
                                                r("col.total.theta") = sumitm.TotalGreek(FxBPricesInterfaces.GreekValueTypes.Theta)
                                                r("col.total.vega") = sumitm.TotalGreek(FxBPricesInterfaces.GreekValueTypes.Vega)
                                                r("col.total.rho") = sumitm.TotalGreek(FxBPricesInterfaces.GreekValueTypes.Rho)
                                                r("col.total.psi") = sumitm.TotalGreek(FxBPricesInterfaces.GreekValueTypes.Psi)
                                            End Using
                                            Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-avggreeks")
                                                r("col.avg.delta") = sumitm.AverageGreek(FxBPricesInterfaces.GreekValueTypes.Delta)
                                                r("col.avg.gamma") = sumitm.AverageGreek(FxBPricesInterfaces.GreekValueTypes.Gamma)
                                                r("col.avg.theta") = sumitm.AverageGreek(FxBPricesInterfaces.GreekValueTypes.Theta)
                                                r("col.avg.vega") = sumitm.AverageGreek(FxBPricesInterfaces.GreekValueTypes.Vega)
                                                r("col.avg.rho") = sumitm.AverageGreek(FxBPricesInterfaces.GreekValueTypes.Rho)
                                                r("col.avg.psi") = sumitm.AverageGreek(FxBPricesInterfaces.GreekValueTypes.Psi)
                                            End Using
                                            r("col.avg.vol.percent") = sumitm.AverageOffsetVolatility
                                            Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-premiumbuy")
                                                r("col.total.long.premium") = sumitm.TotalOpenPremiumBuy
                                                r("col.total.offset.long.premium") = sumitm.TotalOffsetPremiumBuy
                                                r("col.net.long.premium") = sumitm.NetPremiumBuy
                                            End Using
                                            Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-premiumsell")
                                                r("col.total.short.premium") = sumitm.TotalOpenPremiumSell
                                                r("col.total.offset.short.premium") = sumitm.TotalOffsetPremiumSell
                                                r("col.net.short.premium") = sumitm.NetPremiumSell
                                            End Using
                                            Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-netpremium")
                                                r("col.net.premium.received") = sumitm.NetOpenPremium
                                                r("col.net.offset.premium") = sumitm.NetOffsetPremium
                                                r("col.net.floating.premium.p.l") = sumitm.NetPremium
                                            End Using
                                            Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-longvalues")
                                                r("col.total.long.value") = sumitm.TotalOpenCostBuy
                                                r("col.total.offset.long.value") = sumitm.TotalUnrealizedValueBuy
                                                r("col.net.long.value") = sumitm.NetPNLBuy
                                            End Using
                                            Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-shortvalues")
                                                r("col.total.short.value") = sumitm.TotalOpenCostSell
                                                r("col.total.offset.short.value") = sumitm.TotalUnrealizedValueSell
                                                r("col.net.short.value") = sumitm.NetPNLSell
                                            End Using

                                            ' The rate stays 1 when the row's currency already is
                                            ' the base, so no lookup is done; otherwise it is
                                            ' fetched at server time. With a rate of 1.1, a long
                                            ' unrealized value of 1000 stores 1100 in the hidden
                                            ' column while the visible cell still shows 1000.
                                            Dim exrate As Double = 1
                                            Dim baseCurrency As String = main.ptApplication.BaseCurrency
                                            If sumitm.BaseCurrency <> baseCurrency Then
                                                Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-getexchratetobase")
                                                    exrate = main.ptApplication.GetExchangeRate(sumitm.BaseCurrency, baseCurrency, main.ptApplication.GetServerTime(), False)
                                                End Using
                                            End If

                                            ' These four hidden values feed the footer sums set up
                                            ' in CreateGridColumns; the visible cells keep the
                                            ' unconverted figures.
                                            r(TotalOffsetValueLongConvert) = sumitm.TotalUnrealizedValueBuy * exrate
                                            r(TotalOffsetValueShortConvert) = sumitm.TotalUnrealizedValueSell * exrate
                                            r(NetValueOffsetConvert) = sumitm.NetUnrealizedValue * exrate
                                            r(NetPnLFloatingConvert) = sumitm.NetPNL * exrate

                                        End Using

                                        ' The key row holds just product and currency so the merge
                                        ' can find the matching grid row. Each summary item adds
                                        ' its own entry, so a row reached twice is submitted
                                        ' twice.
                                        Dim keyRow As New PTGridRow
                                        keyRow("col.product") = r("col.product")
                                        keyRow("col.currency") = r("col.currency")
                                        matchData.Add(New PTGridDEView.bulkMatchUpdateData(keyRow, r, True))
                                    End Using
                                Next
                            End If
                        Next

                        ' clear the grid
                        If String.IsNullOrEmpty(forProductOnly) Then
                            ' Only a full refresh clears the grid, so rows for products no longer
                            ' in the summaries disappear; a product refresh leaves the other rows
                            ' in place.
                            Using ApplicationModel.CreateBenchmarkingSection(bm, "cleardata")
                                PTOptionSummaryGridView.DataClear(False)
                            End Using

                        End If

                        ' With nothing to merge, the grid stays as cleared, for example when the
                        ' account has no option summaries for the chosen filter.
                        If matchData.Count > 0 Then
                            Using ApplicationModel.CreateBenchmarkingSection(bm, "mergedata")
                                PTOptionSummaryGridView.MergeData(matchData, bestFit)
                            End Using
                        End If


                    End Using
                End Using


            Catch ex As Exception
                ' Failures while building or merging rows are logged, and the grid keeps whatever
                ' state it had reached.
                mMsgBox.LogErrorMsg(ex)
            Finally
                ' Only full refreshes re-enable the button, pairing with UpdateAccountGrid, which
                ' disables it before starting one.
                If String.IsNullOrEmpty(forProductOnly) Then
                    EnableUpdateButton(ButtonUpdate, True)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Price updates are handled only for symbols whose long name is a product key in the
        ''' cached summaries; before the first fetch, every symbol is ignored.
        ''' </summary>
        Protected Overrides Function HasSymbolForUpdate(Symbol As FxBPricesInterfaces.ISymbol) As Boolean
            If mSummaries IsNot Nothing AndAlso mSummaries.Keys.Contains(Symbol.SymbolLongName) Then
                Return True
            End If
            Return False
        End Function

        Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices)
            Try
                ' Partial refresh of the one product the price belongs to, timed on the price
                ' benchmarker; when the cache is not empty, the cached summary items are read
                ' again rather than refetched.
                UpdateGrid(False, m_priceUpdateBM, companyPrice.Prices.SymbolLongName)
            Catch ex As Exception
                ' Errors here go through DebugMsg rather than the LogErrorMsg used by UpdateGrid.
                ApplicationModel.AppMsgBox.DebugMsg(ex, "")
            End Try
        End Sub

        ''' <summary>
        ''' Sets captions for the three filter tabs, the account label and the button from the
        ''' current string table; called on load and on language change.
        ''' </summary>
        Private Sub SetLanguage()
            TabPageAll.Text = mStrings.GetValue("lbl.all")
            TabPageCalls.Text = mStrings.GetValue("lbl.calls")
            TabPagePuts.Text = mStrings.GetValue("lbl.puts")
            LabelAcc.Text = mStrings.GetValue("lbl.account")
            ButtonUpdate.Text = mStrings.GetValue("button.update")
        End Sub

        Protected Overrides ReadOnly Property DefaultTitle As String
            Get
                Return mStrings.GetValue("title.options.summary")
            End Get
        End Property

        Protected Overrides Sub OnLoadCore()
            ' Positions controls first, then hides the account label and button together with the
            ' selector when it is hidden.
            AdjustControlPositions()

            LabelAcc.Visible = AccountSelector.Visible
            ButtonUpdate.Visible = AccountSelector.Visible
            If Not LabelAcc.Visible Then
                ButtonUpdate.Left = LabelAcc.Left
            End If
            SetLanguage()
            ' Goes through the account update handler so the mClosing check applies as for real
            ' account events.
            Account_OnUpdate(Nothing)
        End Sub

        Private Sub PTFormOptionSummary_FormClosing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
            Try
                ' A cancelled close leaves mClosing unset so updates keep flowing; the Finally
                ' block still logs the benchmark stats.
                If e.Cancel = True Then
                    Exit Sub
                End If
                ' From here on, Account_OnUpdate ignores events, so the grid is not rebuilt while
                ' the form closes.
                mClosing = True
            Catch ex As Exception
                ApplicationModel.AppMsgBox.DebugMsg(ex, "PTFormOptionSummary_FormClosing")
            Finally
                ' Stats of both benchmarkers are logged on every closing attempt, cancelled or
                ' not.
                ApplicationModel.LogBenchmarkerStats("PTFormOptionSummary.UpdateGrid", m_updateGridBM, LogLevel.levelBreakdown, True)
                ApplicationModel.LogBenchmarkerStats("PTFormOptionSummary price update", m_priceUpdateBM, LogLevel.levelBreakdown, True)
            End Try
        End Sub


        Public Overrides Sub UpdateLanguage()
            SetLanguage()
            UpdateGrid(True, m_updateGridBM)  ' to change formatting of grid numbers depending on language
            MyBase.UpdateLanguage()
        End Sub

        Private Sub TabControlPutinds_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControlPutinds.SelectedPageChanged
            If Not DesignMode Then
                Try

                    ' A negative index means no page is selected, and the filter is left
                    ' unchanged.
                    If TabControlPutinds.SelectedTabPageIndex < 0 Then Exit Sub
                    ' Tab position decides the filter: 0 is all, 1 is calls and anything else is
                    ' puts, so any page after the puts tab would also map to puts.
                    If TabControlPutinds.SelectedTabPageIndex = 0 Then
                        mSelectedPutCall = putCallView.viewBoth
                    ElseIf TabControlPutinds.SelectedTabPageIndex = 1 Then
                        mSelectedPutCall = putCallView.viewCall
                    Else
                        mSelectedPutCall = putCallView.viewPut
                    End If
                    Account_OnUpdate(Nothing) 'populate grid

                Catch ex As Exception
                    ApplicationModel.AppMsgBox.DebugMsg(ex, "")
                End Try
            End If
        End Sub

        Private Sub ButtonUpdate_Click(sender As Object, e As EventArgs) Handles ButtonUpdate.Click
            ' A click forces best fit, unlike the workspace load path.
            UpdateAccountGrid(True)
        End Sub

        Private Sub UpdateAccountGrid(ByVal forceBestFit As Boolean)
            Try

                ' Disabled at the start; UpdateGrid's Finally re-enables it after a full refresh.
                EnableUpdateButton(ButtonUpdate, False)

                ' With the selector hidden there is no other account to choose, so the current
                ' account is reloaded.
                If Not AccountSelector.Visible Then
                    ButtonUpdate_Click_SameAccount()
                    Exit Sub
                End If

                ' Stops here when the selected person does not validate; the account and grid are
                ' left unchanged.
                If Not AccountSelector.Validateperson(False) Then Exit Sub

                ButtonUpdate.Enabled = False 'added to prevent multiple clicks that will create freeze

                ' has account changed?
                If Not mAccount Is Nothing Then

                    ' no
                    If (AccountSelector.Visible = False) OrElse (mAccount.AccountNumber = AccountManager.SelectedPerson) Then

                        ' Same account selected: reload it instead of swapping accounts and
                        ' handlers.
                        ButtonUpdate_Click_SameAccount()

                        Exit Sub

                    End If
                End If

                ' The wait cursor covers the account fetch and full refresh; the Finally block
                ' restores the default.
                UpdateCursor(Cursors.WaitCursor)

                ' get new account
                Dim tmpAccount As BridgeTraderInterfaces.IBTAccount = Main.ptApplication.bridgeTrader.Accounts.GetAccount(AccountManager.SelectedPerson)

                ' update
                If Not mAccount Is Nothing Then RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                ' The old account's handler was removed just above, so from here only the new
                ' account raises updates for this form.
                mAccount = tmpAccount
                AddHandler mAccount.Update, AddressOf Account_OnUpdate

                ' Cache and grid are emptied before refetching, so no rows of the old account
                ' remain even if the refresh fails.
                If (mSummaries IsNot Nothing) Then mSummaries.Clear()
                PTOptionSummaryGridView.DataClear(False)
                ' Full refresh for the new account, honouring the caller's best fit flag.
                UpdateGrid(forceBestFit, m_updateGridBM)

            Catch ex As Exception

                ' Unlike UpdateGrid, failures here go to ErrorMsg instead of LogErrorMsg.
                mMsgBox.ErrorMsg(ex)

            Finally
                UpdateCursor(Cursors.Default)
            End Try
        End Sub


        ' handles the case when the same account is selected; just reload account from the server
        Private Sub ButtonUpdate_Click_SameAccount()

            Try

                ButtonUpdate.Enabled = False

                ' Reload is asked of the account itself. This method neither rebuilds the grid nor
                ' re-enables the button; both happen in UpdateGrid when the account's Update event
                ' reaches Account_OnUpdate.
                mAccount.Reload()

            Catch ex As Exception

                mMsgBox.ErrorMsg(ex)
            Finally

                ' restore cursor
                Me.Cursor = Cursors.Default

            End Try

        End Sub

    End Class
End Namespace
