' Shows the current user's option positions in a summary grid, with one row per product and base
' currency, holding quantities, averages, Greek totals, premiums and values. The constructor
' builds the grid columns and subscribes to the account's Update event. Account updates, tab
' changes, book changes and language changes trigger a full reload: UpdateGrid fetches filtered
' summaries into mSummaries, clears the grid and merges fresh rows. Price updates for a single
' symbol reuse the cached mSummaries and merge only that product's rows. Hidden columns hold
' values converted to the application base currency, and the footer totals sum those hidden
' columns.
Imports MelneVioInterfaces
Imports BridgeTraderInterfaces
Imports PTPresentation.UI
Imports ProTrader.Main
Imports ProTrader.Controls
Imports ProTrader.Strings
Imports Models
Imports Models.Application
Imports ProTrader.Enums
Imports ProTrader.Config
Imports EvtaTro.ProTrader.Model.Interfaces


Namespace Forms
Partial Public Class PTFormDealerOptionSummary
	Inherits PTFormPrices



    ''' <summary>
    ''' Put/call filter chosen by the tab control. UpdateGrid maps viewCall and viewPut to an option
    ''' type filter and leaves viewBoth unfiltered.
    ''' </summary>
    Private Enum putCallView
        viewBoth
        viewPut
        viewCall
    End Enum

    ''' <summary>
    ''' Book filter chosen by cboBook. UpdateGrid maps viewABook and viewBBook to a book type filter
    ''' and leaves viewBoth unfiltered.
    ''' </summary>
    Friend Enum bookView
        viewBoth
        viewABook
        viewBBook
    End Enum


    ''' <summary>
    ''' Two benchmarkers are kept so that timings from account-driven reloads and from price-driven
    ''' partial updates are collected separately. Both are logged when the form closes.
    ''' </summary>
    Private m_updateGridBM As IBenchmarker
    Private m_priceUpdateBM As IBenchmarker

    ''' <summary>
    ''' The grid columns are created before the account subscription, so any Update event raised
    ''' after that point already finds the columns in place.
    ''' </summary>
    Public Sub New( _
     ByVal LoadedByWorkspace As Boolean, _
     ByVal dockingWindow As Boolean _
     )
        MyBase.New(LoadedByWorkspace, dockingWindow, False)

        'This call is required by the Windows Form Designer.
		InitializeComponent()

		' Runs after InitializeComponent because it configures PTDealerOptionSummaryGridView, a
		' designer-created control.
		CreateGridColumns()

        m_updateGridBM = ApplicationModel.GetDebugBenchmarker()
        m_priceUpdateBM = ApplicationModel.GetDebugBenchmarker()

        ' The account belongs to the current user. Its Update event is what drives full grid
        ' reloads through Account_OnUpdate.
        mAccount = ptApplication.bridgeTrader.Accounts.GetAccount(Base.PTUser.currentUser.ID)
        AddHandler mAccount.Update, AddressOf Account_OnUpdate

    End Sub

    ''' <summary>
    ''' Defines every grid column, keyed by string resource names, then builds the layout with a
    ''' footer and sorts by product. Four hidden NotShownInGrid columns hold values converted to the
    ''' base currency. The Sum footers of the offset value, floating value P/L and long/short offset
    ''' value columns point at those hidden columns, so each footer total is in one currency even
    ''' when rows use different currencies. The premium columns sum their own visible values and use
    ''' four decimals.
    ''' </summary>
    Private Sub CreateGridColumns()

        ' Columns are only created when mStrings is available. Without it the grid stays empty of
        ' columns, and the product sort at the end is not applied.
        If Not mStrings Is Nothing Then

            ' The product column's footer uses a Custom summary labelled with the tokenized
            ' "col.total" resource instead of summing anything.
            PTDealerOptionSummaryGridView.CreateDataColumn("col.product", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 0, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Custom, "col.product", PTStrings.TokenizeResource("col.total")), Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.currency", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.total.qty", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 5, DevExpress.Utils.FormatType.None, "N0", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.net.qty", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 6, DevExpress.Utils.FormatType.None, "N0", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.total.delta", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 10, DevExpress.Utils.FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.net.value.received", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 26, DevExpress.Utils.FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)
            ' The footer sums the hidden NetValueOffsetConvert column, not this column's own
            ' values, and appends the base currency code to the N2-formatted total.
            PTDealerOptionSummaryGridView.CreateDataColumn("col.net.offset.value", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 44, DevExpress.Utils.FormatType.None, "N2", -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, NetValueOffsetConvert, "{0:N2} " & ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
            ' Hidden column that receives NetUnrealizedValue after sign inversion and conversion
            ' to the base currency. It feeds the footer defined on the line above.
            PTDealerOptionSummaryGridView.CreateDataColumn(NetValueOffsetConvert, GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.net.floating.value.p.l", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 45, DevExpress.Utils.FormatType.None, "N2", -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, NetPnLFloatingConvert, "{0:N2} " & ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn(NetPnLFloatingConvert, GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.avg.strike", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 7, DevExpress.Utils.FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.avg.det", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 8, DevExpress.Utils.FormatType.None, "N1", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.contract.size", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 2, DevExpress.Utils.FormatType.None, "N0", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.conversion.factor", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 3, DevExpress.Utils.FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.avg.delta", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 9, DevExpress.Utils.FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.avg.gamma", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 11, DevExpress.Utils.FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.total.gamma", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 12, DevExpress.Utils.FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.avg.theta", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 13, DevExpress.Utils.FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.total.theta", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 14, DevExpress.Utils.FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.avg.vega", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 15, DevExpress.Utils.FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.total.vega", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 16, DevExpress.Utils.FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.avg.rho", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 17, DevExpress.Utils.FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.total.rho", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 18, DevExpress.Utils.FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.avg.psi", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 19, DevExpress.Utils.FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.total.psi", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 20, DevExpress.Utils.FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)
            ' The "P" format shows the stored fraction as a percentage, so 0.25 displays as 25%.
            PTDealerOptionSummaryGridView.CreateDataColumn("col.avg.vol.percent", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 21, DevExpress.Utils.FormatType.None, "P", -1, Nothing, Nothing, Nothing, Nothing)

            PTDealerOptionSummaryGridView.CreateDataColumn("col.total.long.premium", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 28, DevExpress.Utils.FormatType.None, "N4", -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.total.long.premium", "{0:N4}"), Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.total.offset.long.premium", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 29, DevExpress.Utils.FormatType.None, "N4", -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.total.offset.long.premium", "{0:N4}"), Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.net.long.premium", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 30, DevExpress.Utils.FormatType.None, "N4", -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.net.long.premium", "{0:N4}"), Nothing, Nothing, Nothing)

            PTDealerOptionSummaryGridView.CreateDataColumn("col.total.short.premium", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 31, DevExpress.Utils.FormatType.None, "N4", -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.total.short.premium", "{0:N4}"), Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.total.offset.short.premium", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 32, DevExpress.Utils.FormatType.None, "N4", -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.total.offset.short.premium", "{0:N4}"), Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.net.short.premium", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 33, DevExpress.Utils.FormatType.None, "N4", -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.net.short.premium", "{0:N4}"), Nothing, Nothing, Nothing)

            PTDealerOptionSummaryGridView.CreateDataColumn("col.net.premium.received", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 34, DevExpress.Utils.FormatType.None, "N4", -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.net.premium.received", "{0:N4}"), Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.net.offset.premium", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 35, DevExpress.Utils.FormatType.None, "N4", -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.net.offset.premium", "{0:N4}"), Nothing, Nothing, Nothing)

            PTDealerOptionSummaryGridView.CreateDataColumn("col.net.floating.premium.p.l", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 36, DevExpress.Utils.FormatType.None, "N4", -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.net.floating.premium.p.l", "{0:N4}"), Nothing, Nothing, Nothing)

            PTDealerOptionSummaryGridView.CreateDataColumn("col.total.long.value", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 37, DevExpress.Utils.FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.total.offset.long.value", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 38, DevExpress.Utils.FormatType.None, "N2", -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, TotalOffsetValueLongConvert, "{0:N2} " & ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.net.long.value", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 39, DevExpress.Utils.FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)

            PTDealerOptionSummaryGridView.CreateDataColumn("col.total.short.value", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 40, DevExpress.Utils.FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn("col.total.offset.short.value", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 41, DevExpress.Utils.FormatType.None, "N2", -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, TotalOffsetValueShortConvert, "{0:N2} " & ptApplication.BaseCurrency), Nothing, Nothing, Nothing)

            PTDealerOptionSummaryGridView.CreateDataColumn("col.net.short.value", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 42, DevExpress.Utils.FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn(TotalOffsetValueLongConvert, GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerOptionSummaryGridView.CreateDataColumn(TotalOffsetValueShortConvert, GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

            ' The layout is built only after all columns exist. The product column must exist
            ' before its sort order can be set on the line after next.
            PTDealerOptionSummaryGridView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)
            PTDealerOptionSummaryGridView.OptionsView.ShowFooter = True
            PTDealerOptionSummaryGridView.Columns("col.product").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending

        End If

    End Sub

    ''' <summary>
    ''' Handles account updates and also serves as the "force reload" entry for tab changes and form
    ''' load. It does nothing once the form is closing. The log text appends the reload reason in
    ''' parentheses when one is given: a reason "x" gives
    ''' "PTFormDealerOptionSummary_Account_OnUpdate(x)", and an empty reason gives no suffix. The
    ''' grid is reloaded only when the update carries no exception.
    ''' </summary>
    Private Sub Account_OnUpdate(ByVal e As BridgeTraderInterfaces.accountUpdateEventArgs)
        If Not mClosing Then
            ApplicationModel.Logger.WriteToLog( _
                String.Format( _
                    "PTFormDealerOptionSummary_Account_OnUpdate{0}", _
                    If(String.IsNullOrEmpty(e.ReloadReason), "", String.Format("({0})", e.ReloadReason)) _
                ), _
                LoggerConstants.LogLevel.Diagnostic _
            )
            If e.Exception Is Nothing Then
                UpdateGrid(False, m_updateGridBM)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds grid rows from account option summaries. When forProductOnly is empty, or nothing
    ''' is cached yet, it refetches summaries with the current put/call and book filters, clears the
    ''' grid and merges every row. When forProductOnly is set and summaries are cached, it reuses
    ''' them and merges only that product's rows without clearing, so the other rows stay as they
    ''' are. Each timed step runs inside a named benchmarking section of bm. Errors are logged, not
    ''' thrown.
    ''' </summary>
    Private Sub UpdateGrid(ByVal forceBestFit As Boolean, bm As IBenchmarker, Optional forProductOnly As String = Nothing)
        Try

            ' With no account there is nothing to summarise, so the grid is left untouched.
            If mAccount Is Nothing Then Exit Sub

            Using benchmarkingSection As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "all")

                ' A product-only call falls back to a full fetch when mSummaries is still Nothing,
                ' because there is no cache to filter.
                If String.IsNullOrEmpty(forProductOnly) OrElse mSummaries Is Nothing Then
                    Try
                        ' Nullable filters: Nothing means no filtering. viewBoth leaves both
                        ' filters Nothing, so calls and puts, or A and B book, are returned
                        ' together.
                        Dim optTypeFilter As BridgeTraderOptionType? = Nothing
                        If mSelectedPutCall = putCallView.viewCall Then
                            optTypeFilter = BridgeTraderOptionType.Call_
                        End If
                        If mSelectedPutCall = putCallView.viewPut Then
                            optTypeFilter = BridgeTraderOptionType.Put
                        End If
                        Dim bookTypeFilter As BridgeTraderBookType? = Nothing
                        If mSelectedBook = bookView.viewABook Then
                            bookTypeFilter = BridgeTraderBookType.ABook
                        End If
                        If mSelectedBook = bookView.viewBBook Then
                            bookTypeFilter = BridgeTraderBookType.BBook
                        End If
                        Using benchmarkingSection2 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "getcustomsummaries")
                            mSummaries = mAccount.CustomSummaries(BridgeTraderTxnTypes.BridgeTraderTxn_Option, optTypeFilter, bookTypeFilter)
                        End Using

                    Catch ex As Exception
                        ' A failed fetch is logged here, and execution continues with whatever
                        ' mSummaries held before.
                        mMsgBox.LogErrorMsg(ex)
                    End Try
                End If

                ' A price update for a product with no summary leaves the grid alone. Without this
                ' check, the steps below would still merge nothing, but the grid would not be
                ' cleared either.
                If Not String.IsNullOrEmpty(forProductOnly) AndAlso mSummaries IsNot Nothing AndAlso Not mSummaries.Keys.Contains(forProductOnly) Then
                    Exit Sub
                End If

                ' Rows are keyed by product concatenated with base currency, for example product
                ' "ABC" and currency "USD" give "ABCUSD". When several summaries share a key, they
                ' write into the same row object, and later summaries overwrite earlier values.
                Dim rowsSetup As New Dictionary(Of String, PTGridRow)
                Dim updates As New List(Of PTGridDEView.bulkMatchUpdateData)

                Using benchmarkingSection3 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "updatesummaries")

                    For Each product In mSummaries.Keys
                        ' For a full reload every product is processed, and for a partial update
                        ' only the one named product.
                        If String.IsNullOrEmpty(forProductOnly) OrElse product = forProductOnly Then

                            For Each summary In mSummaries.Item(product)

                                Using benchmarkingSection4 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "updatesummaryrow")
                                    Dim checkRow As PTGridRow = Nothing
                                    If Not rowsSetup.TryGetValue(String.Concat(summary.Product, summary.BaseCurrency), checkRow) Then
                                        Using benchmarkingSection5 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "addrow")
                                            checkRow = New PTGridRow
                                            checkRow("col.product") = summary.Product
                                            checkRow("col.currency") = summary.BaseCurrency
                                            rowsSetup.Add(String.Concat(summary.Product, summary.BaseCurrency), checkRow)
                                        End Using
                                    End If
                                    Using benchmarkingSection5 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "updaterow")
                                        Using benchmarkingSection6 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-qty")
                                            checkRow("col.total.qty") = summary.TotalQuantity
                                            ' Net quantity and most value, premium and Greek
                                            ' columns are stored with the summary's sign inverted.
                                            ' For example, NetTotalQuantity 10 displays as -10.
                                            ' The offset premium, offset value and net long/short
                                            ' value columns below keep the summary's sign.
                                            checkRow("col.net.qty") = -1 * summary.NetTotalQuantity
                                        End Using
                                        Using benchmarkingSection6 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-netvalue")
                                            checkRow("col.net.value.received") = (summary.NetCost * -1)
                                            checkRow("col.net.offset.value") = (summary.NetUnrealizedValue * -1)
                                            checkRow("col.net.floating.value.p.l") = (summary.NetPNL * -1)
                                        End Using
                                        checkRow("col.avg.strike") = summary.AverageStrike
                                        checkRow("col.avg.det") = summary.AverageDaysToExpire

                                        Using benchmarkingSection6 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-lotsize")
                                            ' Contract size comes from the application for the
                                            ' product, not from the summary.
                                            checkRow("col.contract.size") = ptApplication.ContractSize(summary.Product, Nothing)
                                        End Using

                                        checkRow("col.conversion.factor") = summary.OffsetExchangeRate
                                        Using benchmarkingSection6 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-ttlgreeks")
                                            checkRow("col.total.delta") = -1 * summary.TotalGreek(GreekValueTypes.Delta)
                                            checkRow("col.total.gamma") = -1 * summary.TotalGreek(GreekValueTypes.Gamma)
                                            checkRow("col.total.theta") = -1 * summary.TotalGreek(GreekValueTypes.Theta)
                                            checkRow("col.total.vega") = -1 * summary.TotalGreek(GreekValueTypes.Vega)
                                            checkRow("col.total.rho") = -1 * summary.TotalGreek(GreekValueTypes.Rho)
                                            checkRow("col.total.psi") = -1 * summary.TotalGreek(GreekValueTypes.Psi)
                                        End Using
                                        Using benchmarkingSection6 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-avggreeks")
                                            checkRow("col.avg.delta") = -1 * summary.AverageGreek(GreekValueTypes.Delta)
                                            checkRow("col.avg.gamma") = -1 * summary.AverageGreek(GreekValueTypes.Gamma)
                                            checkRow("col.avg.theta") = -1 * summary.AverageGreek(GreekValueTypes.Theta)
                                            checkRow("col.avg.vega") = -1 * summary.AverageGreek(GreekValueTypes.Vega)
                                            checkRow("col.avg.rho") = -1 * summary.AverageGreek(GreekValueTypes.Rho)
                                            checkRow("col.avg.psi") = -1 * summary.AverageGreek(GreekValueTypes.Psi)
                                        End Using
                                        checkRow("col.avg.vol.percent") = summary.AverageOffsetVolatility

                                        Using benchmarkingSection6 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-premiumbuy")
                                            ' The long premium columns are filled from the
                                            ' summary's Sell premium figures, and the short
                                            ' premium columns further down from its Buy figures.
                                            ' The long and short value columns follow the same
                                            ' Sell/Buy pairing.
                                            checkRow("col.total.long.premium") = (summary.TotalOpenPremiumSell * -1)
                                            checkRow("col.total.offset.long.premium") = summary.TotalOffsetPremiumSell
                                            checkRow("col.net.long.premium") = summary.NetPremiumSell * -1
                                        End Using
                                        Using benchmarkingSection6 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-premiumsell")
                                            checkRow("col.total.short.premium") = (summary.TotalOpenPremiumBuy * -1)
                                            checkRow("col.total.offset.short.premium") = summary.TotalOffsetPremiumBuy
                                            checkRow("col.net.short.premium") = summary.NetPremiumBuy * -1
                                        End Using
                                        Using benchmarkingSection6 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-netpremium")
                                            checkRow("col.net.premium.received") = (summary.NetOpenPremium * -1)
                                            checkRow("col.net.offset.premium") = (summary.NetOffsetPremium * -1)
                                            checkRow("col.net.floating.premium.p.l") = summary.NetPremium * -1
                                        End Using
                                        Using benchmarkingSection6 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-longvalues")
                                            checkRow("col.total.long.value") = (summary.TotalOpenCostSell * -1)
                                            checkRow("col.total.offset.long.value") = summary.TotalUnrealizedValueSell
                                            checkRow("col.net.long.value") = summary.NetPNLSell
                                        End Using
                                        Using benchmarkingSection6 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-shortvalues")
                                            checkRow("col.total.short.value") = (summary.TotalOpenCostBuy * -1)
                                            checkRow("col.total.offset.short.value") = summary.TotalUnrealizedValueBuy
                                            checkRow("col.net.short.value") = summary.NetPNLBuy
                                        End Using

                                        ' The rate stays 1.0 when the summary is already in the
                                        ' base currency, so the converted columns then equal the
                                        ' unconverted figures. Otherwise it is the rate from the
                                        ' summary currency to the base currency at the current
                                        ' server time.
                                        Dim exchRate As Double = 1.0
                                        Dim baseCur As String = ptApplication.BaseCurrency
                                        If summary.BaseCurrency <> baseCur Then
                                            Using benchmarkingSection6 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-getexchratetobase")
                                                exchRate = ptApplication.GetExchangeRate(summary.BaseCurrency, baseCur, ptApplication.GetServerTime(), False)
                                            End Using
                                        End If

                                        ' Converted copies for the hidden footer columns. For
                                        ' example, TotalUnrealizedValueSell 200 at a rate of 1.1
                                        ' stores 220. For the net columns, the sign is inverted
                                        ' before conversion, matching the visible columns.
                                        checkRow(TotalOffsetValueLongConvert) = summary.TotalUnrealizedValueSell * exchRate

                                        checkRow(TotalOffsetValueShortConvert) = summary.TotalUnrealizedValueBuy * exchRate

                                        checkRow(NetValueOffsetConvert) = (summary.NetUnrealizedValue * -1) * exchRate

                                        checkRow(NetPnLFloatingConvert) = summary.NetPNL * -1 * exchRate

                                        ' The match row carries only product and currency, which
                                        ' identify the grid row to update. checkRow supplies the
                                        ' new values.
                                        Dim forUpdate As New PTGridRow
                                        forUpdate("col.product") = checkRow("col.product")
                                        forUpdate("col.currency") = checkRow("col.currency")
                                        updates.Add(New PTGridDEView.bulkMatchUpdateData(forUpdate, checkRow, True))

                                    End Using
                                End Using

                            Next

                        End If
                    Next

                End Using

                ' Only a full reload clears the grid before merging. A partial price update keeps
                ' the existing rows and overwrites just the matching ones.
                If String.IsNullOrEmpty(forProductOnly) Then
                    Using benchmarkingSection3 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "cleardata")
                        PTDealerOptionSummaryGridView.DataClear(False)
                    End Using
                End If

                ' When no summaries produce rows, MergeData is skipped. After a full reload the
                ' grid is then left empty.
                If updates.Count > 0 Then
                    Using benchmarkingSection3 As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(bm, "mergedata")
                        PTDealerOptionSummaryGridView.MergeData(updates, forceBestFit)
                    End Using
                End If

            End Using

        Catch ex As Exception
            mMsgBox.LogErrorMsg(ex)
        End Try
	End Sub

	''' <summary>
	''' Tells the base price form whether a price update concerns this grid. It does so by checking
	''' whether the symbol's long name equals one of the product keys of the cached summaries.
	''' </summary>
	Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As ISymbol) As Boolean
		For Each product In mSummaries.Keys
			If product = Symbol.SymbolLongName Then
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Refreshes only the rows for the priced symbol, reusing the cached summaries, and times the
	''' work with the price benchmarker. Errors go to the debug message box instead of propagating.
	''' </summary>
	Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As ICompanyPrices)
        Try
            UpdateGrid(False, m_priceUpdateBM, companyPrice.Prices.SymbolLongName)
            
        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, "")
        End Try
	End Sub

	''' <summary>
	''' Applies translated texts to the tabs, the book label and the book combo items. The current
	''' book selection is kept, and a missing selection (-1) is treated as 0.
	''' </summary>
	Private Sub SetLanguage()
		TabPageAll.Text = mStrings.GetValue("lbl.all")
		TabPageCalls.Text = mStrings.GetValue("lbl.calls")
		TabPagePuts.Text = mStrings.GetValue("lbl.puts")
		lblBook.Text = mStrings.GetValue("lbl.book")

		Dim i As Int32 = cboBook.SelectedIndex
		If i < 0 Then i = 0

        ' The handler is detached while the combo items are replaced, so an index change raised
        ' during repopulation does not trigger a grid reload halfway through.
        RemoveHandler cboBook.SelectedIndexChanged, AddressOf cboBook_SelectedIndexChanged
		cboBook.SetControl(New List(Of String) From { _
			mStrings.GetValue("lbl.all"), _
			mStrings.GetValue("lbl.a.book"), _
			mStrings.GetValue("lbl.b.book") _
		}, i)
        AddHandler cboBook.SelectedIndexChanged, AddressOf cboBook_SelectedIndexChanged

    End Sub

    Protected Overrides ReadOnly Property DefaultTitle As String
        Get
            Return mStrings.GetValue("title.dealer.option.summary")
        End Get
    End Property

	''' <summary>
	''' On load, texts are translated first and a full reload is forced. Setting the combo to the
	''' first item then runs cboBook_SelectedIndexChanged if the index changes, which sets the book
	''' filter to both and reloads again.
	''' </summary>
	Protected Overrides Sub OnLoadCore()
		'retranslate
		SetLanguage()
		'force reload grid
		Account_OnUpdate(Nothing)

		cboBook.SelectedIndex = 0
	End Sub


	''' <summary>
	''' Marks the form as closing, so later account updates are ignored. Closing is left alone when
	''' another handler has already cancelled it.
	''' </summary>
	Private Sub PTFormDealerOptionSummary_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
		Try
			If e.Cancel Then Exit Sub
			mClosing = True
		Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, "PTFormDealerOptionSummary_FormClosing")
		Finally
            ' The Finally block runs on every path, including the early exit for a cancelled
            ' close, so benchmark statistics are logged each time closing is attempted.
            ApplicationModel.LogBenchmarkerStats("PTFormDealerOptionSummary.UpdateGrid", m_updateGridBM, LoggerConstants.LogLevel.Diagnostic, True)
            ApplicationModel.LogBenchmarkerStats("PTFormDealerOptionSummary price update", m_priceUpdateBM, LoggerConstants.LogLevel.Diagnostic, True)
        End Try
	End Sub

	''' <summary>
	''' Retranslates the controls and does a full reload with best fit, so column widths adapt to
	''' the new texts, before handing over to the base class.
	''' </summary>
	Public Overrides Sub UpdateLanguage()
		SetLanguage()
		UpdateGrid(True, m_updateGridBM)
		MyBase.UpdateLanguage()
	End Sub

	''' <summary>
	''' After the base style is applied, the selected tab page gets the selected-tab font and every
	''' other page gets the unselected-tab font.
	''' </summary>
	Public Overrides Sub UpdateStyle()
		MyBase.UpdateStyle()

		For i As Int32 = 0 To TabControlPutinds.TabPages.Count - 1
			If TabControlPutinds.SelectedTabPageIndex = i Then
				TabControlPutinds.TabPages(i).Font = Main.workspace.styles.tabStyle.fontSelectedTab.ToFont()
			Else
				TabControlPutinds.TabPages(i).Font = Main.workspace.styles.tabStyle.fontUnselectedTab.ToFont()
			End If
		Next

	End Sub

    ''' <summary>
    ''' Maps the tab index to the put/call filter: 0 shows both, 1 shows calls, and any higher index
    ''' shows puts. A negative index, or design mode, changes nothing. A full reload then follows
    ''' through Account_OnUpdate.
    ''' </summary>
    Private Sub TabControlPutinds_SelectedIndexChanged(ByVal sender As Object, e As EventArgs) Handles TabControlPutinds.SelectedPageChanged
        If DesignMode Then
            Exit Sub
        End If
        Try
            If TabControlPutinds.SelectedTabPageIndex < 0 Then Exit Sub
            If TabControlPutinds.SelectedTabPageIndex = 0 Then
                mSelectedPutCall = putCallView.viewBoth
            ElseIf TabControlPutinds.SelectedTabPageIndex = 1 Then
                mSelectedPutCall = putCallView.viewCall
            Else
                mSelectedPutCall = putCallView.viewPut
            End If
            'force reload grid
            Account_OnUpdate(Nothing)

        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Maps the combo index to the book filter: 1 is A book, 2 is B book, and anything else,
    ''' including -1, is both. A full reload without best fit follows.
    ''' </summary>
    Private Sub cboBook_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboBook.SelectedIndexChanged
        Try
            Select Case cboBook.SelectedIndex
                Case 1
                    mSelectedBook = bookView.viewABook
                Case 2
                    mSelectedBook = bookView.viewBBook
                Case Else
                    mSelectedBook = bookView.viewBoth
            End Select
            UpdateGrid(False, m_updateGridBM)

        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Account whose option summaries are displayed. It is set once in the constructor.
    ''' </summary>
    Private mAccount As IBTAccount
    ''' <summary>
    ''' Cached summaries keyed by product name. A full reload replaces them, price updates reuse
    ''' them, and HasSymbolForUpdate checks symbols against their keys.
    ''' </summary>
    Private mSummaries As Dictionary(Of String, List(Of IBTAccountProductSummary))
    Private mSelectedBook As bookView = bookView.viewBoth
    Private mSelectedPutCall As putCallView = putCallView.viewBoth

    ''' <summary>
    ''' Names of the hidden base-currency columns. They are used both as column keys and as the
    ''' footer summary sources, so a change here must stay consistent across CreateGridColumns and
    ''' UpdateGrid.
    ''' </summary>
    Private ReadOnly NetValueOffsetConvert As String = "convert_to_base_net_offset"
    Private ReadOnly NetPnLFloatingConvert As String = "covnert_to_base_net_pnl_floating"

    Private ReadOnly TotalOffsetValueLongConvert As String = "convert_to_base_offset_long"
    Private ReadOnly TotalOffsetValueShortConvert As String = "convert_to_base_offset_short"

End Class
End Namespace
