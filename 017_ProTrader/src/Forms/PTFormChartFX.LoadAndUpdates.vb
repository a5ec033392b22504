' Sets up the chart form on load, keeps its bar table in step with streaming prices, and refreshes
' positions when the account changes. OnLoadCore runs the initializers in a fixed order,
' subscribes to account updates and then clears mLoading. Each price arrives through
' OnFormUpdatePriceCore into UpdatePrice, which either opens a new row in ChartFXChart.UpdatesDT
' or folds the tick into the newest row. Account events are marshalled to the UI thread and
' refresh mOpenPositions under mMonitorLock, the same lock FormClosing holds while it
' unsubscribes; mClosing stops new marshalling once closing starts. SetLanguage re-localizes every
' menu, toolbar and context-menu text and rebuilds the price title masks.
Imports PTPriceServices

Namespace Forms
Partial Public Class PTFormChartFX
    Inherits PTFormPrices

#Region " Fields "

#End Region

#Region " Title Properties "

    ''' <summary>
    ''' The title is the localized word for chart, a single space, then whatever GetChartTitle
    ''' returns.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return String.Format("{0} {1}", mStrings.GetValue("title.chart.titlecase"), GetChartTitle())
        End Get
    End Property

#End Region

#Region " Comments on the methods (subroutines/functions) "

    ''' <summary>
    ''' InitializeOrdersData must run before DisplayOpenPositions, because it fills mAccount and
    ''' mOpenPositions that the display reads. The account handler is attached only after that
    ''' lookup, and mLoading is cleared as the very last step, so anything checking it sees loading
    ''' as finished only once the subscription exists.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        InitializeMenusAndToolbars()

        InitializeOrdersData()

        InitializeChart()

        ' The time-scale menu is checked from the current bar duration ID, cast to Integer for the
        ' menu helper.
        InitializeTimeScaleMenuItems(CInt(mPriceBarDurationID))

        DisplayOpenPositions()

        'Make the menu visible
        MainMenuStrip.Visible = True
        MainToolStrip.Visible = True
        ChartFXToolStripContainer.Visible = True
        ChartFXChart.MainPane.Visible = False
        ' If the account lookup failed, mAccount can still be Nothing; then no account updates are
        ' subscribed and positions are only what DisplayOpenPositions showed at load.
        If (mAccount IsNot Nothing) Then
            AddHandler mAccount.Update, AddressOf Account_OnUpdate
        End If

        mLoading = False
    End Sub

    ''' <summary>
    ''' Picks the chart's price title mask from the current display style, built from localized
    ''' labels joined with the percent tokens the chart fills in per bar. Open-high-low-close and
    ''' candlestick show all four prices, line shows only the close, high-low-close leaves out the
    ''' open, and any other style gets an empty mask. SetLanguage calls this last, so the labels
    ''' follow a language change.
    ''' </summary>
    Private Sub SetMasks()
        Select Case ChartFXChart.ChartFXFinancial.Gallery.Analytical.PriceDisplay
            Case ChartFX.WinForms.Financial.PriceDisplay.OpenHighLowClose, ChartFX.WinForms.Financial.PriceDisplay.Candlestick
                ChartFXChart.ChartFXFinancial.Gallery.Analytical.PriceTitleMask = mStrings.GetValue("col.date") & ": %T% " & mStrings.GetValue("col.open") & ": %o " & mStrings.GetValue("col.high") & ": %h " & mStrings.GetValue("col.low") & ": %l " & mStrings.GetValue("lbl.reports.time.close") & ": %c " & mStrings.GetValue("lbl.chg") & ": %Dp"
            Case ChartFX.WinForms.Financial.PriceDisplay.Line
                ChartFXChart.ChartFXFinancial.Gallery.Analytical.PriceTitleMask = "Date: %T% Close: %c Change: %Dp"
                ChartFXChart.ChartFXFinancial.Gallery.Analytical.PriceTitleMask = mStrings.GetValue("col.date") & ": %T% " & mStrings.GetValue("lbl.reports.time.close") & ": %c " & mStrings.GetValue("lbl.chg") & ": %Dp"
            Case ChartFX.WinForms.Financial.PriceDisplay.HighLowClose
                ChartFXChart.ChartFXFinancial.Gallery.Analytical.PriceTitleMask = mStrings.GetValue("col.date") & ": %T% " & mStrings.GetValue("col.high") & ": %h " & mStrings.GetValue("col.low") & ": %l " & mStrings.GetValue("lbl.reports.time.close") & ": %c " & mStrings.GetValue("lbl.chg") & ": %Dp"
            Case Else
                ChartFXChart.ChartFXFinancial.Gallery.Analytical.PriceTitleMask = String.Empty
        End Select
    End Sub

    ''' <summary>
    ''' Selects the instrument combo entry whose ID matches mSymbol, compared case-insensitively
    ''' with the invariant culture; the first match wins and the loop stops. If no entry matches,
    ''' the current selection is left unchanged.
    ''' </summary>
    Private Sub InitializeMenusAndToolbars()
        For Each item As Models.Instrument In InstrumentToolStripComboBox.Items
            If item.ID.Equals(mSymbol, StringComparison.InvariantCultureIgnoreCase) Then
                InstrumentToolStripComboBox.SelectedItem = item
                Exit For
            End If
        Next item

        ' The two check marks mirror the form's own flags for real-time updates and for showing
        ' open positions and pending orders.
        ViewRealTimeDataUpdatesMenuItem.Checked = viewRealtimeDataUpdates
        ViewOpenPositionsPendingOrdersMenuItem.Checked = mOpenPositionsPendingOrdersVisible
    End Sub

    ''' <summary>
    ''' Chooses which account feeds the position overlay. When group items are visible on the main
    ''' form, the account is looked up by the user's office number and its group positions are used;
    ''' otherwise it is looked up by the user's ID and its own open positions are used. Any
    ''' exception is logged and swallowed, so the form still loads; if the positions call throws,
    ''' mAccount keeps the value just assigned while mOpenPositions keeps its earlier one.
    ''' </summary>
    Private Sub InitializeOrdersData()
        mCanGroupTrade = ProTrader.Main.Main.ptApplication.CanGroupTrade()
        'Initialize Positions
        Try
            If Main.Main.mainForm.GroupItemsVisible Then
                mAccount = Main.Main.ptApplication.bridgeTrader.Accounts.GetAccount(Base.PTUser.currentUser.officeNumber)
                mOpenPositions = mAccount.GroupPositions()
            Else
                mAccount = Main.Main.ptApplication.bridgeTrader.Accounts.GetAccount(Base.PTUser.currentUser.ID)
                mOpenPositions = mAccount.OpenPositions()
            End If
        Catch ex As Exception
            Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg("PTFormChartFX_InitializeOrdersData", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The chart starts disabled with its child elements hidden until data is ready. The Y axis
    ''' decimal count comes from the symbol's decimal places, so price labels show the instrument's
    ''' own precision.
    ''' </summary>
    Private Sub InitializeChart()
        ChartFXChart.Enabled = False 'must be false
        SetChartChildrenVisibility(False)
        ChartFXChart.AxisY.LabelsFormat.Decimals = Models.Application.ApplicationModel.GetSymbolDecimalPlaces(mSymbol)
    End Sub

    ''' <summary>
    ''' After the base style is applied, the chart gets a vertical-center gradient background whose
    ''' two colors come from the workspace chart style. The plot area, axis text, legend text and
    ''' border use fixed colors regardless of the workspace style.
    ''' </summary>
    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        Dim bckgndGradientBackground As ChartFX.WinForms.Adornments.GradientBackground = New ChartFX.WinForms.Adornments.GradientBackground(ChartFX.WinForms.Adornments.GradientType.VerticalCenter)

        bckgndGradientBackground.Colors(0) = Main.Main.workspace.styles.chart.backgroundTopGradientColor.ToColor
        bckgndGradientBackground.Colors(1) = Main.Main.workspace.styles.chart.backgroundBottomGradientColor.ToColor()
        ' Three gradient stops at 0, 0.2 and 1.0 spread the two style colors across the background
        ' height.
        bckgndGradientBackground.Position(0) = 0.0F
        bckgndGradientBackground.Position(1) = 0.2F
        bckgndGradientBackground.Position(2) = 1.0F

        ChartFXChart.Background = bckgndGradientBackground
        ChartFXChart.PlotAreaColor = System.Drawing.Color.White

        ChartFXChart.AxisX.TextColor = Drawing.Color.Black
        ChartFXChart.AxisY.TextColor = Drawing.Color.Black
        ChartFXChart.Border = New ChartFX.WinForms.Adornments.SimpleBorder(ChartFX.WinForms.Adornments.SimpleBorderType.Simple, Drawing.Color.Silver)

        ChartFXChart.LegendBox.TextColor = Drawing.Color.Black
        ' The legend box is hidden each time the style is applied.
        ChartFXChart.LegendBox.Visible = False

        ' ShowAdjacent is ORed into the existing X axis style, so any flags already set there are
        ' kept.
        ChartFXChart.AxisX.Style = ChartFXChart.AxisX.Style Or ChartFX.WinForms.AxisStyles.ShowAdjacent
    End Sub

    Private Sub RecalculateYAxisScale()

    End Sub

    ''' <summary>
    ''' mClosing is set first so Account_OnUpdate stops queuing new UI work. The lock is then taken
    ''' so an AccountUpdate already running on mMonitorLock finishes before the handlers are
    ''' removed. Both the account handler and the price-initialization progress handler are
    ''' detached, and the lock is released in Finally so it is freed even if a removal throws.
    ''' </summary>
    Private Sub PTFormChartFX_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        mClosing = True
        Base.PTLockHelper.TryEnter("PTFormChartFX.FormClosing_Lock", mMonitorLock, -1)

        Try
            If (mAccount IsNot Nothing) Then
                RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
            End If
            RemoveHandler ProTrader.Main.Main.ptApplication.OnPriceInitializationProgress, AddressOf Application_OnPriceInitializationProgress
        Finally
            Base.PTLockHelper.Release("OptionQuoteAdapter.FormClosing_Release", mMonitorLock)
        End Try
    End Sub

#End Region

#Region " Overridable function (do we need this? ) "

    ''' <summary>
    ''' Returns True whatever the form's state; no field is consulted.
    ''' </summary>
    Protected Overrides Function UpdatePriceWhenNotVisible() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' An exact, case-sensitive String.Equals between mSymbol and the incoming symbol name. This
    ''' differs from InitializeMenusAndToolbars, which matches case-insensitively, so a symbol
    ''' differing only in case selects the combo entry but is rejected here.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As FxBPricesInterfaces.ISymbol) As Boolean
        If mSymbol.Equals(Symbol.Symbol) Then

            Return True
        Else
            Return False
        End If
    End Function

#End Region

    ''' <summary>
    ''' Every price routed to this form goes straight to UpdatePrice.
    ''' </summary>
    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices)
        UpdatePrice(companyPrice)
    End Sub

#Region " Account_OnUpdate "

    ''' <summary>
    ''' Runs on whatever thread raises the account event. BeginInvoke queues AccountUpdate on the UI
    ''' thread without waiting for it. Nothing is queued once closing has begun or before the window
    ''' handle exists, and any exception from BeginInvoke, such as the handle being destroyed
    ''' between the check and the call, is swallowed.
    ''' </summary>
    Private Sub Account_OnUpdate(ByVal e As BridgeTraderInterfaces.accountUpdateEventArgs)
        If Not mClosing Then
            Try
                If Me.IsHandleCreated Then Me.BeginInvoke(New AccountUpdateDelegate(AddressOf AccountUpdate), New Object() {e}) 'update the user interface in the GUI thread
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region

#Region " Update form "

    ''' <summary>
    ''' Nothing happens when there is no history data, when real-time updates are not ready or
    ''' switched off, when the price is Nothing, or when its symbol is not this chart's. The bid of
    ''' the refreshed spot price is the only value used, for open, high, low and close alike. A tick
    ''' whose trade date is past mEndingBarDateTime opens a new bar; any other tick updates the
    ''' newest bar. After either path the chart is redrawn unless the mouse is over the chart panel.
    ''' </summary>
    Private Sub UpdatePrice(ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices)
        If mNoHistoryData Then Return

        If readyForRealTimeUpdates AndAlso viewRealtimeDataUpdates AndAlso companyPrice IsNot Nothing AndAlso mSymbol.Equals(companyPrice.Prices.Symbol) Then
            Dim updatedSpotPrice As SpotPriceData = PricesDataProvider.GetUpdatedSpotPrice(companyPrice)
            Dim price As Double = updatedSpotPrice.Bid

            'New bar?
            If companyPrice.Prices.TradeDate > mEndingBarDateTime Then
                ' The bar boundary moves to the end time computed from the new tick's trade date.
                ' A tick stamped exactly at mEndingBarDateTime is not greater, so it goes to the
                ' update branch instead.
                mEndingBarDateTime = getEndBarTime(companyPrice.Prices.TradeDate)
                ' The row with the largest Date is the current bar. Its Date tracks the latest
                ' tick, so before a new bar starts it is moved back to the end of its own bar,
                ' computed from the OpenDate it was created with.
                Dim foundRows() As DataRow = ChartFXChart.UpdatesDT.Select("Date = Max(Date)")

                If Not foundRows Is Nothing AndAlso foundRows.Count > 0 Then
                    Dim opendate As Date = CDate(foundRows(0)("OpenDate"))

                    ' Rows whose OpenDate is DateTime.MinValue are not re-dated, and tick bars are
                    ' never re-dated because each tick is its own row.
                    If opendate > DateTime.MinValue AndAlso mPriceBarDurationID <> Models.PriceBarDurationCommandIDs.TickBarDurationCommandID Then 'Means this date has to be closed and set that date
                        foundRows(0)("Date") = getEndBarTime(opendate) 'set the bar to the last moment of that bar
                    End If
                End If

                ' The table is capped at mNofBars rows: when full, the oldest row by Date is
                ' deleted before the new one is added. For example, with mNofBars of 100 and 100
                ' rows present, one row goes and one comes in.
                If (ChartFXChart.UpdatesDT.Rows.Count >= mNofBars) Then
                    'Need to remove the Row that has the minimum TradeDate
                    Dim minFoundRows() As DataRow = ChartFXChart.UpdatesDT.Select("Date = Min(Date)")
                    If Not minFoundRows Is Nothing AndAlso minFoundRows.Count > 0 Then
                        minFoundRows(0).Delete()
                    End If
                End If

                'Insert a new row and put these prices there
                Dim row As DataRow = ChartFXChart.UpdatesDT.NewRow()
                ' A new bar starts with Date and OpenDate both set to the tick's trade date, and
                ' open, high, low and close all equal to the bid. OpenDate is kept so the bar's
                ' end time can be recomputed when the next bar opens.
                row("Date") = companyPrice.Prices.TradeDate
                row("Open") = price
                row("High") = price
                row("Low") = price
                row("Close") = price
                row("OpenDate") = companyPrice.Prices.TradeDate
                ChartFXChart.UpdatesDT.Rows.Add(row)
            Else
                ' Same-bar tick: only the newest row, found by Max(Date), is changed.
                Dim foundRows() As DataRow = ChartFXChart.UpdatesDT.Select("Date = Max(Date)")

                If Not foundRows Is Nothing AndAlso foundRows.Count > 0 Then
                    ' Moving Date forward to the tick time keeps this row the Max(Date) row for
                    ' the next tick.
                    foundRows(0)("Date") = companyPrice.Prices.TradeDate 'Make sure that is the last one
                    'update high/low/close-no open
                    If price > foundRows(0)("High") Then
                        ' A single price cannot be both above High and below Low, so the ElseIf
                        ' handles both cases. For example, with High 1.2050 and Low 1.2040, a bid
                        ' of 1.2055 raises High to 1.2055, leaves Low and Open alone, and sets
                        ' Close to 1.2055.
                        foundRows(0)("High") = price
                    ElseIf price < foundRows(0)("Low") Then
                        foundRows(0)("Low") = price
                    End If
                    ' Close always takes the latest bid, even when it falls between High and Low.
                    foundRows(0)("Close") = price
                End If
            End If

            'Publish real time updates
            If Not mouseOverChartPanel Then syncAndUpdateChart()

        End If
    End Sub

#End Region

#Region " Form Account Update"


    ''' <summary>
    ''' Runs on the UI thread, queued by Account_OnUpdate, while holding mMonitorLock. It logs the
    ''' event and rethrows an error carried in the arguments. It reloads positions from e.Account
    ''' rather than mAccount, choosing group or own positions by the same rule as
    ''' InitializeOrdersData. The lock is released in Finally, and DisplayOpenPositions runs after
    ''' the Try block, so the display is redrawn even when the update failed, using the previous
    ''' positions in that case.
    ''' </summary>
    Private Sub AccountUpdate(ByVal e As BridgeTraderInterfaces.accountUpdateEventArgs)
        Try
            Base.PTLockHelper.TryEnter("PTFormChartFX.Account_OnUpdate_Lock", mMonitorLock, mMaxNoOfBars)

            ' When ReloadReason is set, it is appended in parentheses: a reason R logs as
            ' PTFormChartFX_Account_OnUpdate(R). A null or empty reason logs the bare name.
            Models.Application.ApplicationModel.Logger.WriteToLog(String.Format("PTFormChartFX_Account_OnUpdate{0}", If(Not String.IsNullOrEmpty(e.ReloadReason), String.Format("({0})", e.ReloadReason), "")), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug)
            If (e.Exception IsNot Nothing) Then
                ' The carried exception is wrapped as the inner exception and thrown so the Catch
                ' below logs it; the positions refresh is then skipped.
                Throw New Exception("AccountUpdate() exception: " & e.Exception.Message, e.Exception)
            End If

            If ProTrader.Main.Main.mainForm.GroupItemsVisible = True Then
                mOpenPositions = e.Account.GroupPositions()
            Else
                mOpenPositions = e.Account.OpenPositions() 'need to refresh collection
            End If

        Catch ex As Exception
            Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg("PTFormChartFX_AccountUpdate", ex)
        Finally
            Base.PTLockHelper.Release(NameOf(PTFormChartFX) & ".Account_OnUpdate_Release", mMonitorLock)
        End Try

        'Reload data
        DisplayOpenPositions()
    End Sub

#End Region

#Region " Change to not localized properties "

    ''' <summary>
    ''' Local texts and masks are refreshed before the base class updates its own language.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        SetLanguage()
        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Caches the localized no-data and loading texts in fields for later use. If the chart is
    ''' currently showing one of those states, the NoData message slot, which both states share, is
    ''' rewritten in the new language; any other status leaves the message alone. Each main menu
    ''' item is loaded from the string table first, and its toolbar and context-menu twins copy that
    ''' text afterwards, so the copies must stay below the assignments they read.
    ''' </summary>
    Public Sub SetLanguage()
        mNoDataLocalizedText = mStrings.GetValue("lbl.chart.no.data.titlecase")
        mLoadingDataLocalizedText = mStrings.GetValue("lbl.chart.loading.data.titlecase")

        If mChartDataStatus = ChartDataStatus.LoadingData Then
            ChartFXChart.SetMessageText("NoData", mLoadingDataLocalizedText)
        ElseIf mChartDataStatus = ChartDataStatus.NoData Then
            ChartFXChart.SetMessageText("NoData", mNoDataLocalizedText)
        End If

        'Menu
        FileMenuItem.Text = mStrings.GetValue("menu.file")

        FilePrintPageSetupMenuItem.Text = mStrings.GetValue("menu.chart.page.setup")
        FilePrintPreviewMenuItem.Text = mStrings.GetValue("menu.chart.print.preview")
        FilePrintMenuItem.Text = mStrings.GetValue("menu.chart.print")
        ' The print toolbar button copies the menu text rather than reading the string table, so
        ' the two always match.
        PrintToolStripButton.Text = FilePrintMenuItem.Text

        EditMenuItem.Text = mStrings.GetValue("menu.edit")
        EditNoOfBarsMenuItem.Text = mStrings.GetValue("menu.chart.edit.bars")
        EditTimeScaleMenuItem.Text = mStrings.GetValue("menu.chart.time.scale")
        EditTimeScaleTicksMenuItem.Text = mStrings.GetValue("menu.show.chart.ticks.titlecase")
        EditTimeScaleOneMinuteMenuItem.Text = mStrings.GetValue("menu.show.chart.one.minute.titlecase")
        EditTimeScaleTwoMinutesMenuItem.Text = mStrings.GetValue("menu.show.chart.two.minutes.titlecase")
        EditTimeScaleFiveMinutesMenuItem.Text = mStrings.GetValue("menu.show.chart.five.minutes.titlecase")
        EditTimeScale15MinutesMenuItem.Text = mStrings.GetValue("menu.show.chart.fifteen.minutes.titlecase")
        EditTimeScale30MinutesMenuItem.Text = mStrings.GetValue("menu.show.chart.thirty.minutes.titlecase")
        EditTimeScale60MinutesMenuItem.Text = mStrings.GetValue("menu.show.chart.sixty.minutes.titlecase")
        EditTimeScaleDailyMenuItem.Text = mStrings.GetValue("menu.show.chart.daily.titlecase")
        EditTimeScaleMonthlyMenuItem.Text = mStrings.GetValue("menu.show.chart.monthly.titlecase")
        EditCopyAsBitmapMenuItem.Text = mStrings.GetValue("menu.chart.copy.bitmap")
        EditCopyAsMetafileMenuItem.Text = mStrings.GetValue("menu.chart.copy.metafile")
        EditCopyAsTextMenuItem.Text = mStrings.GetValue("menu.chart.copy.text")

        ' The clipboard drop-down and its items reuse the Edit menu texts assigned just above.
        ClipboardCopyToolStripDropDownButton.Text = EditMenuItem.Text
        ClipboardCopyAsABitmapMenuItem.Text = EditCopyAsBitmapMenuItem.Text
        ClipboardCopyAsAMetafileMenuItem.Text = EditCopyAsMetafileMenuItem.Text
        ClipboardCopyAsTextMenuItem.Text = EditCopyAsTextMenuItem.Text

        ViewMenuItem.Text = mStrings.GetValue("menu.view")
        ViewLegendBoxMenuItem.Text = mStrings.GetValue("menu.chart.legendbox")
        ViewOpenPositionsPendingOrdersMenuItem.Text = mStrings.GetValue("menu.chart.view.open.pos.pending.orders")
        ViewRealTimeDataUpdatesMenuItem.Text = mStrings.GetValue("menu.chart.view.real.time.data.updates")

        LegendBoxToolStripButton.Text = ViewLegendBoxMenuItem.Text
        ContextMenuLegendBox.Text = ViewLegendBoxMenuItem.Text

        ContextMenuShowOpenPositionsPendingOrders.Text = ViewOpenPositionsPendingOrdersMenuItem.Text

        ' The chart-type texts are set on the main menu first and then copied to the split button
        ' and its toolbar items.
        ChartTypeMenuItem.Text = mStrings.GetValue("menu.chart.chart.type")
        ChartTypeLineMenuItem.Text = mStrings.GetValue("menu.chart.show.price.as.line")
        ChartTypeHiLowCloseMenuItem.Text = mStrings.GetValue("menu.chart.show.price.as.high.low.close")
        ChartTypeOpenHiLowCloseMenuItem.Text = mStrings.GetValue("menu.chart.show.price.as.open.high.low.close")
        ChartTypeCandlestickMenuItem.Text = mStrings.GetValue("menu.chart.show.price.as.candlestick")
        ChartTypeToolStripSplitButton.Text = ChartTypeMenuItem.Text
        ChartTypeLineToolbarMenuItem.Text = ChartTypeLineMenuItem.Text
        ChartTypeHiLowCloseToolbarMenuItem.Text = ChartTypeHiLowCloseMenuItem.Text
        ChartTypeOpenHiLowCloseToolbarMenuItem.Text = ChartTypeOpenHiLowCloseMenuItem.Text
        ChartTypeCandlestickToolbarMenuItem.Text = ChartTypeCandlestickMenuItem.Text

        ToolsMenuItem.Text = mStrings.GetValue("menu.tools")
        ToolsDataGridMenuItem.Text = mStrings.GetValue("menu.chart.tools.data.grid")
        ToolsZoomInMenuItem.Text = mStrings.GetValue("menu.chart.zoom")

        DataGridToolStripButton.Text = ToolsDataGridMenuItem.Text
        ZoomInToolStripButton.Text = ToolsZoomInMenuItem.Text

        ContextMenuDataGrid.Text = ToolsDataGridMenuItem.Text

        StudiesMenuItem.Text = mStrings.GetValue("menu.chart.studies")
        StudiesBollingerBandsMenuItem.Text = mStrings.GetValue("menu.chart.bollenger.bands.case")
        StudiesEnvelopeMenuItem.Text = mStrings.GetValue("menu.chart.envelope.case")
        StudiesMovingAveragesMenuItem.Text = mStrings.GetValue("menu.chart.studies.moving.averages")
        StudiesMovingAverages10MenuItem.Text = mStrings.GetValue("menu.chart.studies.simple.moving.average.10")
        StudiesMovingAverage50MenuItem.Text = mStrings.GetValue("menu.chart.studies.simple.moving.average.50")
        StudiesMovingAverage200MenuItem.Text = mStrings.GetValue("menu.chart.studies.simple.moving.average.200")
        StudiesMAConvergengeDivergenceMenuItem.Text = mStrings.GetValue("menu.chart.mov.avg.convergence.case")
        StudiesRelativeStrengthIndexMenuItem.Text = mStrings.GetValue("menu.chart.relative.stength.index.case")
        StudiesAverageTrueRangeMenuItem.Text = mStrings.GetValue("menu.chart.average.true.range.case")
        StudiesCommodityChannelIndexMenuItem.Text = mStrings.GetValue("menu.chart.commodity.channel.index.case")
        StudiesDetrendedPriceOscillatorMenuItem.Text = mStrings.GetValue("menu.chart.detrended.price.oscillator.case")
        StudiesMassIndexMenuItem.Text = mStrings.GetValue("menu.chart.mass.index.case")
        StudiesMomentumMenuItem.Text = mStrings.GetValue("menu.chart.momentum.case")
        StudiesPercentualRateOfChangeMenuItem.Text = mStrings.GetValue("menu.chart.percentual.range.of.change.case")
        StudiesPerformanceMenuItem.Text = mStrings.GetValue("menu.chart.performance.case")
        StudiesRateOfChangeMenuItem.Text = mStrings.GetValue("menu.chart.rate.of.change.case")
        StudiesStandardDeviationMenuItem.Text = mStrings.GetValue("menu.chart.standard.deviation.case")
        StudiesStochasticsMenuItem.Text = mStrings.GetValue("menu.chart.lanes.stochastics.case")
        StudiesTRIXMenuItem.Text = mStrings.GetValue("menu.chart.trix.case")
        StudiesVerticalHorizontalFilterMenuItem.Text = mStrings.GetValue("menu.chart.vertical.horizontal.filter.case")
        StudiesVolatilityChaikinsMenuItem.Text = mStrings.GetValue("menu.chart.volatility.chaikin.case")
        StudiesWilliamsRMenuItem.Text = mStrings.GetValue("menu.chart.williams.r.case")

        ' The toolbar studies items copy their texts from the main Studies menu items set above,
        ' one for one.
        StudiesToolStripDropDownButton.Text = StudiesMenuItem.Text
        StudiesBollingerBandsToolbarMenuItem.Text = StudiesBollingerBandsMenuItem.Text
        StudiesEnvelopeToolbarMenuItem.Text = StudiesEnvelopeMenuItem.Text
        StudiesMovingAveragesToolbarMenuItem.Text = StudiesMovingAveragesMenuItem.Text
        StudiesMovingAverage10ToolbarMenuItem.Text = StudiesMovingAverages10MenuItem.Text
        StudiesMovingAverage50ToolbarMenuItem.Text = StudiesMovingAverage50MenuItem.Text
        StudiesMovingAverage200ToolbarMenuItem.Text = StudiesMovingAverage200MenuItem.Text
        StudiesMAConvergengeDivergenceToolbarMenuItem.Text = StudiesMAConvergengeDivergenceMenuItem.Text
        StudiesRelativeStrengthIndexToolbarMenuItem.Text = StudiesRelativeStrengthIndexMenuItem.Text
        StudiesAverageTrueRangeToolbarMenuItem.Text = StudiesAverageTrueRangeMenuItem.Text
        StudiesCommodityChannelIndexToolbarMenuItem.Text = StudiesCommodityChannelIndexMenuItem.Text
        StudiesDetrendedPriceOscillatorToolbarMenuItem.Text = StudiesDetrendedPriceOscillatorMenuItem.Text
        StudiesMassIndexToolbarMenuItem.Text = StudiesMassIndexMenuItem.Text
        StudiesMomentumToolbarMenuItem.Text = StudiesMomentumMenuItem.Text
        StudiesPercentualRateOfChangeToolbarMenuItem.Text = StudiesPercentualRateOfChangeMenuItem.Text
        StudiesPerformanceToolbarMenuItem.Text = StudiesPerformanceMenuItem.Text
        StudiesRateOfChangeToolbarMenuItem.Text = StudiesRateOfChangeMenuItem.Text
        StudiesStandardDeviationToolbarMenuItem.Text = StudiesStandardDeviationMenuItem.Text
        StudiesStochasticsToolbarMenuItem.Text = StudiesStochasticsMenuItem.Text
        StudiesTRIXToolbarMenuItem.Text = StudiesTRIXMenuItem.Text
        StudiesVerticalHorizontalFilterToolbarMenuItem.Text = StudiesVerticalHorizontalFilterMenuItem.Text
        StudiesVolatilityChaikinsToolbarMenuItem.Text = StudiesVolatilityChaikinsMenuItem.Text
        StudiesWilliamsRToolbarMenuItem.Text = StudiesWilliamsRMenuItem.Text

        ' The context-menu studies entries take the same texts, so all three study menus read the
        ' same.
        ContextMenuStudies.Text = StudiesMenuItem.Text
        ContextMenuStudiesBollingerBands.Text = StudiesBollingerBandsMenuItem.Text
        ContextMenuStudiesEnvelope.Text = StudiesEnvelopeMenuItem.Text
        ContextMenuStudiesMovingAverages.Text = StudiesMovingAveragesMenuItem.Text
        ContextMenuStudiesMovingAverage10.Text = StudiesMovingAverages10MenuItem.Text
        ContextMenuStudiesMovingAverage50.Text = StudiesMovingAverage50MenuItem.Text
        ContextMenuStudiesMovingAverage200.Text = StudiesMovingAverage200MenuItem.Text
        ContextMenuStudiesMAConvergenceDivergence.Text = StudiesMAConvergengeDivergenceMenuItem.Text
        ContextMenuStudiesRelativeStrengthIndex.Text = StudiesRelativeStrengthIndexMenuItem.Text
        ContextMenuStudiesAverageTrueRange.Text = StudiesAverageTrueRangeMenuItem.Text
        ContextMenuStudiesCommodityChannelIndex.Text = StudiesCommodityChannelIndexMenuItem.Text
        ContextMenuStudiesDetrendedPriceOscillator.Text = StudiesDetrendedPriceOscillatorMenuItem.Text
        ContextMenuStudiesMassIndex.Text = StudiesMassIndexMenuItem.Text
        ContextMenuStudiesMomentum.Text = StudiesMomentumMenuItem.Text
        ContextMenuStudiesPercentualRateOfChange.Text = StudiesPercentualRateOfChangeMenuItem.Text
        ContextMenuStudiesPerformance.Text = StudiesPerformanceMenuItem.Text
        ContextMenuStudiesRateOfChange.Text = StudiesRateOfChangeMenuItem.Text
        ContextMenuStudiesStandardDeviation.Text = StudiesStandardDeviationMenuItem.Text
        ContextMenuStudiesStochastics.Text = StudiesStochasticsMenuItem.Text
        ContextMenuStudiesTRIX.Text = StudiesTRIXMenuItem.Text
        ContextMenuStudiesVerticalHorizontalFilter.Text = StudiesVerticalHorizontalFilterMenuItem.Text
        ContextMenuStudiesVolatilityChaikins.Text = StudiesVolatilityChaikinsMenuItem.Text
        ContextMenuStudiesWilliamsR.Text = StudiesWilliamsRMenuItem.Text

        ' The drawing-feature texts are set once here and then copied to the toolbar and context
        ' menus below.
        DrawingFeaturesMenuItem.Text = mStrings.GetValue("menu.chart.drawing.features")
        DrawingFeaturesGannFanMenuItem.Text = mStrings.GetValue("menu.chart.gann.fan")
        DrawingFeaturesFibonacciArcsMenuItem.Text = mStrings.GetValue("menu.chart.fibonacci.arcs")
        DrawingFeaturesFibonacciFanMenuItem.Text = mStrings.GetValue("menu.chart.fibonacci.fan")
        DrawingFeaturesFibonacciRetracementsMenuItem.Text = mStrings.GetValue("menu.chart.fibonacci.retracement")
        DrawingFeaturesFibonacciTimeZonesMenuItem.Text = mStrings.GetValue("menu.chart.fibonacci.time.zones")
        DrawingFeaturesMidpointTironeMenuItem.Text = mStrings.GetValue("menu.chart.midpoint.tirone.levels")
        DrawingFeaturesMeanTironeMenuItem.Text = mStrings.GetValue("menu.chart.mean.tirone.levels")
        DrawingFeaturesSpeedResistanceLinesMenuItem.Text = mStrings.GetValue("menu.chart.speed.resistance.lines")
        DrawingFeaturesQuadrantLinesMenuItem.Text = mStrings.GetValue("menu.chart.quadrant.lines")
        DrawingFeaturesTrendLineMenuItem.Text = mStrings.GetValue("menu.chart.trend.line")
        DrawingFeaturesRemoveAllMenuItem.Text = mStrings.GetValue("menu.chart.remove.all")

        DrawingFeaturesToolStripDropDownButton.Text = DrawingFeaturesMenuItem.Text
        ToolbarDrawingFeaturesGannFanMenu.Text = DrawingFeaturesGannFanMenuItem.Text
        ToolbarDrawingFeaturesFibonacciArcsMenu.Text = DrawingFeaturesFibonacciArcsMenuItem.Text
        ToolbarDrawingFeaturesFibonacciFanMenu.Text = DrawingFeaturesFibonacciFanMenuItem.Text
        ToolbarDrawingFeaturesFibonacciRetracementsMenu.Text = DrawingFeaturesFibonacciRetracementsMenuItem.Text
        ToolbarDrawingFeaturesFibonacciTimeZonesMenu.Text = DrawingFeaturesFibonacciTimeZonesMenuItem.Text
        ToolbarDrawingFeaturesMidpointTironeMenu.Text = DrawingFeaturesMidpointTironeMenuItem.Text
        ToolbarDrawingFeaturesMeanTironeMenu.Text = DrawingFeaturesMeanTironeMenuItem.Text
        ToolbarDrawingFeaturesSpeedResistanceLinesMenu.Text = DrawingFeaturesSpeedResistanceLinesMenuItem.Text
        ToolbarDrawingFeaturesQuadrantLinesMenu.Text = DrawingFeaturesQuadrantLinesMenuItem.Text
        ToolbarDrawingFeaturesTrendLineMenu.Text = DrawingFeaturesTrendLineMenuItem.Text
        ToolbarDrawingFeaturesRemoveAllMenu.Text = DrawingFeaturesRemoveAllMenuItem.Text

        ContextMenuDrawingFeatures.Text = DrawingFeaturesMenuItem.Text
        ContextMenuDrawingFeaturesGannFan.Text = DrawingFeaturesGannFanMenuItem.Text
        ContextMenuDrawingFeaturesFibonacciArcs.Text = DrawingFeaturesFibonacciArcsMenuItem.Text
        ContextMenuDrawingFeaturesFibonacciFan.Text = DrawingFeaturesFibonacciFanMenuItem.Text
        ContextMenuDrawingFeaturesFibonacciRetracements.Text = DrawingFeaturesFibonacciRetracementsMenuItem.Text
        ContextMenuDrawingFeaturesFibonacciTimeZones.Text = DrawingFeaturesFibonacciTimeZonesMenuItem.Text
        ContextMenuDrawingFeaturesMidpointTirone.Text = DrawingFeaturesMidpointTironeMenuItem.Text
        ContextMenuDrawingFeaturesMeanTirone.Text = DrawingFeaturesMeanTironeMenuItem.Text
        ContextMenuDrawingFeaturesSpeedResistanceLines.Text = DrawingFeaturesSpeedResistanceLinesMenuItem.Text
        ContextMenuDrawingFeaturesQuadrantLines.Text = DrawingFeaturesQuadrantLinesMenuItem.Text
        ContextMenuDrawingFeaturesTrendLine.Text = DrawingFeaturesTrendLineMenuItem.Text
        ContextMenuDrawingFeaturesRemoveAll.Text = DrawingFeaturesRemoveAllMenuItem.Text

        ' The instrument combo's Text gets a localized label.
        InstrumentToolStripComboBox.Text = mStrings.GetValue("menu.chart.product")

        ' The order-placement entries exist only in the context menu, so they read the string
        ' table directly.
        ContextMenuPlaceSpotMarketOrder.Text = mStrings.GetValue("menu.chart.place.spot.market.order")
        ContextMenuPlaceSpotLimitOrder.Text = mStrings.GetValue("menu.chart.place.spot.limit.order")
        ContextMenuPlaceOptionOrder.Text = mStrings.GetValue("menu.chart.place.option.order")

        ' Masks are rebuilt last, because they embed the localized date, price and change labels.
        SetMasks()
    End Sub

    ''' <summary>
    ''' The base window title is set first, then the chart's own title.
    ''' </summary>
    Protected Overrides Sub UpdateWindowTitle()
        MyBase.UpdateWindowTitle()

        SetChartFXTitle()
    End Sub

#End Region

End Class
End Namespace
