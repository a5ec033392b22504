' Drives the price chart of the charting form: it builds the chart title, turns mouse clicks into
' chart points, context menus and moved stop or limit lines, loads price history in the background
' and saves or restores chart settings as XML. A history load starts in GetHistory, which puts the
' form into a loading state and starts a BackgroundWorker. Its DoWork fetches a time series for
' mSymbol and mPriceBarDurationID and adds each bar to the chart on the UI thread, and
' RunWorkerCompleted then restores menus, cursors and product selection. Product changes and
' time-scale commands both reset the chart, update mSymbol or mPriceBarDurationID, and call
' GetHistory only when a current price exists for the symbol. readyForRealTimeUpdates is cleared
' while a load runs and set again when it ends, and symbolChanged makes the end of a load redraw
' the open-position and pending-order grid lines once.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Data
Imports System.Windows.Forms
Imports System.IO
Imports ChartFX.WinForms
Imports ChartFX.WinForms.Adornments
Imports ChartFX.WinForms.Annotation
Imports ProTrader.Utilities
Imports Models
Imports Models.Application
Imports FxbPricesInterfaces
Imports BridgeTraderInterfaces
Imports EvtaTro.Tools.Common.UI.DevEx

Namespace Forms

Partial Public Class PTFormChartFX
    Inherits PTFormPrices

#Region "Chart FX Properties and Functions"

    ''' <summary>
    ''' Makes sure the chart has at least one title so index 0 can be written, then sets its text,
    ''' font and color from the workspace chart styles; any titles beyond the first are left as they
    ''' are.
    ''' </summary>
    Private Sub SetChartFXTitle()
        If ChartFXChart.Titles.Count < 1 Then
            ChartFXChart.Titles.Add(New ChartFX.WinForms.TitleDockable())
        End If

        ChartFXChart.Titles(0).Text = GetChartTitle()
        ChartFXChart.Titles(0).Font = Main.workspace.styles.chart.titleFont.ToFont
        ChartFXChart.Titles(0).TextColor = Main.workspace.styles.chart.titleFont.foreColor.ToColor
    End Sub

    ''' <summary>
    ''' Builds the title from the symbol's long name, " - " and the localized name of the bar
    ''' duration, for example the long name followed by " - " and the five-minute text when
    ''' mPriceBarDurationID is FiveMinutes.
    ''' </summary>
    Private Function GetChartTitle() As String
        Dim chartTitle As String
        Dim market As String = " - "

        ' The result stays empty when no symbol is set or no current price exists, and is the bare
        ' long name when the duration matches none of the cases.
        chartTitle = String.Empty
        If Not String.IsNullOrEmpty(mSymbol) Then
            Dim prices As ICompanyPrices

            'Retrieve the current price for the selected product
            prices = Main.ptApplication.getCurrentPrice(Me.Symbol)

            If prices IsNot Nothing Then
                chartTitle = prices.Prices.SymbolLongName
                Select Case mPriceBarDurationID
                    Case PriceBarDurationCommandIDs.Ticks
                        chartTitle = chartTitle + market + mStrings.GetValue("menu.show.chart.ticks.titlecase")

                    Case PriceBarDurationCommandIDs.OneMinute
                        chartTitle = chartTitle + market + mStrings.GetValue("menu.show.chart.one.minute.titlecase")

                    Case PriceBarDurationCommandIDs.TwoMinutes
                        chartTitle = chartTitle + market + mStrings.GetValue("menu.show.chart.two.minutes.titlecase")

                    Case PriceBarDurationCommandIDs.FiveMinutes
                        chartTitle = chartTitle + market + mStrings.GetValue("menu.show.chart.five.minutes.titlecase")

                    Case PriceBarDurationCommandIDs.FifteenMinutes
                        chartTitle = chartTitle + market + mStrings.GetValue("menu.show.chart.fifteen.minutes.titlecase")

                    Case PriceBarDurationCommandIDs.ThirtyMinutes
                        chartTitle = chartTitle + market + mStrings.GetValue("menu.show.chart.thirty.minutes.titlecase")

                    Case PriceBarDurationCommandIDs.SixtyMinutes
                        chartTitle = chartTitle + market + mStrings.GetValue("menu.show.chart.sixty.minutes.titlecase")

                    Case PriceBarDurationCommandIDs.Daily
                        chartTitle = chartTitle + market + mStrings.GetValue("menu.show.chart.daily.titlecase")

                    Case PriceBarDurationCommandIDs.Monthly
                        chartTitle = chartTitle + market + mStrings.GetValue("menu.show.chart.monthly.titlecase")
                End Select

            End If

        End If

        Return chartTitle
    End Function

    ''' <summary>
    ''' Setting the symbol only stores it; nothing is reloaded until GetHistory or the product combo
    ''' handler runs.
    ''' </summary>
    Public Property Symbol() As String
        Get
            Return mSymbol
        End Get
        Set(value As String)
            mSymbol = value
        End Set
    End Property

    ''' <summary>
    ''' Handles the end of a click on the chart: right clicks open one of two context menus, and
    ''' other buttons record the release point and then either finish a drag, store an axis price or
    ''' move a stop or limit line.
    ''' </summary>
    Private Sub ChartFXChart_MouseUp(ByVal sender As Object, ByVal e As ChartFX.WinForms.HitTestEventArgs) Handles ChartFXChart.MouseUp
        ' Integer.MinValue and negative infinity mark "no point", so a click outside the plot
        ' cannot reuse coordinates from an earlier click.
        xPointOnMouseUp = Integer.MinValue
        yValueOnMousUp = Double.NegativeInfinity
        If e.Button = MouseButtons.Right Then

            ' Context Menu
            Select Case e.HitType

                Case ChartFX.WinForms.HitType.ChartArea
                    ' The x value is a data index computed from the pixel, not a pixel or a date,
                    ' and the y value is the price under the cursor.
                    xPointOnMouseUp = Me.ChartFXChart.ComputeXAxisDataIndexFromPixel(e.X)
                    yValueOnMousUp = Me.ChartFXChart.AxisY.PixelToValue(e.Y)

                    ' check if there is an event annotation
                    ' Do not show PTChartFXContextMenuStrip if there is an event annotation
                    Dim annotationObject As ChartFX.WinForms.Annotation.AnnotationObject = Me.ChartFXChart.ChartAnnotations.HitTest(e.AbsoluteLocation.X, e.AbsoluteLocation.Y)
                    If annotationObject IsNot Nothing Then
                        'annotation contained in HitTest
                    Else

                        Me.PTChartFXContextMenuStrip.Show(Me.ChartFXChart, e.AbsoluteLocation)
                    End If

                Case ChartFX.WinForms.HitType.Patch
                    ' Clicks on a patch get the same point and menu as the chart area, without the
                    ' annotation check.
                    xPointOnMouseUp = Me.ChartFXChart.ComputeXAxisDataIndexFromPixel(e.X)
                    yValueOnMousUp = Me.ChartFXChart.AxisY.PixelToValue(e.Y)
                    Me.PTChartFXContextMenuStrip.Show(Me.ChartFXChart, e.AbsoluteLocation)

                Case ChartFX.WinForms.HitType.CustomGridLine
                    ' Only grid lines for open positions or pending orders get a menu; a right
                    ' click on any other custom grid line does nothing.
                    If e.Object IsNot Nothing AndAlso TypeOf e.Object Is OpenPosPendingOrderGridLine Then
                        Dim openPositionOrPendingOrder As OpenPosPendingOrderGridLine = CType(e.Object, OpenPosPendingOrderGridLine)
                        Dim openOrPendingPosition As BridgeTraderInterfaces.IBTOpenPosition = openPositionOrPendingOrder.OpenOrderOrPendingPosition
                        If openOrPendingPosition IsNot Nothing Then

                            ' The position is kept in a field so it outlives this handler while
                            ' the grid line menu is open.
                            mSelectedOpenOrderOrPendingPosition = openOrPendingPosition

                            ' Pending orders get the change item and open positions get the close
                            ' item, never both.
                            If openOrPendingPosition.isPending Then
                                ContextMenuCloseOpenposition.Visible = False
                                ContextMenuChangePendingPosition.Visible = True
                            Else
                                ContextMenuCloseOpenposition.Visible = True
                                ContextMenuChangePendingPosition.Visible = False
                            End If
                            Me.PTChartFXCustomGridlineContextMenuStrip.Show(Me.ChartFXChart, e.AbsoluteLocation)
                        End If
                    End If

            End Select
            ' Right clicks stop here, so they never record a hit type or trigger drag processing.
            Return
        End If

        ' Recorded for every click that is not a right click, including hit types that fall
        ' through the Select below without action.
        currentMouseUpHotType = e.HitType

        Select Case e.HitType
            Case ChartFX.WinForms.HitType.Patch, ChartFX.WinForms.HitType.ChartArea

                ' The release point pairs with the press point stored by ChartFXChart_MouseDown
                ' before ProcessMouseDragAction runs; when the press was outside the plot, those
                ' press fields still hold their MinValue and NegativeInfinity markers.
                xPointOnMouseUp = Me.ChartFXChart.ComputeXAxisDataIndexFromPixel(e.X)
                yValueOnMousUp = Me.ChartFXChart.AxisY.PixelToValue(e.Y)
                ProcessMouseDragAction()
                Return

            Case ChartFX.WinForms.HitType.AxisY

                ' store the price where the Y axis was clicked
                If TypeOf e.Object Is ChartFX.WinForms.AxisY Then
                    ' Only the price is taken here; xPointOnMouseUp keeps its MinValue marker
                    ' because a click on the axis has no data index.
                    yValueOnMousUp = Me.ChartFXChart.AxisY.PixelToValue(e.Y)
                End If

                Return
            Case ChartFX.WinForms.HitType.ChartDockable
                Return

            Case ChartFX.WinForms.HitType.CustomGridLine
                ' The price is read before the checks so that a stop or limit line can be moved to
                ' the exact level clicked.
                yValueOnMousUp = Me.ChartFXChart.AxisY.PixelToValue(e.Y)

                ' Order grid lines are skipped here; they are handled only through the right-click
                ' menu.
                If Not (TypeOf e.Object Is OpenPosPendingOrderGridLine) Then
                    If e.Object IsNot Nothing AndAlso _
                            TypeOf e.Object Is ChartFX.WinForms.CustomGridLine Then

                        If stopPriceLine IsNot Nothing Then
                            ' For example, clicking the stop line at a level the axis converts to
                            ' 1.25 sets its value to 1.25 and its text to "Stop Price " followed
                            ' by that price formatted by Format.FormatPrice. Each line is compared
                            ' separately, so a line that is neither stop nor limit stays
                            ' unchanged.
                            If e.Object.Equals(stopPriceLine) Then
                                stopPriceLine.Value = yValueOnMousUp
                                stopPriceLine.Text = "Stop Price " + Format.FormatPrice(yValueOnMousUp, False)
                            End If
                        End If

                        If limitPriceLine IsNot Nothing Then
                            If e.Object.Equals(limitPriceLine) Then
                                limitPriceLine.Value = yValueOnMousUp
                                limitPriceLine.Text = "Limit Price " + Format.FormatPrice(yValueOnMousUp, False)
                            End If
                        End If

                    End If
                End If

                Return
        End Select


    End Sub

    ''' <summary>
    ''' Records where a press inside the plot started, so ChartFXChart_MouseUp can pair it with the
    ''' release.
    ''' </summary>
    Private Sub ChartFXChart_MouseDown(ByVal sender As Object, ByVal e As ChartFX.WinForms.HitTestEventArgs) Handles ChartFXChart.MouseDown

        'remove context menu so when there is a right click, the context menu does not show
        Main.mainForm.MainTabStrip.ContextMenuStrip = Nothing

        ' Presses on axes, titles or other parts keep these sentinel values, which marks the press
        ' as outside the plot.
        xPointOnMouseDown = Integer.MinValue
        yValueOnMousDown = Double.NegativeInfinity
        If e.HitType = ChartFX.WinForms.HitType.ChartArea OrElse e.HitType = ChartFX.WinForms.HitType.Patch Then
            xPointOnMouseDown = Me.ChartFXChart.ComputeXAxisDataIndexFromPixel(e.X)
            yValueOnMousDown = Me.ChartFXChart.AxisY.PixelToValue(e.Y)
        End If
    End Sub

    ''' <summary>
    ''' Returns the end of the bar that contains startDate for the current duration; startDate is
    ''' passed ByVal, so aligning it changes only the local copy.
    ''' </summary>
    Private Function getEndBarTime(ByVal startDate As Date) As Object
        Dim endDate As Object
        ' Seconds are dropped first, so every case starts from a whole minute.
        startDate = New Date(startDate.Year, startDate.Month, startDate.Day, startDate.Hour, startDate.Minute, 0)

        Select Case mPriceBarDurationID
            Case PriceBarDurationCommandIDs.OneMinute
                endDate = startDate.AddMinutes(1)

            Case PriceBarDurationCommandIDs.TwoMinutes
                ' Rounds the minute down to an even value, so 10:37:42 becomes 10:36 and the bar
                ' ends at 10:38.
                startDate = New Date(startDate.Year, startDate.Month, startDate.Day, startDate.Hour, startDate.Minute - (startDate.Minute Mod 2), 0)
                endDate = startDate.AddMinutes(2)

            Case PriceBarDurationCommandIDs.FiveMinutes
                ' Rounds down to a multiple of five: 10:37:42 becomes 10:35, since 37 Mod 5 is 2,
                ' and the bar ends at 10:40.
                startDate = New Date(startDate.Year, startDate.Month, startDate.Day, startDate.Hour, startDate.Minute - (startDate.Minute Mod 5), 0)
                endDate = startDate.AddMinutes(5)

            Case PriceBarDurationCommandIDs.FifteenMinutes
                ' The quarter hour is chosen by ranges; 10:37 falls in the "< 45" branch, so the
                ' bar starts at 10:30 and ends at 10:45.
                If startDate.Minute < 15 Then
                    startDate = New Date(startDate.Year, startDate.Month, startDate.Day, startDate.Hour, 0, 0)
                ElseIf startDate.Minute < 30 Then
                    startDate = New Date(startDate.Year, startDate.Month, startDate.Day, startDate.Hour, 15, 0)
                ElseIf startDate.Minute < 45 Then
                    startDate = New Date(startDate.Year, startDate.Month, startDate.Day, startDate.Hour, 30, 0)
                Else
                    startDate = New Date(startDate.Year, startDate.Month, startDate.Day, startDate.Hour, 45, 0)
                End If
                endDate = startDate.AddMinutes(15)

            Case PriceBarDurationCommandIDs.ThirtyMinutes
                ' Minutes 0 to 29 start at the top of the hour and minutes 30 to 59 at the half
                ' hour, so 10:37 gives a bar from 10:30 to 11:00.
                If startDate.Minute < 30 Then
                    startDate = New Date(startDate.Year, startDate.Month, startDate.Day, startDate.Hour, 0, 0)
                Else
                    startDate = New Date(startDate.Year, startDate.Month, startDate.Day, startDate.Hour, 30, 0)
                End If
                endDate = startDate.AddMinutes(30)

            Case PriceBarDurationCommandIDs.SixtyMinutes
                ' Hourly bars run from the top of the hour, so 10:37 gives a bar from 10:00 to
                ' 11:00.
                startDate = New Date(startDate.Year, startDate.Month, startDate.Day, startDate.Hour, 0, 0)
                endDate = startDate.AddMinutes(60)

            Case PriceBarDurationCommandIDs.Daily
                ' Daily bars run from midnight to the next midnight.
                startDate = New Date(startDate.Year, startDate.Month, startDate.Day, 0, 0, 0)
                endDate = startDate.AddDays(1)

            Case PriceBarDurationCommandIDs.Monthly
                ' Monthly bars run from the first of the month to the first of the next month;
                ' AddMonths handles months of different lengths.
                startDate = New Date(startDate.Year, startDate.Month, 1, 0, 0, 0)
                endDate = startDate.AddMonths(1)

        End Select

        ' For Ticks no case matches, so endDate still holds its default of Nothing when it is
        ' returned.
        Return endDate

    End Function

    ''' <summary>
    ''' Starts a full history reload for mSymbol and mPriceBarDurationID. It puts the form into a
    ''' loading state, checks that the symbol has prices, clears the chart and hands the fetch to a
    ''' new BackgroundWorker whose completion handler undoes the loading state.
    ''' </summary>
    Public Sub GetHistory()

        Try
            Dim companyPrices As ICompanyPrices
            ' Assumed to be true until the completion handler finds data on the chart.
            mNoHistoryData = True

            ' The menus and toolbar stay disabled during the load, including the product combo,
            ' and so does the chart itself.
            EnableMenuAndToolbarItems(False)

            Me.ChartFXChart.Enabled = False

            mChartDataStatus = ChartDataStatus.LoadingData

            ' The chart's "NoData" message is reused to show the loading text while the chart is
            ' empty; SetNoHistoryChartText later replaces it if nothing arrives.
            Me.ChartFXChart.SetMessageText("NoData", mLoadingDataLocalizedText)

            Me.ChartFXChart.Cursor = Cursors.WaitCursor

            Me.ChartFXChart.Focus()

            Me.Cursor = Cursors.WaitCursor

            ' Cleared before any chart data changes, so real-time handling waits for the load; the
            ' early exit and the completion handler set it back to True.
            readyForRealTimeUpdates = False
            ' The remote client throws, rather than returning Nothing, for a symbol it has no
            ' prices for; that failure is logged and takes the early exit below as well.
            Try
                companyPrices = ApplicationModel.FxbRemoteCurrent.CompanyPrices(mSymbol)
            Catch ex As Exception
                ApplicationModel.AppMsgBox.LogErrorMsg("PTFormChartFX_GetHistory", ex)
            End Try

            ' On this early exit the cursors, menus, toolbar, chart, real-time updates and the
            ' product combo are restored from the loading state set above.
            If companyPrices Is Nothing Then
                ' History Failure, Exit Function
                ' Set GUI back to normal mode
                Me.Cursor = Cursors.Default
                SetDefaultCursor()
                EnableMenuAndToolbarItems(True)
                ' On this path ResetData has not run yet, so the chart is re-enabled only if it
                ' still holds data from before.
                Me.ChartFXChart.Enabled = Me.ChartFXChart.HasData
                If Not Me.ChartFXChart.HasData Then SetNoHistoryChartText()
                readyForRealTimeUpdates = True
                mNoHistoryData = Not Me.ChartFXChart.HasData
                EnableProductSelection()
                Exit Sub

            End If
            Dim symbolName As String = companyPrices.Prices.SymbolLongName

            ' The data is cleared on the UI thread before the worker starts, so the bars the
            ' worker adds are not mixed with the old series.
            Me.ChartFXChart.ResetData()

            'contains the date time of the most recent bar loaded when requery for history data
            mEndingBarDateTime = Date.MinValue

            ' A new worker is created for each load; its handlers are attached here and removed in
            ' ChartDataBackgroundWorker_RunWorkerCompleted.
            ChartDataBackgroundWorker = New BackgroundWorker

            If ChartDataBackgroundWorker IsNot Nothing Then
                AddHandler ChartDataBackgroundWorker.DoWork, AddressOf ChartDataBackgroundWorker_DoWork
                AddHandler ChartDataBackgroundWorker.RunWorkerCompleted, AddressOf ChartDataBackgroundWorker_RunWorkerCompleted

                ' RunWorkerAsync returns at once, so GetHistory ends while the data is still
                ' loading, and the form stays in its loading state until the worker completes.
                ChartDataBackgroundWorker.RunWorkerAsync()
            End If
        Catch e As Exception
            ' Failures in the setup above are logged rather than rethrown.
            ApplicationModel.AppMsgBox.LogErrorMsg("PTFormChartFX_GetHistory", e)
        End Try


    End Sub

    ''' <summary>
    ''' Runs on a worker thread: it looks up the symbol's prices again, requests mNofBars bars of
    ''' the time series that matches mPriceBarDurationID, and adds them to the chart one by one.
    ''' </summary>
    Private Sub ChartDataBackgroundWorker_DoWork(
                                        ByVal sender As System.Object,
                                        ByVal e As System.ComponentModel.DoWorkEventArgs)

        Dim rowIndex As Integer
        Dim symbolName As String
        Dim companyPrices As ICompanyPrices

        ' Unlike in GetHistory, this call is not wrapped in a Try, so an exception here ends
        ' DoWork and reaches RunWorkerCompleted through e.Error.
        companyPrices = ApplicationModel.FxbRemoteCurrent.CompanyPrices(mSymbol)

        If companyPrices IsNot Nothing Then
            symbolName = companyPrices.Prices.SymbolLongName
            Dim prices As ICompanyPricesCollection = Nothing

            Try
                ' Each bar duration maps to one TimePeriods value; a duration with no case leaves
                ' prices as Nothing, and no bars are added.
                Select Case mPriceBarDurationID
                    Case PriceBarDurationCommandIDs.Ticks
                        prices = ApplicationModel.FxbRemoteCurrent.getTimeSeries(symbolName, TimePeriods.Ticks, mNofBars)

                    Case PriceBarDurationCommandIDs.OneMinute
                        prices = ApplicationModel.FxbRemoteCurrent.getTimeSeries(symbolName, TimePeriods.Minutes1, mNofBars)

                    Case PriceBarDurationCommandIDs.TwoMinutes
                        prices = ApplicationModel.FxbRemoteCurrent.getTimeSeries(symbolName, TimePeriods.Minutes2, mNofBars)

                    Case PriceBarDurationCommandIDs.FiveMinutes
                        prices = ApplicationModel.FxbRemoteCurrent.getTimeSeries(symbolName, TimePeriods.Minutes5, mNofBars)

                    Case PriceBarDurationCommandIDs.FifteenMinutes
                        prices = ApplicationModel.FxbRemoteCurrent.getTimeSeries(symbolName, TimePeriods.Minutes15, mNofBars)

                    Case PriceBarDurationCommandIDs.ThirtyMinutes
                        prices = ApplicationModel.FxbRemoteCurrent.getTimeSeries(symbolName, TimePeriods.Minutes30, mNofBars)

                    Case PriceBarDurationCommandIDs.SixtyMinutes
                        prices = ApplicationModel.FxbRemoteCurrent.getTimeSeries(symbolName, TimePeriods.Minutes60, mNofBars)

                    Case PriceBarDurationCommandIDs.Daily
                        prices = ApplicationModel.FxbRemoteCurrent.getTimeSeries(symbolName, TimePeriods.Days1, mNofBars)

                    Case PriceBarDurationCommandIDs.Monthly
                        prices = ApplicationModel.FxbRemoteCurrent.getTimeSeries(symbolName, TimePeriods.Months1, mNofBars)
                End Select

            Catch ex As Exception
                ' A failed request is logged and prices stays Nothing, so the loop is skipped and
                ' the completion handler shows the no-data text.
                ApplicationModel.AppMsgBox.LogErrorMsg("PTFormChartFX_ChartDataBackgroundWorker_DoWork", ex)
            End Try


            If prices IsNot Nothing Then
                Dim tempDate As DateTime = Date.MinValue

                ' The collection is indexed from 1 to Count, so an empty collection adds nothing
                ' and leaves mEndingBarDateTime at Date.MinValue.
                For rowIndex = 1 To prices.Count

                    Dim price As ICompanyPrices = prices(rowIndex)

                    ' Chart updates must run on the thread that owns the control, so each bar is
                    ' marshalled with Invoke, which waits until the bar is added before the loop
                    ' continues.
                    Me.Invoke(New MethodInvoker(Sub() ChartFXChart.AddData(price)))

                    ' The latest trade date is kept as a running maximum, so the result does not
                    ' depend on the order of the rows; for bars dated 09:00, 09:05 and 09:01 it
                    ' ends as 09:05.
                    If price.Prices.TradeDate > tempDate Then
                        tempDate = price.Prices.TradeDate
                    End If

                Next

                ' Written only when a series was returned; otherwise the Date.MinValue set in
                ' GetHistory stays.
                mEndingBarDateTime = tempDate

            End If
        End If
    End Sub


    ''' <summary>
    ''' Replaces the loading message with the no-data text and records that state in
    ''' mChartDataStatus.
    ''' </summary>
    Private Sub SetNoHistoryChartText()
        mChartDataStatus = ChartDataStatus.NoData
        Me.ChartFXChart.SetMessageText("NoData", mNoDataLocalizedText)
    End Sub

    ''' <summary>
    ''' Ends a load: it logs any error thrown by DoWork, detaches the worker's handlers and, unless
    ''' the form is closing or has no handle, restores the form from the loading state set in
    ''' GetHistory.
    ''' </summary>
    Private Sub ChartDataBackgroundWorker_RunWorkerCompleted(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)

        If e.Error IsNot Nothing Then
            ApplicationModel.AppMsgBox.LogErrorMsg("PTFormChartFX_RunWorkerCompleted", e.Error)
        End If

        ' Detaching both handlers means the next GetHistory, which creates a new worker, leaves no
        ' handlers on this one.
        If ChartDataBackgroundWorker IsNot Nothing Then
            RemoveHandler ChartDataBackgroundWorker.DoWork, AddressOf ChartDataBackgroundWorker_DoWork
            RemoveHandler ChartDataBackgroundWorker.RunWorkerCompleted, AddressOf ChartDataBackgroundWorker_RunWorkerCompleted
        End If

        ' Invoke throws when the form has no handle, and while mClosing is set nothing below runs,
        ' so in either case the form keeps its loading state.
        If Me.IsHandleCreated AndAlso mClosing = False Then

            ' Shows the axes and the main pane again.
            Me.Invoke(New SetChartChildrenVisibilityDelegate(AddressOf SetChartChildrenVisibility), True)

            ' HasData decides whether mNoHistoryData is set and whether the no-data message
            ' replaces the loading text.
            If Not Me.ChartFXChart.HasData Then
                mNoHistoryData = True

                ' Invoke this rather than directly because this is not being done in the foreground 
                ' thread because of possible other race conditions. 
                ' This is also called from the main thread and this is specifically being done in case there is no historical data then this clear out the loading data
                ' setting that is initialized above in GetHistory()

                Me.Invoke(New MethodInvoker(AddressOf SetNoHistoryChartText))

            Else
                mNoHistoryData = False
            End If

            Me.Invoke(New MethodInvoker(AddressOf TurnOnMenusAndToolBars))

            ' if this is the first time the symbol is being selected to display
            ' display open position pending orders
            If symbolChanged Then
                Me.Invoke(New MethodInvoker(AddressOf DisplayOpenPositions))
                ' Cleared after the first draw, so later reloads for the same symbol, such as a
                ' time-scale change, do not redraw the order lines.
                symbolChanged = False
            End If

            Me.Invoke(New MethodInvoker(AddressOf SetDefaultCursor))

            ' ready for Prices Changed
            readyForRealTimeUpdates = True

            ' An empty chart stays disabled, which matches the early exit in GetHistory.
            If Me.ChartFXChart.HasData Then
                Me.ChartFXChart.Enabled = True

            End If

            Me.Invoke(New MethodInvoker(AddressOf EnableProductSelection))
        End If

    End Sub

    ''' <summary>
    ''' Re-enables only the product combo and focuses the chart; it runs at the end of a load so
    ''' that another product can be chosen.
    ''' </summary>
    Private Sub EnableProductSelection()
        Me.InstrumentToolStripComboBox.Enabled = True
        Me.ChartFXChart.Focus()
    End Sub

    Private Sub SetDefaultCursor()
        Me.ChartFXChart.Cursor = Cursors.Default
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub TurnOnMenusAndToolBars()
        EnableMenuAndToolbarItems(True)
    End Sub

    ''' <summary>
    ''' Enables or disables the main menu and the toolbar items in one place; GetHistory passes
    ''' False, and the end of a load passes True through TurnOnMenusAndToolBars.
    ''' </summary>
    Private Sub EnableMenuAndToolbarItems(enabled As Boolean)
        Me.MainMenuStrip.Enabled = enabled

        Me.InstrumentToolStripComboBox.Enabled = enabled
        Me.PrintToolStripButton.Enabled = enabled

        Me.ClipboardCopyToolStripDropDownButton.Enabled = enabled
        Me.DataGridToolStripButton.Enabled = enabled
        Me.LegendBoxToolStripButton.Enabled = enabled
        Me.ChartTypeToolStripSplitButton.Enabled = enabled
        Me.StudiesToolStripDropDownButton.Enabled = enabled
        Me.ZoomInToolStripButton.Enabled = enabled
        Me.DrawingFeaturesToolStripDropDownButton.Enabled = enabled
    End Sub


    ''' <summary>
    ''' The axes follow visibility directly; the chart control and its main pane change only when
    ''' the form is not loading or visibility is True, so a False call during mLoading hides just
    ''' the axes.
    ''' </summary>
    Private Sub SetChartChildrenVisibility(ByVal visibility As Boolean)
        Me.ChartFXChart.AxisX.Visible = visibility
        Me.ChartFXChart.AxisY.Visible = visibility

        If Not mLoading OrElse visibility Then
            Me.ChartFXChart.Visible = True
            Me.ChartFXChart.MainPane.Visible = visibility
        End If
    End Sub

    ''' <summary>
    ''' Setting the duration here only stores it; unlike ProcessTimeScaleMenuCommands, it neither
    ''' changes the axis label format nor reloads history.
    ''' </summary>
    Public Property PriceBarDurationID() As PriceBarDurationCommandIDs
        Get
            Return mPriceBarDurationID
        End Get
        Set(ByVal value As PriceBarDurationCommandIDs)
            mPriceBarDurationID = value
        End Set
    End Property

    Public Property NumberOfBars() As Integer
        Get
            Return mNofBars
        End Get
        Set(ByVal value As Integer)
            ' Zero or negative counts are ignored, and the previous count stays.
            If value > 0 Then
                mNofBars = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Serializes the chart settings to XML without the annotations, and restores settings from
    ''' such XML.
    ''' </summary>
    Public Property ChartOptionsXML() As String
        Get
            Try
                Dim xml As String

                Using stream As New MemoryStream
                    ' Clears the &H8000 flag from FileContents before exporting; because the mask
                    ' is combined with And Not, all other flags are kept.
                    Me.ChartFXChart.FileContents = Me.ChartFXChart.FileContents And Not CType(&H8000, ChartFX.WinForms.FileContents)

                    ' save annotations
                    Dim chartAnnotations(Me.ChartFXChart.ChartAnnotations.List.Count - 1) As AnnotationObject
                    ' Annotations are copied out and removed so the export leaves them out, then
                    ' added back after reading; with no annotations the array is empty (upper
                    ' bound -1) and nothing is restored.
                    Me.ChartFXChart.ChartAnnotations.List.CopyTo(chartAnnotations, 0)
                    Me.ChartFXChart.ChartAnnotations.List.Clear()

                    ' export
                    Me.ChartFXChart.Export(ChartFX.WinForms.FileFormat.Xml, stream)

                    ' Reading XML
                    Using reader As New StreamReader(stream)
                        ' The stream is rewound before reading; otherwise ReadToEnd would start
                        ' where the export stopped writing.
                        stream.Position = 0
                        xml = reader.ReadToEnd()
                    End Using

                    ' restore annotations
                    For Each script As AnnotationObject In chartAnnotations
                        Me.ChartFXChart.ChartAnnotations.List.Add(script)
                    Next

                End Using

                Return xml

            Catch ex As System.Exception
                ' On a failure the getter falls through without a Return and yields Nothing.
                ApplicationModel.AppMsgBox.LogErrorMsg("Get_ChartOptionsXML", ex)
            End Try

        End Get
        Set(value As String)
            Try
                ' Null or empty XML leaves the current settings untouched.
                If Not String.IsNullOrEmpty(value) Then

                    Using stream As New MemoryStream
                        Using writer As New StreamWriter(stream)
                            writer.Write(value)
                            ' Flush pushes the text into the memory stream, and the rewind lets
                            ' Import read it from the start.
                            writer.Flush()
                            stream.Position = 0
                            Me.ChartFXChart.Import(ChartFX.WinForms.FileFormat.Xml, stream)
                        End Using
                    End Using

                    ' The chart-type icon is refreshed after the import.
                    SetChartTypeSelectedIcon()

                End If

            Catch ex As Exception
                ApplicationModel.AppMsgBox.LogErrorMsg("Set_ChartOptionsXML", ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Opens the bar-count dialog non-modally with the current count; the result is handled in
    ''' OnPriceBarEditDialogClosing, not here.
    ''' </summary>
    Private Sub EditBarsMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EditNoOfBarsMenuItem.Click
        Dim dlg As New PTPriceBarEditDialog
        dlg.Bars = mNofBars
        AddHandler dlg.FormClosing, AddressOf OnPriceBarEditDialogClosing
        dlg.ShowNonModalOnTop()
    End Sub

    Private Sub OnPriceBarEditDialogClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        Dim dlg As PTPriceBarEditDialog = CType(sender, PTPriceBarEditDialog)
        ' Only an OK close stores the new count and reloads history; any other close leaves
        ' mNofBars unchanged.
        If dlg.DialogResult = DialogResult.OK Then
            mNofBars = dlg.Bars
            GetHistory()
        End If
    End Sub

    ''' <summary>
    ''' Switches the chart to the product chosen in the combo; nothing happens while mLoading is
    ''' set.
    ''' </summary>
    Private Sub InstrumentToolStripComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InstrumentToolStripComboBox.SelectedIndexChanged

        If Not mLoading Then

            Dim selectedProduct As Models.Instrument

            selectedProduct = CType(Me.InstrumentToolStripComboBox.SelectedItem, Models.Instrument)

            If selectedProduct IsNot Nothing Then
                ' added to fix MS02902
                ' when the market is closed and the product is changed while the chart is open,
                ' loading the new history could throw an Object reference exception

                Me.ChartFXChart.Enabled = False
                ' Real-time updates and the price flag are cleared before the data is reset, so
                ' nothing writes to the chart while the symbol is switching.
                readyForRealTimeUpdates = False
                currentPriceAvailable = False

                ' The order lines belong to the old symbol, so they are removed along with the
                ' data.
                ClearOpenPositionGridLines()

                'remove all data
                Me.ChartFXChart.ResetData()

                ' The instrument's ID becomes the symbol used by the titles, the history load and
                ' order-line matching.
                mSymbol = selectedProduct.ID

                SetWindowTitle()

                ' Tells the load's completion handler to draw this symbol's open positions and
                ' pending orders.
                symbolChanged = True

                SetPriceAvailabilityFlag()

                ' Without a current price no load starts: the chart stays disabled and empty, and
                ' readyForRealTimeUpdates stays False.
                If currentPriceAvailable Then
                    GetHistory()
                End If

            End If

            ' The workspace is notified even when the selected item was Nothing.
            NotifyWorkspaceChanged()

        End If

    End Sub

    ''' <summary>
    ''' Sets currentPriceAvailable from whether the application has a current price for mSymbol;
    ''' callers use it to decide whether GetHistory runs.
    ''' </summary>
    Private Sub SetPriceAvailabilityFlag()
        If Main.ptApplication.getCurrentPrice(mSymbol) IsNot Nothing Then
            currentPriceAvailable = True
        Else
            currentPriceAvailable = False
        End If
    End Sub

    ''' <summary>
    ''' Applies the checked state of the view menu item to every open-position and pending-order
    ''' grid line; stop, limit and other custom grid lines are not touched.
    ''' </summary>
    Friend Sub SetOpenPositionsPendingOrdersVisibility()

        For Each gridLineObj As Object In Me.ChartFXChart.AxisY.CustomGridLines
            If TypeOf gridLineObj Is OpenPosPendingOrderGridLine Then
                CType(gridLineObj, OpenPosPendingOrderGridLine).Visible = Me.ViewOpenPositionsPendingOrdersMenuItem.Checked
            End If
        Next


    End Sub

    ''' <summary>
    ''' Draws a grid line, with its balloon, at the fill price of each open spot position and at the
    ''' requested price of each pending order on the charted product.
    ''' </summary>
    Private Sub DisplayOpenPositions()
        ' Old lines are removed first, so repeated calls do not stack duplicates; with no
        ' positions list, the chart is left without order lines.
        ClearOpenPositionGridLines()
        If mOpenPositions Is Nothing Then Return
        For Each position As IBTOpenPosition In mOpenPositions
            ' Only spot positions whose product short name equals mSymbol are drawn.
            If position.isSpot AndAlso Models.Application.ApplicationModel.SymbolShortName(position.Product) = mSymbol Then
                ' Pending orders sit at the requested price, which becomes 0 when none is set, and
                ' open positions sit at the fill price.
                Dim price As Double = If(position.isPending, position.RequestedPrice.GetValueOrDefault(), position.Filled)
                ' The text is the localized buy or sell label, the quantity and the price
                ' formatted for the symbol, for example the buy label followed by " 1000 @ " and
                ' the formatted price.
                Dim description As String = mStrings.GetValue(If(position.isBuy, "lbl.buy", "lbl.sell")) & " " & position.Quantity & " @ " & Utilities.Format.FormatPrice(price, mSymbol, False)
                Dim gridLine As New OpenPosPendingOrderGridLine(price, position.OrderNumber, description, position)
                Me.ChartFXChart.AxisY.CustomGridLines.Add(gridLine)
                ' The balloon is added to the annotations separately from the line, and
                ' ClearOpenPositionGridLines removes both.
                Me.ChartFXChart.ChartAnnotations.List.Add(gridLine.LableBallon)
            End If
        Next
        ' New lines take the current menu state, so they start hidden when the view item is
        ' unchecked.
        SetOpenPositionsPendingOrdersVisibility()
    End Sub

    Private Sub ClearOpenPositionGridLines()

        ' this is necessary 
        ' if one tries to use foreach loop , it throws an exception
        ' If we remove the item which we are currently viewing the next item in the list is not accessible.
        ' So first we build a list of items and then remove them

        Dim list As New List(Of OpenPosPendingOrderGridLine)

        Dim gridLineObj As Object
        For Each gridLineObj In Me.ChartFXChart.AxisY.CustomGridLines
            If TypeOf gridLineObj Is OpenPosPendingOrderGridLine Then
                list.Add(CType(gridLineObj, OpenPosPendingOrderGridLine))
            End If
        Next

        ' Each line's balloon is removed with it, so no label is left behind.
        For Each gridLine As OpenPosPendingOrderGridLine In list
            Me.ChartFXChart.AxisY.CustomGridLines.Remove(gridLine)
            Me.ChartFXChart.ChartAnnotations.List.Remove(gridLine.LableBallon)
        Next

    End Sub

    ''' <summary>
    ''' Applies a time-scale command: it stores the new bar duration, sets the X axis labels to Date
    ''' for daily and monthly bars, DateTime for minute bars and Time for ticks, and reloads history
    ''' when a current price exists.
    ''' </summary>
    Private Sub ProcessTimeScaleMenuCommands(commandID As Integer)

        ' Chart type items are enabled for all modes except ticks
        EnableChartTypeMenuItemsForNonTicksMode(True)

        ' commandID is an Integer compared with the enum values; an unknown value matches no case
        ' and changes nothing, but the window title is still refreshed and the workspace still
        ' notified.
        Select Case commandID

            Case PriceBarDurationCommandIDs.Daily
                mPriceBarDurationID = PriceBarDurationCommandIDs.Daily
                Me.ChartFXChart.AxisX.LabelsFormat.Format = AxisFormat.Date
                SetPriceAvailabilityFlag()
                If currentPriceAvailable Then
                    GetHistory()
                End If
            Case PriceBarDurationCommandIDs.FifteenMinutes
                mPriceBarDurationID = PriceBarDurationCommandIDs.FifteenMinutes
                Me.ChartFXChart.AxisX.LabelsFormat.Format = AxisFormat.DateTime
                SetPriceAvailabilityFlag()
                If currentPriceAvailable Then
                    GetHistory()
                End If
            Case PriceBarDurationCommandIDs.FiveMinutes
                mPriceBarDurationID = PriceBarDurationCommandIDs.FiveMinutes
                Me.ChartFXChart.AxisX.LabelsFormat.Format = AxisFormat.DateTime
                SetPriceAvailabilityFlag()
                If currentPriceAvailable Then
                    GetHistory()
                End If
            Case PriceBarDurationCommandIDs.Monthly
                mPriceBarDurationID = PriceBarDurationCommandIDs.Monthly
                Me.ChartFXChart.AxisX.LabelsFormat.Format = AxisFormat.Date
                SetPriceAvailabilityFlag()
                If currentPriceAvailable Then
                    GetHistory()
                End If
            Case PriceBarDurationCommandIDs.OneMinute
                mPriceBarDurationID = PriceBarDurationCommandIDs.OneMinute
                Me.ChartFXChart.AxisX.LabelsFormat.Format = AxisFormat.DateTime
                SetPriceAvailabilityFlag()
                If currentPriceAvailable Then
                    GetHistory()
                End If
            Case PriceBarDurationCommandIDs.SixtyMinutes
                mPriceBarDurationID = PriceBarDurationCommandIDs.SixtyMinutes
                Me.ChartFXChart.AxisX.LabelsFormat.Format = AxisFormat.DateTime
                SetPriceAvailabilityFlag()
                If currentPriceAvailable Then
                    GetHistory()
                End If
            Case PriceBarDurationCommandIDs.ThirtyMinutes
                mPriceBarDurationID = PriceBarDurationCommandIDs.ThirtyMinutes
                Me.ChartFXChart.AxisX.LabelsFormat.Format = AxisFormat.DateTime
                SetPriceAvailabilityFlag()
                If currentPriceAvailable Then
                    GetHistory()
                End If
            Case PriceBarDurationCommandIDs.Ticks
                ' The line chart type is selected through its menu item before the other chart
                ' types are disabled, and before mPriceBarDurationID changes to Ticks.
                Me.ChartTypeLineMenuItem.PerformClick()
                EnableChartTypeMenuItemsForNonTicksMode(False)
                mPriceBarDurationID = PriceBarDurationCommandIDs.Ticks
                Me.ChartFXChart.AxisX.LabelsFormat.Format = AxisFormat.Time
                SetPriceAvailabilityFlag()
                If currentPriceAvailable Then
                    GetHistory()
                End If
            Case PriceBarDurationCommandIDs.TwoMinutes
                mPriceBarDurationID = PriceBarDurationCommandIDs.TwoMinutes
                Me.ChartFXChart.AxisX.LabelsFormat.Format = AxisFormat.DateTime
                SetPriceAvailabilityFlag()
                If currentPriceAvailable Then
                    GetHistory()
                End If
        End Select
        ' These run after GetHistory has only started its background load, so they do not wait for
        ' the data.
        SetWindowTitle()
        NotifyWorkspaceChanged()

    End Sub

#End Region

End Class

End Namespace
