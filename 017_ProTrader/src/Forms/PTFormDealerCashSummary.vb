' Shows a grid that summarises the current user's account, one row per product and currency: long
' and short quantities, average fills, offsets, values and net floating P&L, with a footer total
' in the application's base currency. The constructor builds the columns and subscribes to account
' updates. Each account update or book-filter change reloads the summaries and rebuilds the whole
' grid through UpdateGrid. Price ticks from the base form refresh only the rows of the ticked
' symbol. The summaries dictionary is shared state: UpdateGrid replaces it, and HasSymbolForUpdate
' reads it to decide which ticks matter.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports EvtaTro.ProTrader.Model.Interfaces
Imports Models
Imports Models.Application

Namespace Forms
Public Class PTFormDealerCashSummary
    Inherits PTFormPrices

    ''' <summary>
    ''' Full-grid refreshes and per-product price refreshes are timed by separate benchmarkers, so
    ''' FormClosing can log their statistics apart.
    ''' </summary>
    Private m_updateGridBM As IBenchmarker
    Private m_priceUpdateBM As IBenchmarker

    ''' <summary>
    ''' Account of the logged-in user, fixed at construction. Its Update event drives the full
    ''' refreshes.
    ''' </summary>
    Private mAccount As BridgeTraderInterfaces.IBTAccount
    ''' <summary>
    ''' Last loaded summaries, keyed by the names that HasSymbolForUpdate compares with
    ''' SymbolLongName. It stays Nothing until the first full load, and a price update arriving
    ''' before then forces a full load.
    ''' </summary>
    Private mSummaries As Dictionary(Of String, List(Of BridgeTraderInterfaces.IBTAccountProductSummary))
    ''' <summary>
    ''' Book filter chosen in cboBook. The default of both books means CustomSummaries is called
    ''' with no book filter.
    ''' </summary>
    Private mSelectedBook As PTFormDealerOptionSummary.bookView = PTFormDealerOptionSummary.bookView.viewBoth

    ''' <summary>
    ''' Field initializers such as ConvertNetFloatingPandL run right after MyBase.New and before the
    ''' rest of this body, so the column names exist when CreateGridColumns uses them.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow, False)
        InitializeComponent()
        ' Needs the grid view that InitializeComponent creates, so it must follow that call.
        CreateGridColumns()
        m_updateGridBM = ApplicationModel.GetDebugBenchmarker()
        m_priceUpdateBM = ApplicationModel.GetDebugBenchmarker()
        ' The handler is attached last, so account updates only arrive once the columns exist.
        Me.mAccount = Main.Main.ptApplication.bridgeTrader.Accounts.GetAccount(Base.PTUser.currentUser.ID)
        AddHandler mAccount.Update, AddressOf Account_OnUpdate
    End Sub

    ''' <summary>
    ''' Defines every visible column plus one hidden column, then builds the layout. If the base
    ''' form has no string table (mStrings), no columns are created and later row writes have
    ''' nothing to bind to.
    ''' </summary>
    Private Sub CreateGridColumns()
        If mStrings IsNot Nothing Then
            ' Its footer uses a custom summary whose text is the localized total label, so the
            ' product column's footer carries the caption for the totals row.
            PTDealerCashSummaryGridView.CreateDataColumn("col.product", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 0, DevExpress.Utils.FormatType.None, Nothing, -1, New ProTrader.Controls.PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Custom, "col.product", PTStrings.TokenizeResource("col.total")), Nothing, Nothing, Nothing)
            PTDealerCashSummaryGridView.CreateDataColumn("col.currency", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Center, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerCashSummaryGridView.CreateDataColumn("col.long.total.qty", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 5, DevExpress.Utils.FormatType.None, "N0", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerCashSummaryGridView.CreateDataColumn("col.short.total.qty", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 9, DevExpress.Utils.FormatType.None, "N0", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerCashSummaryGridView.CreateDataColumn("col.net.open.qty", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 13, DevExpress.Utils.FormatType.None, "N0", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerCashSummaryGridView.CreateDataColumn("col.net.avg.fill", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 14, DevExpress.Utils.FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerCashSummaryGridView.CreateDataColumn("col.long.offset", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 7, DevExpress.Utils.FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerCashSummaryGridView.CreateDataColumn("col.short.offset", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 11, DevExpress.Utils.FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)
            ' Shows unconverted P&L in the product's own currency. Its footer sums the hidden
            ' converted column, not this one, and appends the base currency code, so
            ' mixed-currency rows total in one currency.
            PTDealerCashSummaryGridView.CreateDataColumn("col.net.floating.p.l", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 15, DevExpress.Utils.FormatType.None, "N2", -1, New ProTrader.Controls.PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, ConvertNetFloatingPandL, "{0:N2} " + Main.Main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
            ' Hidden holder for P&L converted to the base currency, filled by UpdateGrid and only
            ' read by the footer summary above.
            PTDealerCashSummaryGridView.CreateDataColumn(ConvertNetFloatingPandL, GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.NotShownInGrid, ProTrader.Controls.ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerCashSummaryGridView.CreateDataColumn("col.contract.size", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 2, DevExpress.Utils.FormatType.None, "N0", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerCashSummaryGridView.CreateDataColumn("col.conversion.factor", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 3, DevExpress.Utils.FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerCashSummaryGridView.CreateDataColumn("col.long.avg.fill", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 6, DevExpress.Utils.FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerCashSummaryGridView.CreateDataColumn("col.long.value", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 8, DevExpress.Utils.FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerCashSummaryGridView.CreateDataColumn("col.short.avg.fill", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 10, DevExpress.Utils.FormatType.None, "N4", -1, Nothing, Nothing, Nothing, Nothing)
            PTDealerCashSummaryGridView.CreateDataColumn("col.short.value", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 12, DevExpress.Utils.FormatType.None, "N2", -1, Nothing, Nothing, Nothing, Nothing)

            PTDealerCashSummaryGridView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.Wrap)

            PTDealerCashSummaryGridView.OptionsView.ShowFooter = True

            ' Rows are kept sorted by product name whatever order MergeData inserts them in.
            PTDealerCashSummaryGridView.Columns("col.product").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
        End If
    End Sub


    ''' <summary>
    ''' Runs on every account update until the form starts closing. The log line appends the reload
    ''' reason in parentheses only when one is given. An update carrying an exception leaves the
    ''' grid as it was.
    ''' </summary>
    Private Sub Account_OnUpdate(ByVal e As BridgeTraderInterfaces.accountUpdateEventArgs)
        'UpdateGrid incorporates updated values into the grid, so only call it when there's actual changes
        If Not mClosing Then
            ApplicationModel.Logger.WriteToLog($"PTFormDealerCashSummary_Account_OnUpdate{If(Not String.IsNullOrEmpty(e.ReloadReason), $"({e.ReloadReason})", "")}", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Info)
            If e.Exception Is Nothing Then
                UpdateGrid(False, m_updateGridBM)
            End If
        End If
    End Sub

    ''' <summary>
    ''' With no product given, reloads summaries for the chosen book, clears the grid and merges
    ''' every row. With a product, it reuses the cached summaries and merges only that product's
    ''' rows without clearing, so other rows keep their values. Exceptions are logged and leave the
    ''' grid as it stood before the failing step.
    ''' </summary>
    Private Sub UpdateGrid(ByVal forceBestFit As Boolean, ByVal bm As IBenchmarker, Optional ByVal forProductOnly As String = Nothing)
        Try
            ' Works on a local copy of the account reference so the Nothing check and the later
            ' use see the same object.
            Dim account = mAccount
            If account Is Nothing Then
                Return
            End If
            Using ApplicationModel.CreateBenchmarkingSection(bm, "all")
                ' A per-product call made before any full load falls through to a full reload
                ' here, because mSummaries is still Nothing.
                If String.IsNullOrEmpty(forProductOnly) OrElse mSummaries Is Nothing Then
                    ' Nothing here means no book filter. The A and B views narrow it to a single
                    ' book type.
                    Dim bookFilter As BridgeTraderInterfaces.BridgeTraderBookType? = Nothing
                    If mSelectedBook = PTFormDealerOptionSummary.bookView.viewABook Then
                        bookFilter = BridgeTraderInterfaces.BridgeTraderBookType.btbtA
                    End If
                    If mSelectedBook = PTFormDealerOptionSummary.bookView.viewBBook Then
                        bookFilter = BridgeTraderInterfaces.BridgeTraderBookType.btbtB
                    End If

                    Using ApplicationModel.CreateBenchmarkingSection(bm, "getcustomsummaries")
                        'Update with live data on every update. We can call the DataClear on the grid if we want to remove data
                        mSummaries = account.CustomSummaries(BridgeTraderInterfaces.BridgeTraderTxnTypes.bttTrades Or BridgeTraderInterfaces.BridgeTraderTxnTypes.bttMatch, Nothing, bookFilter)
                    End Using
                End If

                ' A tick for a product not in the summaries changes nothing. Returning before
                ' DataClear keeps the current rows on screen.
                If Not String.IsNullOrEmpty(forProductOnly) AndAlso Not mSummaries.Keys.Contains(forProductOnly) Then
                    Return
                End If

                ' Rows are keyed by product name joined to currency. If the same pair appears
                ' under several summary keys, both share one row, and the later entry's values
                ' overwrite the earlier ones.
                Dim gridMap = New Dictionary(Of String, Controls.PTGridRow)()
                Dim dataList = New List(Of Controls.PTGridDEView.bulkMatchUpdateData)()

                Using ApplicationModel.CreateBenchmarkingSection(bm, "updatesummaries")
                    For Each ac In mSummaries.Keys
                        If String.IsNullOrEmpty(forProductOnly) OrElse ac = forProductOnly Then
                            For Each pd In mSummaries(ac)
                                Using ApplicationModel.CreateBenchmarkingSection(bm, "updatesummaryrow")
                                    Dim row As Controls.PTGridRow = Nothing 'Summary row with columns attached
                                    ' The concatenated key has no separator, so two different
                                    ' product and currency pairs could in principle produce the
                                    ' same string.
                                    If Not gridMap.TryGetValue(pd.Product + pd.BaseCurrency, row) Then
                                        Using ApplicationModel.CreateBenchmarkingSection(bm, "addrow")
                                            row = New Controls.PTGridRow
                                            row("col.product") = pd.Product
                                            row("col.currency") = pd.BaseCurrency
                                            gridMap.Add(pd.Product + pd.BaseCurrency, row)
                                        End Using
                                    End If

                                    Dim matchrow As Controls.PTGridRow
                                    Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow")
                                        Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-netqty")
                                            ' Long columns are filled from the sell-side totals
                                            ' and short columns from the buy-side totals. The net
                                            ' quantity, net fill and net P&L are sign-inverted to
                                            ' match, so a NetTotalQuantity of 5 is shown as -5.
                                            row("col.long.total.qty") = pd.TotalQuantitySell
                                            row("col.short.total.qty") = pd.TotalQuantityBuy
                                            row("col.net.open.qty") = pd.NetTotalQuantity * -1
                                        End Using


                                        Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-avgnetfill")
                                            row("col.net.avg.fill") = pd.NetAverageFill * -1
                                        End Using

                                        Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-offsetpremium")
                                            row("col.long.offset") = pd.TotalOffsetPremiumSell
                                            row("col.short.offset") = pd.TotalOffsetPremiumBuy
                                            row("col.net.floating.p.l") = pd.NetPNL * -1
                                        End Using

                                        Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-lotsize")
                                            ' Looked up from the application for each row on every
                                            ' refresh, not taken from the summary itself.
                                            row("col.contract.size") = Main.Main.ptApplication.ContractSize(pd.Product, Nothing)
                                        End Using
                                        row("col.conversion.factor") = pd.OffsetExchangeRate

                                        Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-longvalue")
                                            row("col.long.avg.fill") = pd.AverageSell()
                                            row("col.long.value") = pd.TotalUnrealizedValueSell()
                                        End Using

                                        Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-shortvalue")
                                            row("col.short.avg.fill") = pd.AverageBuy()
                                            row("col.short.value") = pd.TotalUnrealizedValueBuy()
                                        End Using

                                        ' Stays 1 when the product's currency already equals the
                                        ' base currency, so the converted value then equals the
                                        ' shown P&L.
                                        Dim rate As Double = 1
                                        Dim tgtCurrency As String = Main.Main.ptApplication.BaseCurrency
                                        If pd.BaseCurrency <> tgtCurrency Then
                                            Using ApplicationModel.CreateBenchmarkingSection(bm, "updaterow-getexchratetobase")
                                                rate = Main.Main.ptApplication.GetExchangeRate(pd.BaseCurrency, tgtCurrency, Main.Main.ptApplication.GetServerTime(), False)
                                            End Using
                                        End If

                                        ' Worked example: NetPNL 100 in EUR with a USD base and a
                                        ' rate of 1.1 gives -100 in the visible column and -110 in
                                        ' this hidden column, which feeds the footer sum.
                                        row.Item(ConvertNetFloatingPandL) = pd.NetPNL * -1 * rate
                                    End Using

                                    'Match row only slects the key columns and doesn't update any values
                                    matchrow = New Controls.PTGridRow
                                    matchrow("col.product") = pd.Product
                                    matchrow("col.currency") = pd.BaseCurrency
                                    dataList.Add(New Controls.PTGridDEView.bulkMatchUpdateData(matchrow, row, True))

                                End Using
                            Next
                        End If
                    Next
                End Using

                If String.IsNullOrEmpty(forProductOnly) Then
                    Using ApplicationModel.CreateBenchmarkingSection(bm, "cleardata")
                        ' Only a full refresh clears the grid, so rows for products that have
                        ' disappeared from the summaries are removed. Partial updates leave all
                        ' other rows alone.
                        PTDealerCashSummaryGridView.DataClear(False)
                    End Using
                End If

                ' An empty summary set still clears the grid on a full refresh but skips the
                ' merge, which leaves the grid empty.
                If dataList.Count > 0 Then
                    Using ApplicationModel.CreateBenchmarkingSection(bm, "mergedata")
                        PTDealerCashSummaryGridView.MergeData(dataList, forceBestFit)
                    End Using
                End If
            End Using
        Catch ex As Exception
            mMsgBox.LogErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether a price tick should reach OnFormUpdatePriceCore. It takes a local reference
    ''' because UpdateGrid may replace mSummaries while this runs. Before the first load, every tick
    ''' is ignored.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(Symbol As FxBPricesInterfaces.ISymbol) As Boolean
        Dim summaries = mSummaries
        If summaries Is Nothing Then Return False
        For Each ac In summaries.Keys
            If ac = Symbol.SymbolLongName Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Refreshes only the rows whose summary key equals the ticked symbol's long name, timed by the
    ''' price benchmarker.
    ''' </summary>
    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices)
        Try
            UpdateGrid(False, m_priceUpdateBM, companyPrice.Prices.SymbolLongName)
        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, "")
        End Try
    End Sub

    Protected Overrides ReadOnly Property DefaultTitle As String
        Get
            Return mStrings.GetValue("title.dealer.cash.summary")
        End Get
    End Property

    ''' <summary>
    ''' The bottom panel is kept 5 pixels narrower than the grid. UpdateLanguage then fills the book
    ''' combo and performs the first full load with best-fit columns.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        PanelBottom.Width = PTDealerCashSummaryGrid.Width - 5

        UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Setting mClosing stops Account_OnUpdate from refreshing the grid. A cancelled close returns
    ''' early, but the Finally block still logs and resets both benchmarkers' stats.
    ''' </summary>
    Private Sub PTFormDealerCashSummary_FormClosing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        Try
            If e.Cancel Then Return
            mClosing = True
        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, "PTFormDealerCashSummary_FormClosing")
        Finally
            ApplicationModel.LogBenchmarkerStats("PTFormDealerCashSummary.UpdateGrid", m_updateGridBM, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Info, True)
            ApplicationModel.LogBenchmarkerStats("PTFormDealerCashSummary price update", m_priceUpdateBM, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Info, True)
        End Try
    End Sub

    Public Overrides Sub UpdateLanguage()
        Try
            lblBook.Text = mStrings.GetValue("lbl.book")
            ' The combo reports -1 when nothing is selected. Clamping it to 0 selects the
            ' both-books entry on first load.
            Dim oldselectedvalue As Integer = cboBook.SelectedIndex
            If oldselectedvalue < 0 Then oldselectedvalue = 0
            ' The handler is detached while the items are replaced, so refilling the combo cannot
            ' trigger an extra refresh. The explicit UpdateGrid below then does the one refresh,
            ' with best fit, because the localized headers may have changed width.
            RemoveHandler cboBook.SelectedIndexChanged, AddressOf cboBook_SelectedIndexChanged
            cboBook.SetControl(New List(Of String)({mStrings.GetValue("lbl.all"), mStrings.GetValue("lbl.a.book"), mStrings.GetValue("lbl.b.book")}), oldselectedvalue)
            AddHandler cboBook.SelectedIndexChanged, AddressOf cboBook_SelectedIndexChanged
            UpdateGrid(True, m_updateGridBM)
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
        ' The base update runs even when the steps above fail, since it sits outside the Try
        ' block.
        MyBase.UpdateLanguage()
    End Sub

    Private Sub cboBook_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboBook.SelectedIndexChanged
        Try
            ' Indexes follow the item order set in UpdateLanguage. Any other index, including -1,
            ' falls back to showing both books.
            Select Case GetCboSelectedIndex(cboBook)
                Case 1 '  A book
                    mSelectedBook = PTFormDealerOptionSummary.bookView.viewABook
                Case 2 '  B book
                    mSelectedBook = PTFormDealerOptionSummary.bookView.viewBBook
                Case Else 'both books
                    mSelectedBook = PTFormDealerOptionSummary.bookView.viewBoth
            End Select
            ' A book change reloads summaries with the new filter and rebuilds every row.
            UpdateGrid(False, m_updateGridBM)
        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Field name of the hidden base-currency P&amp;L column, shared by the column definition, the
    ''' footer summary and UpdateGrid.
    ''' </summary>
    Private ReadOnly ConvertNetFloatingPandL As String = "convert_net_floating_pnl"

End Class
End Namespace
