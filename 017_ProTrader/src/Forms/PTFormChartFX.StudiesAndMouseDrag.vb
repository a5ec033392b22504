' Keeps the ChartFX price chart's chart-type, time-scale and study menu items in step with the
' chart, loads toolbar and menu icons from configured image files, and turns a finished mouse drag
' into either a history reload or an analytical drawing. The drag logic reads xPointOnMouseDown
' and xPointOnMouseUp, which this file never assigns, and uses actionOnMouseDrag as the current
' drag mode. ProcessMouseDragAction consumes the two indices and puts the mode back to Draging
' after each drawing, so a drawing tool applies to one drag only. A plain drag changes mNofBars,
' capped by mMaxNoOfBars, and calls GetHistory. The file also opens an order form for an open
' position and snaps a price to the nearest listed option strike.
Option Explicit On
Option Strict On
Option Infer On

Imports BridgeTraderInterfaces
Imports ChartFX.WinForms
Imports ChartFX.WinForms.Annotation
Imports ChartFX.WinForms.Adornments
Imports ChartFX.WinForms.Financial
Imports System.Windows
Imports System.Drawing.Drawing2D
Imports FxBPricesInterfaces
Imports Telerik.WinControls.UI
Imports EvtaTro.Tools.VolatilityPricingModel.UI.DevEx
Imports EvtaTro.Tools.RiskManager.UI.DevEx
Imports EvtaTro.Tools.StrategyOptimizer.UI.DevEx
Imports EvtaTro.Tools.OptionCalculator.UI.DevEx
Imports EvtaTro.Tools.MarginCalculator.UI.DevEx
Namespace Forms
Partial Public Class PTFormChartFX
    Inherits PTFormPrices

    ''' <summary>
    ''' Enables or disables only the high-low-close, open-high-low-close and candlestick items, each
    ''' in both the main menu and the toolbar drop-down; the line chart items are not touched, so a
    ''' line display stays selectable when these are disabled.
    ''' </summary>
    Private Sub EnableChartTypeMenuItemsForNonTicksMode(enabled As Boolean)
        ChartTypeHiLowCloseMenuItem.Enabled = enabled
        ChartTypeOpenHiLowCloseMenuItem.Enabled = enabled
        ChartTypeCandlestickMenuItem.Enabled = enabled
        ChartTypeHiLowCloseToolbarMenuItem.Enabled = enabled
        ChartTypeOpenHiLowCloseToolbarMenuItem.Enabled = enabled
        ChartTypeCandlestickToolbarMenuItem.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Maps a stored command number to a time-scale menu handler and calls it directly with this
    ''' form as sender, so a restored setting takes the same path as a user click. For example, 4
    ''' runs the five-minute handler. Values outside 1 to 9 match no case and change nothing.
    ''' </summary>
    Private Sub InitializeTimeScaleMenuItems(commandID As Integer)
        Select Case commandID
            Case 1
                EditTimeScaleTicksMenuItem_Click(Me, New EventArgs())
            Case 2
                EditTimeScaleOneMinuteMenuItem_Click(Me, New EventArgs())
            Case 3
                EditTimeScaleTwoMinutesMenuItem_Click(Me, New EventArgs())
            Case 4
                EditTimeScaleFiveMinutesMenuItem_Click(Me, New EventArgs())
            Case 5
                EditTimeScale15MinutesMenuItem_Click(Me, New EventArgs())
            Case 6
                EditTimeScale30MinutesMenuItem_Click(Me, New EventArgs())
            Case 7
                EditTimeScale60MinutesMenuItem_Click(Me, New EventArgs())
            Case 8
                EditTimeScaleDailyMenuItem_Click(Me, New EventArgs())
            Case 9
                EditTimeScaleMonthlyMenuItem_Click(Me, New EventArgs())
        End Select
    End Sub

    ''' <summary>
    ''' Clears the check mark on all nine time-scale items so the caller can then check exactly one,
    ''' as the ticks click handler does.
    ''' </summary>
    Private Sub UncheckAllTimeScaleMenuItems()
        EditTimeScaleTicksMenuItem.Checked = False
        EditTimeScaleOneMinuteMenuItem.Checked = False
        EditTimeScaleTwoMinutesMenuItem.Checked = False
        EditTimeScaleFiveMinutesMenuItem.Checked = False
        EditTimeScale15MinutesMenuItem.Checked = False
        EditTimeScale30MinutesMenuItem.Checked = False
        EditTimeScale60MinutesMenuItem.Checked = False
        EditTimeScaleDailyMenuItem.Checked = False
        EditTimeScaleMonthlyMenuItem.Checked = False
    End Sub
    ''' <summary>
    ''' Clears both the main-menu and toolbar copies of the four chart-type items, so neither list
    ''' is left with a stale check before SetChartTypeSelectedIcon marks the current one.
    ''' </summary>
    Private Sub UncheckAllChartTypeMenuItems()
        ChartTypeLineMenuItem.Checked = False
        ChartTypeHiLowCloseMenuItem.Checked = False
        ChartTypeOpenHiLowCloseMenuItem.Checked = False
        ChartTypeCandlestickMenuItem.Checked = False
        ChartTypeLineToolbarMenuItem.Checked = False
        ChartTypeHiLowCloseToolbarMenuItem.Checked = False
        ChartTypeOpenHiLowCloseToolbarMenuItem.Checked = False
        ChartTypeCandlestickToolbarMenuItem.Checked = False
    End Sub
    ''' <summary>
    ''' Reads the chart's current PriceDisplay and checks the matching pair of menu and toolbar
    ''' items. It also copies that item's image onto the split button, so the button shows whatever
    ''' image LoadIcons gave the menu item.
    ''' </summary>
    Private Sub SetChartTypeSelectedIcon()
        UncheckAllChartTypeMenuItems()
        ' Each branch compares against the same PriceDisplay property, so only the first match is
        ' applied. A display other than these four leaves every item unchecked.
        If (ChartFXChart.ChartFXFinancial.Gallery.Analytical.PriceDisplay = PriceDisplay.Line) Then
            ChartTypeLineMenuItem.Checked = True
            ChartTypeLineToolbarMenuItem.Checked = True
            ChartTypeToolStripSplitButton.Image = ChartTypeLineMenuItem.Image
        ElseIf (ChartFXChart.ChartFXFinancial.Gallery.Analytical.PriceDisplay = PriceDisplay.HiLowClose) Then
            ChartTypeHiLowCloseMenuItem.Checked = True
            ChartTypeHiLowCloseToolbarMenuItem.Checked = True
            ChartTypeToolStripSplitButton.Image = ChartTypeHiLowCloseMenuItem.Image
        ElseIf (ChartFXChart.ChartFXFinancial.Gallery.Analytical.PriceDisplay = PriceDisplay.OpenHiLowClose) Then
            ChartTypeOpenHiLowCloseMenuItem.Checked = True
            ChartTypeOpenHiLowCloseToolbarMenuItem.Checked = True
            ChartTypeToolStripSplitButton.Image = ChartTypeOpenHiLowCloseMenuItem.Image
        ElseIf (ChartFXChart.ChartFXFinancial.Gallery.Analytical.PriceDisplay = PriceDisplay.Candlestick) Then
            ChartTypeCandlestickMenuItem.Checked = True
            ChartTypeCandlestickToolbarMenuItem.Checked = True
            ChartTypeToolStripSplitButton.Image = ChartTypeCandlestickMenuItem.Image
        Else

            ' No known chart type is displayed, so the split button gets no image rather than
            ' keeping the previous type's picture.
            ChartTypeToolStripSplitButton.Image = Nothing
        End If
        ' SetMasks runs after the check state is settled, whichever branch was taken, including
        ' the fallback.
        SetMasks()
    End Sub

#Region "Studies"

    ''' <summary>
    ''' Walks every value of the AnalyticalStudy enumeration and asks the chart's study collection
    ''' for it. Only the fifteen values listed below are acted on: if such a study exists but is
    ''' hidden, it is removed and its three menu entries (main menu, toolbar and chart context menu)
    ''' are unchecked. Hidden studies of any other kind stay in the collection.
    ''' </summary>
    Private Sub RemoveHiddenStudies()
        ' The loop runs over the enumeration values, not over the Studies collection, so removing
        ' a study inside the loop does not disturb the iteration.
        For Each AnalyticalStudy As AnalyticalStudy In System.Enum.GetValues(GetType(AnalyticalStudy))
            ' FindStudy runs for every enumeration value, including values with no case below. A
            ' Nothing result means that study is not on the chart, and each case checks for it
            ' before reading Visible.
            Dim foundStudy As Study = Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(AnalyticalStudy)
            Select Case AnalyticalStudy
                Case AnalyticalStudy.RelativeStrengthIndex
                    If foundStudy IsNot Nothing Then
                        If Not foundStudy.Visible Then
                            ' Removal and unchecking go together, so the menus keep reporting only
                            ' studies still in the collection.
                            Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(foundStudy)
                            Me.StudiesRelativeStrengthIndexMenuItem.Checked = False
                            Me.StudiesRelativeStrengthIndexToolbarMenuItem.Checked = False
                            Me.ContextMenuStudiesRelativeStrengthIndex.Checked = False
                        End If
                    End If
                Case AnalyticalStudy.AverageTrueRange
                    If foundStudy IsNot Nothing Then
                        If Not foundStudy.Visible Then
                            Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(foundStudy)
                            Me.StudiesAverageTrueRangeMenuItem.Checked = False
                            Me.StudiesAverageTrueRangeToolbarMenuItem.Checked = False
                            Me.ContextMenuStudiesAverageTrueRange.Checked = False
                        End If
                    End If
                Case AnalyticalStudy.CommodityChannelIndex
                    If foundStudy IsNot Nothing Then
                        If Not foundStudy.Visible Then
                            Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(foundStudy)
                            Me.StudiesCommodityChannelIndexMenuItem.Checked = False
                            Me.StudiesCommodityChannelIndexToolbarMenuItem.Checked = False
                            Me.ContextMenuStudiesCommodityChannelIndex.Checked = False
                        End If
                    End If
                Case AnalyticalStudy.DetrendedPriceOscillator
                    If foundStudy IsNot Nothing Then
                        If Not foundStudy.Visible Then
                            Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(foundStudy)
                            Me.StudiesDetrendedPriceOscillatorMenuItem.Checked = False
                            Me.StudiesDetrendedPriceOscillatorToolbarMenuItem.Checked = False
                            Me.ContextMenuStudiesDetrendedPriceOscillator.Checked = False
                        End If
                    End If
                Case AnalyticalStudy.MassIndex
                    If foundStudy IsNot Nothing Then
                        If Not foundStudy.Visible Then
                            Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(foundStudy)
                            Me.StudiesMassIndexMenuItem.Checked = False
                            Me.StudiesMassIndexToolbarMenuItem.Checked = False
                            Me.ContextMenuStudiesMassIndex.Checked = False
                        End If
                    End If
                Case AnalyticalStudy.Momentum
                    If foundStudy IsNot Nothing Then
                        If Not foundStudy.Visible Then
                            Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(foundStudy)
                            Me.StudiesMomentumMenuItem.Checked = False
                            Me.StudiesMomentumToolbarMenuItem.Checked = False
                            Me.ContextMenuStudiesMomentum.Checked = False
                        End If
                    End If
                Case AnalyticalStudy.PercentualRateOfChange
                    If foundStudy IsNot Nothing Then
                        If Not foundStudy.Visible Then
                            Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(foundStudy)
                            Me.StudiesPercentualRateOfChangeMenuItem.Checked = False
                            Me.StudiesPercentualRateOfChangeToolbarMenuItem.Checked = False
                            Me.ContextMenuStudiesPercentualRateOfChange.Checked = False
                        End If
                    End If
                Case AnalyticalStudy.Performance
                    If foundStudy IsNot Nothing Then
                        If Not foundStudy.Visible Then
                            Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(foundStudy)
                            Me.StudiesPerformanceMenuItem.Checked = False
                            Me.StudiesPerformanceToolbarMenuItem.Checked = False
                            Me.ContextMenuStudiesPerformance.Checked = False
                        End If
                    End If
                Case AnalyticalStudy.RateOfChange
                    If foundStudy IsNot Nothing Then
                        If Not foundStudy.Visible Then
                            Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(foundStudy)
                            Me.StudiesRateOfChangeMenuItem.Checked = False
                            Me.StudiesRateOfChangeToolbarMenuItem.Checked = False
                            Me.ContextMenuStudiesRateOfChange.Checked = False
                        End If
                    End If
                Case AnalyticalStudy.StandardDeviation
                    If foundStudy IsNot Nothing Then
                        If Not foundStudy.Visible Then
                            Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(foundStudy)
                            Me.StudiesStandardDeviationMenuItem.Checked = False
                            Me.StudiesStandardDeviationToolbarMenuItem.Checked = False
                            Me.ContextMenuStudiesStandardDeviation.Checked = False
                        End If
                    End If
                Case AnalyticalStudy.Stochastics
                    If foundStudy IsNot Nothing Then
                        If Not foundStudy.Visible Then
                            Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(foundStudy)
                            Me.StudiesStochasticsMenuItem.Checked = False
                            Me.StudiesStochasticsToolbarMenuItem.Checked = False
                            Me.ContextMenuStudiesStochastics.Checked = False
                        End If
                    End If
                Case AnalyticalStudy.TRIX
                    If foundStudy IsNot Nothing Then
                        If Not foundStudy.Visible Then
                            Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(foundStudy)
                            Me.StudiesTRIXMenuItem.Checked = False
                            Me.StudiesTRIXToolbarMenuItem.Checked = False
                            Me.ContextMenuStudiesTRIX.Checked = False
                        End If
                    End If
                Case AnalyticalStudy.VerticalHorizontalFilter
                    If foundStudy IsNot Nothing Then
                        If Not foundStudy.Visible Then
                            Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(foundStudy)
                            Me.StudiesVerticalHorizontalFilterMenuItem.Checked = False
                            Me.StudiesVerticalHorizontalFilterToolbarMenuItem.Checked = False
                            Me.ContextMenuStudiesVerticalHorizontalFilter.Checked = False
                        End If
                    End If
                ' The chart's ChaikinsVolatility study is tied to the items named
                ' VolatilityChaikins.
                Case AnalyticalStudy.ChaikinsVolatility
                    If foundStudy IsNot Nothing Then
                        If Not foundStudy.Visible Then
                            Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(foundStudy)
                            Me.StudiesVolatilityChaikinsMenuItem.Checked = False
                            Me.StudiesVolatilityChaikinsToolbarMenuItem.Checked = False
                            Me.ContextMenuStudiesVolatilityChaikins.Checked = False
                        End If
                    End If
                Case AnalyticalStudy.WilliamsR
                    If foundStudy IsNot Nothing Then
                        If Not foundStudy.Visible Then
                            Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(foundStudy)
                            Me.StudiesWilliamsRMenuItem.Checked = False
                            Me.StudiesWilliamsRToolbarMenuItem.Checked = False
                            Me.ContextMenuStudiesWilliamsR.Checked = False
                        End If
                    End If
            End Select
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Turns off ChartFX's built-in context menus, then sets images on toolbar buttons and menu
    ''' items from eleven icon files resolved through the configuration. Each block works on its
    ''' own. An empty path skips the icon, and any exception while loading it is swallowed, so that
    ''' control keeps its previous image and the remaining icons still load.
    ''' </summary>
    Private Sub LoadIcons()
        ' Switching off the chart's own context menus leaves the form's ContextMenu items as the
        ' right-click menu.
        Me.ChartFXChart.ContextMenus = False
        ' imageFileName turns the bare icon name into a path; the IsNullOrEmpty check treats an
        ' empty result as no icon.
        Dim iconfile As String = ProTrader.Main.config.imageFileName("chartfx_datagrid.ico")
        Dim aIcon As Drawing.Icon
        If (Not String.IsNullOrEmpty(iconfile)) Then
            Try
                aIcon = New System.Drawing.Icon(iconfile)
                ' The button gets a bitmap made from the icon, and then the icon object is
                ' disposed, since only the bitmap is kept.
                Me.DataGridToolStripButton.Image = aIcon.ToBitmap
                aIcon.Dispose()
                ' The menu items are given the same Image instance as the toolbar button, so
                ' replacing or disposing that image later affects all three controls.
                Me.ToolsDataGridMenuItem.Image = Me.DataGridToolStripButton.Image
                ' The context menu item is assigned only when every earlier step in this Try
                ' succeeded; a failure leaves all three images unchanged.
                Me.ContextMenuDataGrid.Image = Me.DataGridToolStripButton.Image
            Catch ex As Exception

            End Try
        End If

        ' The print icon goes only on the toolbar button; no menu item shares it.
        iconfile = ProTrader.Main.config.imageFileName("chartfx_print.ico")
        If (Not String.IsNullOrEmpty(iconfile)) Then
            Try
                aIcon = New System.Drawing.Icon(iconfile)
                Me.PrintToolStripButton.Image = aIcon.ToBitmap
                aIcon.Dispose()
            Catch ex As Exception

            End Try
        End If

        ' The zoom icon is shared with the Tools menu item but not with any context menu entry.
        iconfile = ProTrader.Main.config.imageFileName("chartfx_zoom.ico")
        If (Not String.IsNullOrEmpty(iconfile)) Then
            Try
                aIcon = New System.Drawing.Icon(iconfile)
                Me.ZoomInToolStripButton.Image = aIcon.ToBitmap
                aIcon.Dispose()
                Me.ToolsZoomInMenuItem.Image = Me.ZoomInToolStripButton.Image
            Catch ex As Exception

            End Try
        End If

        ' The drawing-features image is reused by the context menu, so both entry points look the
        ' same.
        iconfile = ProTrader.Main.config.imageFileName("chartfx_drawing.ico")
        If (Not String.IsNullOrEmpty(iconfile)) Then
            Try
                aIcon = New System.Drawing.Icon(iconfile)
                Me.DrawingFeaturesToolStripDropDownButton.Image = aIcon.ToBitmap
                aIcon.Dispose()
                Me.ContextMenuDrawingFeatures.Image = Me.DrawingFeaturesToolStripDropDownButton.Image
            Catch ex As Exception

            End Try
        End If

        ' The studies drop-down and its context menu entry share one image.
        iconfile = ProTrader.Main.config.imageFileName("chartfx_studies.ico")
        If (Not String.IsNullOrEmpty(iconfile)) Then
            Try
                aIcon = New System.Drawing.Icon(iconfile)
                Me.StudiesToolStripDropDownButton.Image = aIcon.ToBitmap
                aIcon.Dispose()
                Me.ContextMenuStudies.Image = Me.StudiesToolStripDropDownButton.Image
            Catch ex As Exception

            End Try
        End If

        ' The legend box image appears on the toolbar, the View menu and the context menu.
        iconfile = ProTrader.Main.config.imageFileName("chartfx_legend_box.ico")
        If (Not String.IsNullOrEmpty(iconfile)) Then
            Try
                aIcon = New System.Drawing.Icon(iconfile)
                Me.LegendBoxToolStripButton.Image = aIcon.ToBitmap
                aIcon.Dispose()
                Me.ViewLegendBoxMenuItem.Image = Me.LegendBoxToolStripButton.Image
                Me.ContextMenuLegendBox.Image = Me.LegendBoxToolStripButton.Image
            Catch ex As Exception

            End Try
        End If

        ' The clipboard copy icon is set on the toolbar drop-down only.
        iconfile = ProTrader.Main.config.imageFileName("chartfx_copy.ico")
        If (Not String.IsNullOrEmpty(iconfile)) Then
            Try
                aIcon = New System.Drawing.Icon(iconfile)
                Me.ClipboardCopyToolStripDropDownButton.Image = aIcon.ToBitmap
                aIcon.Dispose()
            Catch ex As Exception

            End Try
        End If

        ' For the chart types the toolbar item is loaded first and the main-menu item copies it.
        ' SetChartTypeSelectedIcon later takes its split-button image from the main-menu item.
        iconfile = ProTrader.Main.config.imageFileName("chartfx_line.ico")
        If (Not String.IsNullOrEmpty(iconfile)) Then
            Try
                aIcon = New System.Drawing.Icon(iconfile)
                Me.ChartTypeLineToolbarMenuItem.Image = aIcon.ToBitmap
                aIcon.Dispose()
                Me.ChartTypeLineMenuItem.Image = Me.ChartTypeLineToolbarMenuItem.Image
            Catch ex As Exception

            End Try
        End If

        ' This is the high-low-close image, shared by the menu and toolbar items and used by the
        ' split button when that display is active.
        iconfile = ProTrader.Main.config.imageFileName("chartfx_hi_low_close.ico")
        If (Not String.IsNullOrEmpty(iconfile)) Then
            Try
                aIcon = New System.Drawing.Icon(iconfile)
                Me.ChartTypeHiLowCloseToolbarMenuItem.Image = aIcon.ToBitmap
                aIcon.Dispose()
                Me.ChartTypeHiLowCloseMenuItem.Image = Me.ChartTypeHiLowCloseToolbarMenuItem.Image
            Catch ex As Exception

            End Try
        End If

        ' This is the open-high-low-close image, which follows the same pattern as the other chart
        ' types.
        iconfile = ProTrader.Main.config.imageFileName("chartfx_open_hi_low_close.ico")
        If (Not String.IsNullOrEmpty(iconfile)) Then
            Try
                aIcon = New System.Drawing.Icon(iconfile)
                Me.ChartTypeOpenHiLowCloseToolbarMenuItem.Image = aIcon.ToBitmap
                aIcon.Dispose()
                Me.ChartTypeOpenHiLowCloseMenuItem.Image = Me.ChartTypeOpenHiLowCloseToolbarMenuItem.Image
            Catch ex As Exception

            End Try
        End If

        ' This is the candlestick image, the last of the four chart-type icons
        ' SetChartTypeSelectedIcon can copy.
        iconfile = ProTrader.Main.config.imageFileName("chartfx_candlestick.ico")
        If (Not String.IsNullOrEmpty(iconfile)) Then
            Try
                aIcon = New System.Drawing.Icon(iconfile)
                Me.ChartTypeCandlestickToolbarMenuItem.Image = aIcon.ToBitmap
                aIcon.Dispose()
                Me.ChartTypeCandlestickMenuItem.Image = Me.ChartTypeCandlestickToolbarMenuItem.Image
            Catch ex As Exception

            End Try
        End If

    End Sub
    ''' <summary>
    ''' Runs after a drag has ended. xPointOnMouseDown and xPointOnMouseUp are data-point indices,
    ''' and Integer.MinValue marks one that was not captured. In Draging mode the drag reloads
    ''' history, unless the chart is zoomed. In a drawing mode it adds one drawing of that kind,
    ''' spanning the two points, and returns to Draging.
    ''' </summary>
    Private Sub ProcessMouseDragAction()
        ' If either end is missing, no drawing can be placed, so any pending drawing mode is
        ' dropped and the next drag acts as a plain drag.
        If (xPointOnMouseDown = Integer.MinValue OrElse xPointOnMouseUp = Integer.MinValue) Then
            actionOnMouseDrag = ProTrader.Controls.PTChartFX.MouseDragDrawings.Draging
            Return
        End If
        Select Case actionOnMouseDrag
            Case ProTrader.Controls.PTChartFX.MouseDragDrawings.Draging
                ' While the chart is zoomed a plain drag does not change the bar count or reload
                ' history.
                If ChartFXChart.Zoom = False Then
                    FetchDataOnMouseDrag()
                End If

            Case ProTrader.Controls.PTChartFX.MouseDragDrawings.DrawingGann
                ' Each drawing mode adds a new drawing to the chart's analytical drawings
                ' collection. Its start and end dates come from the X value of series 0 at the
                ' press index and the release index, read as OLE Automation dates.
                Dim DrawingFeature As DrawingFeature = Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Drawings.Add(AnalyticalDrawing.Gann)
                ' The dates follow the drag direction, so a right-to-left drag gives a StartDate
                ' later than the EndDate.
                DrawingFeature.StartDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseDown))
                DrawingFeature.EndDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseUp))
                DrawingFeature.Line.Color = System.Drawing.Color.Blue
                ' Resetting the mode means the next drag pans or reloads again; the user has to
                ' pick a drawing tool again for another drawing.
                actionOnMouseDrag = ProTrader.Controls.PTChartFX.MouseDragDrawings.Draging
            Case ProTrader.Controls.PTChartFX.MouseDragDrawings.DrawingFibonacciArcs
                ' The Fibonacci arcs case uses the same point-to-date mapping, drawn in green.
                Dim DrawingFeature As DrawingFeature = Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Drawings.Add(AnalyticalDrawing.FibonacciArcs)
                DrawingFeature.StartDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseDown))
                DrawingFeature.EndDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseUp))
                DrawingFeature.Line.Color = System.Drawing.Color.Green
                actionOnMouseDrag = ProTrader.Controls.PTChartFX.MouseDragDrawings.Draging
            Case ProTrader.Controls.PTChartFX.MouseDragDrawings.DrawingFibonacciFan
                ' The Fibonacci fan case uses the same mapping, drawn in red.
                Dim DrawingFeature As DrawingFeature = Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Drawings.Add(AnalyticalDrawing.FibonacciFan)
                DrawingFeature.StartDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseDown))
                DrawingFeature.EndDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseUp))
                DrawingFeature.Line.Color = System.Drawing.Color.Red
                actionOnMouseDrag = ProTrader.Controls.PTChartFX.MouseDragDrawings.Draging
            Case ProTrader.Controls.PTChartFX.MouseDragDrawings.DrawingFibonacciRetracements
                ' The Fibonacci retracements case uses the same mapping, drawn in dark red.
                Dim DrawingFeature As DrawingFeature = Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Drawings.Add(AnalyticalDrawing.FibonacciRetracements)
                DrawingFeature.StartDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseDown))
                DrawingFeature.EndDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseUp))
                DrawingFeature.Line.Color = System.Drawing.Color.DarkRed
                actionOnMouseDrag = ProTrader.Controls.PTChartFX.MouseDragDrawings.Draging
            Case ProTrader.Controls.PTChartFX.MouseDragDrawings.DrawingFibonacciTimeZones
                ' The Fibonacci time zones case uses the same mapping, drawn in brown.
                Dim DrawingFeature As DrawingFeature = Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Drawings.Add(AnalyticalDrawing.FibonacciTimeZones)
                DrawingFeature.StartDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseDown))
                DrawingFeature.EndDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseUp))
                DrawingFeature.Line.Color = System.Drawing.Color.Brown
                actionOnMouseDrag = ProTrader.Controls.PTChartFX.MouseDragDrawings.Draging
            Case ProTrader.Controls.PTChartFX.MouseDragDrawings.DrawingMidpointTirone
                ' The MidpointTirone case uses the same mapping, drawn in dark magenta.
                Dim DrawingFeature As DrawingFeature = Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Drawings.Add(AnalyticalDrawing.MidpointTirone)
                DrawingFeature.StartDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseDown))
                DrawingFeature.EndDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseUp))
                DrawingFeature.Line.Color = System.Drawing.Color.DarkMagenta
                actionOnMouseDrag = ProTrader.Controls.PTChartFX.MouseDragDrawings.Draging
            Case ProTrader.Controls.PTChartFX.MouseDragDrawings.DrawingMeanTirone
                ' The MeanTirone case uses the same mapping, drawn in dark orange.
                Dim DrawingFeature As DrawingFeature = Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Drawings.Add(AnalyticalDrawing.MeanTirone)
                DrawingFeature.StartDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseDown))
                DrawingFeature.EndDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseUp))
                DrawingFeature.Line.Color = System.Drawing.Color.DarkOrange
                actionOnMouseDrag = ProTrader.Controls.PTChartFX.MouseDragDrawings.Draging
            Case ProTrader.Controls.PTChartFX.MouseDragDrawings.DrawingSpeedResistanceLines
                ' The speed resistance lines case uses the same mapping, drawn in orange.
                Dim DrawingFeature As DrawingFeature = Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Drawings.Add(AnalyticalDrawing.SpeedResistanceLines)
                DrawingFeature.StartDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseDown))
                DrawingFeature.EndDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseUp))
                DrawingFeature.Line.Color = System.Drawing.Color.Orange
                actionOnMouseDrag = ProTrader.Controls.PTChartFX.MouseDragDrawings.Draging
            Case ProTrader.Controls.PTChartFX.MouseDragDrawings.DrawingQuadrantLines
                ' The quadrant lines case uses the same mapping, drawn in dark blue.
                Dim DrawingFeature As DrawingFeature = Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Drawings.Add(AnalyticalDrawing.QuadrantLines)
                DrawingFeature.StartDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseDown))
                DrawingFeature.EndDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseUp))
                DrawingFeature.Line.Color = System.Drawing.Color.DarkBlue
                actionOnMouseDrag = ProTrader.Controls.PTChartFX.MouseDragDrawings.Draging
            Case ProTrader.Controls.PTChartFX.MouseDragDrawings.TrendLine
                ' The trend line case, the last one, uses the same mapping in black. Any mode
                ' value with no case leaves the chart and actionOnMouseDrag unchanged.
                Dim DrawingFeature As DrawingFeature = Me.ChartFXChart.ChartFXFinancial.Gallery.Analytical.Drawings.Add(AnalyticalDrawing.TrendLine)
                DrawingFeature.StartDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseDown))
                DrawingFeature.EndDate = Date.FromOADate(Me.ChartFXChart.Data.X(0, xPointOnMouseUp))
                DrawingFeature.Line.Color = System.Drawing.Color.Black
                actionOnMouseDrag = ProTrader.Controls.PTChartFX.MouseDragDrawings.Draging
        End Select
    End Sub
    ''' <summary>
    ''' Turns the drag width in data points into a new bar count. Dragging right adds bars and
    ''' dragging left removes them. For example, with mNofBars = 100, down = 40 and up = 70 the new
    ''' count is 130. With mMaxNoOfBars = 120 it is capped to 120, and GetHistory is called. A drag
    ''' from 70 back to 40 gives 70 instead.
    ''' </summary>
    Private Sub FetchDataOnMouseDrag()
        ' This check repeats the caller's guard, so the method also returns early when called on
        ' its own with an unset end.
        If xPointOnMouseDown = Integer.MinValue OrElse xPointOnMouseUp = Integer.MinValue Then Return
        Dim difference As Integer = xPointOnMouseUp - xPointOnMouseDown
        ' A click without movement does not change the bar count or reload anything.
        If difference = 0 Then Return
        Dim actNofBars As Integer = mNofBars + xPointOnMouseUp - xPointOnMouseDown

        ' Only the upper bound is clamped; a large leftward drag can drive the result to zero or
        ' below.
        If actNofBars > mMaxNoOfBars Then
            actNofBars = mMaxNoOfBars
        End If

        ' A count of zero or less is ignored entirely, so mNofBars stays at its last positive
        ' value and no history is requested.
        If actNofBars > 0 Then
            mNofBars = actNofBars
            GetHistory()
        End If
    End Sub

    ''' <summary>
    ''' Opens a non-modal order form for an open option position and does nothing when the position
    ''' is Nothing. The group order form is used when the main form shows group items; otherwise the
    ''' order ticket view is used.
    ''' </summary>
    Private Sub ChangeOrClose(ByVal openPosition As IBTOpenPosition)
        If Not openPosition Is Nothing Then
            Dim ChangeClose As ProTrader.Base.IOrderForm
            If Main.mainForm.GroupItemsVisible Then
                ChangeClose = New PTFormGroupOrder(False, False)
            Else
                ChangeClose = New PTFormOrderTicketView(False, False)
            End If

            ' The product is reduced to its short symbol name before it is handed to the order
            ' form.
            Dim symbolName As String = Models.Application.ApplicationModel.SymbolShortName(openPosition.Product)
            Dim optiontype As fxbOptionType
            ' The option type is taken from the position's isPut flag, so anything that is not a
            ' put is treated as a call.
            If openPosition.isPut = True Then
                optiontype = fxbOptionType.fxbPut
            Else
                optiontype = fxbOptionType.fxbCall
            End If

            Dim operationType As Models.PTOrderOperationType
            ' A position that is still pending opens the form in cancel mode; a filled position
            ' opens it for change or close.
            If openPosition.isPending Then
                operationType = Models.PTOrderOperationType.CancelOptionOrder
            Else
                operationType = Models.PTOrderOperationType.ChangeOrCloseOptionPosition
            End If

            ' The expiry month is passed as the month number in text, so a March expiry becomes
            ' "3".
            ChangeClose.InitializeForm(operationType, symbolName, Nothing, openPosition, optiontype, 0, CStr(openPosition.ExpirationDate.Month))
            ' DirectCast needs the chosen form to be a PTForm, or it throws InvalidCastException.
            ' ShowNonModalOnTop keeps the chart window usable while the order form is open.
            DirectCast(ChangeClose, PTForm).ShowNonModalOnTop()
        End If
    End Sub
    ''' <summary>
    ''' Snaps a price to the nearest strike found in the call and put quote ranges for the first
    ''' listed expiry. Double.NegativeInfinity is the "no strike" result for NaN or infinite input,
    ''' a missing range, or an empty strike list.
    ''' </summary>
    Private Function GetClosestOptionStrike(ByVal userSelectedStrikeValue As Double) As Double
        If Double.IsInfinity(userSelectedStrikeValue) OrElse Double.IsNaN(userSelectedStrikeValue) Then Return Double.NegativeInfinity
        ' get strike price list
        Dim firstExpiryDate As String = Main.ptApplication.ExpiryList(Symbol)(0).valueObject.tenor
        ' Both ranges are fetched for the same symbol and tenor, one for calls and one for puts,
        ' so the search covers strikes that exist on only one side.
        Dim callRange As FxBPricesInterfaces.IOptionQuoteRange = Models.Application.ApplicationModel.FxbRemoteCurrent.GetOptionQuoteRange(mSymbol, firstExpiryDate, fxbOptionType.fxbCall)
        Dim putRange As FxBPricesInterfaces.IOptionQuoteRange = Models.Application.ApplicationModel.FxbRemoteCurrent.GetOptionQuoteRange(mSymbol, firstExpiryDate, fxbOptionType.fxbPut)

        ' If either side returns Nothing, no strike is reported, even when the other side has
        ' data.
        If putRange Is Nothing OrElse callRange Is Nothing Then Return Double.NegativeInfinity

        callRange.CacheTimeout_ms = mMaxNoOfBars
        putRange.CacheTimeout_ms = mMaxNoOfBars

        ' Get the putRange and callRange for a specific expirydate (first expiry date)
        Dim strikeList As New List(Of Double)
        ' The ranges are indexed from 1 to Count. Strikes are added in first-seen order, calls
        ' before puts, and Contains uses exact Double equality to skip duplicates.
        For i As Integer = 1 To callRange.Count
            If Not strikeList.Contains(callRange(i).StrikePrice) Then strikeList.Add(callRange(i).StrikePrice)
        Next
        For i As Integer = 1 To putRange.Count
            If Not strikeList.Contains(putRange(i).StrikePrice) Then strikeList.Add(putRange(i).StrikePrice)
        Next

        ' This guard makes the strikeList(0) read below valid.
        If strikeList.Count < 1 Then Return Double.NegativeInfinity

        ' A linear scan keeps the index with the smallest absolute distance. Because the
        ' comparison is strictly greater-than, a tie keeps the earlier strike. For example, for
        ' strikes 1.10, 1.12 and 1.14 and the price 1.125, the distances are 0.025, 0.005 and
        ' 0.015, so the result is 1.12.
        Dim closestStrikeItemIndex As Integer = 0
        Dim strikeDifferenceAbsolute As Double = Math.Abs(userSelectedStrikeValue - strikeList(0))
        Dim newCompare As Double
        For i As Integer = 1 To strikeList.Count - 1
            newCompare = Math.Abs(userSelectedStrikeValue - strikeList(i))
            If strikeDifferenceAbsolute > newCompare Then
                strikeDifferenceAbsolute = newCompare
                closestStrikeItemIndex = i
            End If
        Next
        Return strikeList(closestStrikeItemIndex)
    End Function

#Region "Menu Click Events"


    ''' <summary>
    ''' Ticks selection: clears all time-scale checks, marks ticks, and passes command 1 on. That is
    ''' the same number InitializeTimeScaleMenuItems maps back to this handler.
    ''' </summary>
    Private Sub EditTimeScaleTicksMenuItem_Click(sender As Object, e As EventArgs) Handles EditTimeScaleTicksMenuItem.Click
        Me.UncheckAllTimeScaleMenuItems()
        Me.EditTimeScaleTicksMenuItem.Checked = True
        ProcessTimeScaleMenuCommands(1)
    End Sub

#End Region

End Class
End Namespace
