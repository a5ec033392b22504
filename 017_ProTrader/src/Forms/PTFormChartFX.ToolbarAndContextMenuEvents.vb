' Handles the chart form's study, drawing-tool, order-ticket and data-grid commands, and tracks
' the mouse over the chart panes. Each study has one main menu item that adds or removes the
' ChartFX study and then copies its checked state onto the matching toolbar and context-menu
' items. Those toolbar and context-menu items only forward to the main item through PerformClick,
' so the add/remove logic runs in one place. Drawing commands store a drawing kind in
' actionOnMouseDrag, and order commands open an order ticket seeded with the symbol and the price
' under the mouse (yValueOnMousUp). A small grid-line class pairs a price line with a fixed
' balloon label and the position it belongs to.
Imports System.Drawing.Drawing2D
Imports BridgeTraderInterfaces
Imports ProTrader.Controls
Imports ChartFX.WinForms
Imports FxBPricesInterfaces
Imports FxBPrices.FxBPricesLib

Imports BridgeTraderInterfaces.CustomerAccounts
Imports ProTrader.Controls.PTChartFX
Imports ChartFX.WinForms.Annotation
Imports ChartFX.WinForms.Financial
Imports Models
Imports ProTrader.Base
Imports EvtaTro.Tools.Common.UI.DevEx

Namespace Forms

    Partial Public Class PTFormChartFX
        Inherits PTFormPrices


#Region "MEMBERS"


        '//In a zoomedin state when we place our mouse outside the chart at the end of minute bar
        'so our mouse is over a dead area in between charted minute and the status line, 
        'then mchartfx.MouseMove Event continuesly call the Paint method of ChartFX and hence shows increased CPU Usage.

#End Region


#Region "CONTROLS"

#End Region


#Region "CONTEXT MENUS (CHARTFX GRAPH)"



#End Region



#Region "STUDIES"


#Region "STUDIES CHARTFX STANDARD EVENT HANDLERS"


#Region "BOTTOM INDICATORS"


        ''' <summary>
        ''' Reads Checked after the click, so it expects the item's checked state to have flipped
        ''' already. It adds the study only when it is absent and checked, and removes it only when
        ''' it is present and unchecked. Any other combination does nothing, so the study is never
        ''' added twice.
        ''' </summary>
        Private Sub StudiesVolatilityChaikinsMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesVolatilityChaikinsMenuItem.Click

            Dim currentStudy As Study

            currentStudy = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(AnalyticalStudy.VolatilityChaikins)
            If currentStudy Is Nothing AndAlso StudiesVolatilityChaikinsMenuItem.Checked Then
                currentStudy = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(AnalyticalStudy.VolatilityChaikins)
                ' Only a newly added study gets black Y-axis text. A study removed and added again
                ' gets the colour set again here.
                currentStudy.AxisY.TextColor = Color.Black

                ' Runs only on the add path. Unchecking a study removes just that study and skips
                ' this call.
                RemoveHiddenStudies()
            ElseIf currentStudy IsNot Nothing AndAlso Not StudiesVolatilityChaikinsMenuItem.Checked Then
                ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(currentStudy)
            End If

            ' Copies the state to the other two entry points whichever one started the click.
            ' Setting Checked does not raise Click, so the forwarders below are not called again
            ' and there is no loop.
            StudiesVolatilityChaikinsToolbarMenuItem.Checked = StudiesVolatilityChaikinsMenuItem.Checked
            ContextMenuStudiesVolatilityChaikins.Checked = StudiesVolatilityChaikinsMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same find/add/remove and sync pattern as the Chaikins handler, for the Williams %R
        ''' study.
        ''' </summary>
        Private Sub StudiesWilliamsRMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesWilliamsRMenuItem.Click
            Dim currentStudy As Study

            currentStudy = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(AnalyticalStudy.WilliamsR)
            If currentStudy Is Nothing AndAlso StudiesWilliamsRMenuItem.Checked Then
                currentStudy = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(AnalyticalStudy.WilliamsR)
                currentStudy.AxisY.TextColor = Color.Black

                RemoveHiddenStudies()
            ElseIf currentStudy IsNot Nothing AndAlso Not StudiesWilliamsRMenuItem.Checked Then
                ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(currentStudy)
            End If
            StudiesWilliamsRToolbarMenuItem.Checked = StudiesWilliamsRMenuItem.Checked
            ContextMenuStudiesWilliamsR.Checked = StudiesWilliamsRMenuItem.Checked
        End Sub


        ''' <summary>
        ''' Every toolbar study item forwards to its main menu item. The add/remove logic and the
        ''' checked-state syncing stay in that one handler, and only the Chaikins and Williams %R
        ''' handlers are shown here.
        ''' </summary>
        Private Sub StudiesBollingerBandsToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesBollingerBandsToolbarMenuItem.Click
            StudiesBollingerBandsMenuItem.PerformClick()
        End Sub

        Private Sub StudiesEnvelopeToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesEnvelopeToolbarMenuItem.Click
            StudiesEnvelopeMenuItem.PerformClick()
        End Sub

        ''' <summary>
        ''' Targets StudiesMovingAverages10MenuItem, whose name differs from the toolbar item's.
        ''' Both names must be kept when renaming either control.
        ''' </summary>
        Private Sub StudiesMovingAverage10ToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesMovingAverage10ToolbarMenuItem.Click
            StudiesMovingAverages10MenuItem.PerformClick()
        End Sub

        Private Sub StudiesMovingAverage50ToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesMovingAverage50ToolbarMenuItem.Click
            StudiesMovingAverage50MenuItem.PerformClick()
        End Sub

        Private Sub StudiesMovingAverage200ToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesMovingAverage200ToolbarMenuItem.Click
            StudiesMovingAverage200MenuItem.PerformClick()
        End Sub

        Private Sub StudiesMAConvergengeDivergenceToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesMAConvergengeDivergenceToolbarMenuItem.Click
            StudiesMAConvergengeDivergenceMenuItem.PerformClick()
        End Sub

        Private Sub StudiesRelativeStrengthIndexToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesRelativeStrengthIndexToolbarMenuItem.Click
            StudiesRelativeStrengthIndexMenuItem.PerformClick()
        End Sub

        Private Sub StudiesAverageTrueRangeToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesAverageTrueRangeToolbarMenuItem.Click
            StudiesAverageTrueRangeMenuItem.PerformClick()
        End Sub

        Private Sub StudiesCommodityChannelIndexToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesCommodityChannelIndexToolbarMenuItem.Click
            StudiesCommodityChannelIndexMenuItem.PerformClick()
        End Sub

        Private Sub StudiesDetrendedPriceOscillatorToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesDetrendedPriceOscillatorToolbarMenuItem.Click
            StudiesDetrendedPriceOscillatorMenuItem.PerformClick()
        End Sub

        Private Sub StudiesMassIndexToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesMassIndexToolbarMenuItem.Click
            StudiesMassIndexMenuItem.PerformClick()
        End Sub

        Private Sub StudiesMomentumToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesMomentumToolbarMenuItem.Click
            StudiesMomentumMenuItem.PerformClick()
        End Sub

        Private Sub StudiesPercentualRateOfChangeToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesPercentualRateOfChangeToolbarMenuItem.Click
            StudiesPercentualRateOfChangeMenuItem.PerformClick()
        End Sub

        Private Sub StudiesPerformanceToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesPerformanceToolbarMenuItem.Click
            StudiesPerformanceMenuItem.PerformClick()
        End Sub

        Private Sub StudiesRateOfChangeToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesRateOfChangeToolbarMenuItem.Click
            StudiesRateOfChangeMenuItem.PerformClick()
        End Sub

        Private Sub StudiesStandardDeviationToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesStandardDeviationToolbarMenuItem.Click
            StudiesStandardDeviationMenuItem.PerformClick()
        End Sub

        Private Sub StudiesStochasticsToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesStochasticsToolbarMenuItem.Click
            StudiesStochasticsMenuItem.PerformClick()
        End Sub

        Private Sub StudiesTRIXToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesTRIXToolbarMenuItem.Click
            StudiesTRIXMenuItem.PerformClick()
        End Sub

        Private Sub StudiesVerticalHorizontalFilterToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesVerticalHorizontalFilterToolbarMenuItem.Click
            StudiesVerticalHorizontalFilterMenuItem.PerformClick()
        End Sub

        ''' <summary>
        ''' Goes through the main item's handler, which then sets this toolbar item's Checked from
        ''' the main item. Setting Checked does not raise Click again.
        ''' </summary>
        Private Sub StudiesVolatilityChaikinsToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesVolatilityChaikinsToolbarMenuItem.Click
            StudiesVolatilityChaikinsMenuItem.PerformClick()
        End Sub

        Private Sub StudiesWilliamsRToolbarMenuItem_Click(sender As Object, e As EventArgs) Handles StudiesWilliamsRToolbarMenuItem.Click
            StudiesWilliamsRMenuItem.PerformClick()
        End Sub

#End Region

#End Region


#End Region

#Region "DRAWING FEATURES"


        ''' <summary>
        ''' Each drawing handler is subscribed to three controls: the toolbar item, the menu item
        ''' and the context-menu item. It only records the chosen drawing kind in actionOnMouseDrag
        ''' and draws nothing itself.
        ''' </summary>
        Private Sub DrawingFeaturesGannFanMenuItem_Click(sender As Object, e As EventArgs) Handles ToolbarDrawingFeaturesGannFanMenu.Click, DrawingFeaturesGannFanMenuItem.Click, ContextMenuDrawingFeaturesGannFan.Click
            actionOnMouseDrag = PTChartFX.MouseDragDrawings.DrawingGann
        End Sub
        ''' <summary>
        ''' Replaces whatever drawing mode was set before. Only one mode is held at a time.
        ''' </summary>
        Private Sub DrawingFeaturesFibonacciArcsMenuItem_Click(sender As Object, e As EventArgs) Handles ToolbarDrawingFeaturesFibonacciArcsMenu.Click, DrawingFeaturesFibonacciArcsMenuItem.Click, ContextMenuDrawingFeaturesFibonacciArcs.Click
            actionOnMouseDrag = PTChartFX.MouseDragDrawings.DrawingFibonacciArcs
        End Sub

        Private Sub DrawingFeaturesFibonacciFanMenuItem_Click(sender As Object, e As EventArgs) Handles ToolbarDrawingFeaturesFibonacciFanMenu.Click, DrawingFeaturesFibonacciFanMenuItem.Click, ContextMenuDrawingFeaturesFibonacciFan.Click
            actionOnMouseDrag = PTChartFX.MouseDragDrawings.DrawingFibonacciFan
        End Sub

        Private Sub DrawingFeaturesFibonacciRetracementsMenuItem_Click(sender As Object, e As EventArgs) Handles ToolbarDrawingFeaturesFibonacciRetracementsMenu.Click, DrawingFeaturesFibonacciRetracementsMenuItem.Click, ContextMenuDrawingFeaturesFibonacciRetracements.Click
            actionOnMouseDrag = PTChartFX.MouseDragDrawings.DrawingFibonacciRetracements
        End Sub

        Private Sub DrawingFeaturesFibonacciTimeZonesMenuItem_Click(sender As Object, e As EventArgs) Handles ToolbarDrawingFeaturesFibonacciTimeZonesMenu.Click, DrawingFeaturesFibonacciTimeZonesMenuItem.Click, ContextMenuDrawingFeaturesFibonacciTimeZones.Click
            actionOnMouseDrag = PTChartFX.MouseDragDrawings.DrawingFibonacciTimeZones
        End Sub

        Private Sub DrawingFeaturesMidpointTironeMenuItem_Click(sender As Object, e As EventArgs) Handles ToolbarDrawingFeaturesMidpointTironeMenu.Click, DrawingFeaturesMidpointTironeMenuItem.Click, ContextMenuDrawingFeaturesMidpointTirone.Click
            actionOnMouseDrag = PTChartFX.MouseDragDrawings.DrawingMidpointTirone
        End Sub

        Private Sub DrawingFeaturesMeanTironeMenuItem_Click(sender As Object, e As EventArgs) Handles ToolbarDrawingFeaturesMeanTironeMenu.Click, DrawingFeaturesMeanTironeMenuItem.Click, ContextMenuDrawingFeaturesMeanTirone.Click
            actionOnMouseDrag = PTChartFX.MouseDragDrawings.DrawingMeanTirone
        End Sub

        Private Sub DrawingFeaturesSpeedResistanceLinesMenuItem_Click(sender As Object, e As EventArgs) Handles ToolbarDrawingFeaturesSpeedResistanceLinesMenu.Click, DrawingFeaturesSpeedResistanceLinesMenuItem.Click, ContextMenuDrawingFeaturesSpeedResistanceLines.Click
            actionOnMouseDrag = PTChartFX.MouseDragDrawings.DrawingSpeedResistanceLines
        End Sub

        Private Sub DrawingFeaturesQuadrantLinesMenuItem_Click(sender As Object, e As EventArgs) Handles ToolbarDrawingFeaturesQuadrantLinesMenu.Click, DrawingFeaturesQuadrantLinesMenuItem.Click, ContextMenuDrawingFeaturesQuadrantLines.Click
            actionOnMouseDrag = PTChartFX.MouseDragDrawings.DrawingQuadrantLines
        End Sub

        ''' <summary>
        ''' Sets TrendLine, whose enum name lacks the Drawing prefix that the other modes use.
        ''' </summary>
        Private Sub DrawingFeaturesTrendLineMenuItem_Click(sender As Object, e As EventArgs) Handles ToolbarDrawingFeaturesTrendLineMenu.Click, DrawingFeaturesTrendLineMenuItem.Click, ContextMenuDrawingFeaturesTrendLine.Click
            actionOnMouseDrag = PTChartFX.MouseDragDrawings.TrendLine
        End Sub

        ''' <summary>
        ''' Clears every drawing from the financial gallery at once, whatever its kind. It leaves
        ''' actionOnMouseDrag as it was, so the last chosen drawing mode stays active.
        ''' </summary>
        Private Sub DrawingFeaturesRemoveAllMenuItem_Click(sender As Object, e As EventArgs) Handles ToolbarDrawingFeaturesRemoveAllMenu.Click, DrawingFeaturesRemoveAllMenuItem.Click, ContextMenuDrawingFeaturesRemoveAll.Click
            ChartFXChart.ChartFXFinancial.Gallery.Analytical.Drawings.Clear()
        End Sub

#End Region

#Region "CHART CONTEXT MENU EVENT HANDLERS"


#Region "Open/Close Positions and Pending Orders"

        ''' <summary>
        ''' Forwards to the View menu item, which handles showing or hiding the legend box.
        ''' </summary>
        Private Sub ContextMenuLegendBox_Click(sender As Object, e As EventArgs) Handles ContextMenuLegendBox.Click

            ViewLegendBoxMenuItem.PerformClick()

        End Sub

        ''' <summary>
        ''' Forwards to the View menu item, which holds the show/hide logic for position and order
        ''' lines.
        ''' </summary>
        Private Sub ContextMenuShowOpenPositionsPendingOrders_Click(sender As Object, e As EventArgs) Handles ContextMenuShowOpenPositionsPendingOrders.Click
            ViewOpenPositionsPendingOrdersMenuItem.PerformClick()
        End Sub

#End Region

#Region "STUDIES"

#Region "TOP INDICATORS"

        ''' <summary>
        ''' The context-menu study items forward to the same main menu items as the toolbar items,
        ''' so their handlers add or remove the study and update all three checked states.
        ''' </summary>
        Private Sub ContextMenuStudiesBollingerBands_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesBollingerBands.Click
            StudiesBollingerBandsMenuItem.PerformClick()
        End Sub
        Private Sub ContextMenuStudiesEnvelope_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesEnvelope.Click
            StudiesEnvelopeMenuItem.PerformClick()
        End Sub

        Private Sub ContextMenuStudiesMovingAverage10_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesMovingAverage10.Click
            StudiesMovingAverages10MenuItem.PerformClick()
        End Sub
        Private Sub ContextMenuStudiesMovingAverage50_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesMovingAverage50.Click
            StudiesMovingAverage50MenuItem.PerformClick()
        End Sub
        Private Sub ContextMenuStudiesMovingAverage200_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesMovingAverage200.Click
            StudiesMovingAverage200MenuItem.PerformClick()
        End Sub

#End Region

#Region "BOTTOM INDICATORS"

        ''' <summary>
        ''' Targets StudiesMAConvergengeDivergenceMenuItem. That name is spelled differently from
        ''' this context item's, so match it exactly when editing.
        ''' </summary>
        Private Sub ContextMenuStudiesMAConvergenceDivergence_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesMAConvergenceDivergence.Click
            StudiesMAConvergengeDivergenceMenuItem.PerformClick()
        End Sub

        Private Sub ContextMenuStudiesRelativeStrengthIndex_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesRelativeStrengthIndex.Click
            StudiesRelativeStrengthIndexMenuItem.PerformClick()
        End Sub

        Private Sub ContextMenuStudiesAverageTrueRange_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesAverageTrueRange.Click
            StudiesAverageTrueRangeMenuItem.PerformClick()
        End Sub

        Private Sub ContextMenuStudiesCommodityChannelIndex_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesCommodityChannelIndex.Click
            StudiesCommodityChannelIndexMenuItem.PerformClick()
        End Sub

        Private Sub ContextMenuStudiesDetrendedPriceOscillator_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesDetrendedPriceOscillator.Click
            StudiesDetrendedPriceOscillatorMenuItem.PerformClick()
        End Sub

        Private Sub ContextMenuStudiesMassIndex_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesMassIndex.Click
            StudiesMassIndexMenuItem.PerformClick()
        End Sub

        Private Sub ContextMenuStudiesMomentum_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesMomentum.Click
            StudiesMomentumMenuItem.PerformClick()
        End Sub

        Private Sub ContextMenuStudiesPercentualRateOfChange_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesPercentualRateOfChange.Click
            StudiesPercentualRateOfChangeMenuItem.PerformClick()
        End Sub

        Private Sub ContextMenuStudiesPerformance_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesPerformance.Click
            StudiesPerformanceMenuItem.PerformClick()
        End Sub

        Private Sub ContextMenuStudiesRateOfChange_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesRateOfChange.Click
            StudiesRateOfChangeMenuItem.PerformClick()
        End Sub

        Private Sub ContextMenuStudiesStandardDeviation_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesStandardDeviation.Click
            StudiesStandardDeviationMenuItem.PerformClick()
        End Sub


        Private Sub ContextMenuStudiesStochastics_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesStochastics.Click
            StudiesStochasticsMenuItem.PerformClick()
        End Sub

        Private Sub ContextMenuStudiesTRIX_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesTRIX.Click
            StudiesTRIXMenuItem.PerformClick()
        End Sub

        Private Sub ContextMenuStudiesVerticalHorizontalFilter_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesVerticalHorizontalFilter.Click
            StudiesVerticalHorizontalFilterMenuItem.PerformClick()
        End Sub

        Private Sub ContextMenuStudiesVolatilityChaikins_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesVolatilityChaikins.Click
            StudiesVolatilityChaikinsMenuItem.PerformClick()
        End Sub
        Private Sub ContextMenuStudiesWilliamsR_Click(sender As Object, e As EventArgs) Handles ContextMenuStudiesWilliamsR.Click
            StudiesWilliamsRMenuItem.PerformClick()
        End Sub

#End Region

#End Region

#Region "DATA GRID"

        ''' <summary>
        ''' Both the toolbar button and the context-menu item forward to ToolsDataGridMenuItem, so
        ''' the data grid is opened in only one place.
        ''' </summary>
        Private Sub DataGridToolStripButton_Click(sender As Object, e As EventArgs) Handles DataGridToolStripButton.Click
            ToolsDataGridMenuItem.PerformClick()
        End Sub

        Private Sub ContextMenuDataGrid_Click(sender As Object, e As EventArgs) Handles ContextMenuDataGrid.Click
            ToolsDataGridMenuItem.PerformClick()
        End Sub

#End Region


#End Region

#Region "EVENT HANDLER - CONTEXT MENU - OPEN POSITIONS, PENDING ORDERS "


        ''' <summary>
        ''' Passes the currently selected open position or pending order to ChangeOrClose, then
        ''' clears the selection. This keeps a later menu click from acting on a stale selection.
        ''' Nothing here checks whether a selection exists before the call.
        ''' </summary>
        Private Sub ContextMenuCloseOpenposition_Click(sender As Object, e As EventArgs) Handles ContextMenuCloseOpenposition.Click
            ChangeOrClose(mSelectedOpenOrderOrPendingPosition)
            mSelectedOpenOrderOrPendingPosition = Nothing
        End Sub


        ''' <summary>
        ''' Both context items call the same code path, so they pass the same selection to
        ''' ChangeOrClose and clear it afterwards.
        ''' </summary>
        Private Sub ContextMenuChangePendingPosition_Click(sender As Object, e As EventArgs) Handles ContextMenuChangePendingPosition.Click
            ContextMenuCloseOpenposition_Click(sender, e)
        End Sub

#End Region

#Region "CONTEXT MENU - ADD ORDER TICKET (CHARTFX GRAPH)"

        ''' <summary>
        ''' Opens a market-order ticket for the chart's symbol with no price. Any exception is shown
        ''' through mMsgBox instead of escaping the event handler.
        ''' </summary>
        Private Sub ContextMenuPlaceSpotMarketOrder_Click(sender As Object, e As EventArgs) Handles ContextMenuPlaceSpotMarketOrder.Click
            Try
                Dim orderTicket As IOrderForm
                orderTicket = ProTrader.Main.mainForm.GetOrderForm()
                orderTicket.InitializeForm(PTOrderOperationType.ptPlaceSpotMarketOrder, mSymbol)
                orderTicket.DisplayForm()

            Catch ex As Exception
                mMsgBox.ErrorMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Uses yValueOnMousUp, the chart value captured at the last mouse-up, as the ticket's
        ''' price.
        ''' </summary>
        Private Sub ContextMenuPlaceSpotLimitOrder_Click(sender As Object, e As EventArgs) Handles ContextMenuPlaceSpotLimitOrder.Click
            Try
                Dim orderTicket As IOrderForm
                orderTicket = ProTrader.Main.mainForm.GetOrderForm
                ' Runs before the type check. If the form is not a PTForm, CType throws, and the
                ' Catch below reports the error.
                CType(orderTicket, PTForm).workspaceGroup = ProTrader.Main.workspace.mainGroup 'Notes: To add it to our debugging listing

                ' The ticket opens only if the form is a PTFormOrderTicketView and the captured
                ' price is finite. An infinite value means no usable chart price was recorded, and
                ' the user gets the localized error message instead.
                If TypeOf (orderTicket) Is PTFormOrderTicketView AndAlso Not Double.IsInfinity(yValueOnMousUp) Then
                    orderTicket.InitializeForm(PTOrderOperationType.ptPlaceSpotMarketOrder, yValueOnMousUp, mSymbol, 0)
                    orderTicket.DisplayForm()
                Else
                    mMsgBox.Message(mStrings.GetValue("title.error"), mStrings.GetValue("error.failed.to.open.spot.limit.order"))
                End If
            Catch ex As Exception
                mMsgBox.ErrorMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Builds an option ticket at the strike nearest the mouse price. The expiry is the tenor
        ''' of the first entry in the symbol's expiry list.
        ''' </summary>
        Private Sub ContextMenuPlaceOptionOrder_Click(sender As Object, e As EventArgs) Handles ContextMenuPlaceOptionOrder.Click
            Try
                Dim orderTicket As IOrderForm
                ' Runs before the infinity checks below, so it can receive an infinite price. Its
                ' result is then checked separately.
                Dim target As Double = GetClosestOptionStrike(yValueOnMousUp)
                orderTicket = ProTrader.Main.mainForm.GetOrderForm
                ' Indexing item 0 throws when the symbol has no expiries. The Catch below turns
                ' that into an error dialog.
                Dim expiry As String = ProTrader.Main.ptApplication.ExpiryList(Symbol)(0).valueObject.tenor
                CType(orderTicket, PTForm).workspaceGroup = ProTrader.Main.workspace.mainGroup 'Notes: To add it to our debugging listing
                ' Needs both the raw mouse price and the chosen strike to be finite, as well as
                ' the concrete ticket type.
                If TypeOf (orderTicket) Is PTFormOrderTicketView AndAlso
                        Not Double.IsInfinity(yValueOnMousUp) AndAlso
                        Not Double.IsInfinity(target) Then

                    ' Leaves the middle optional arguments empty, so their defaults apply. Only
                    ' the symbol, strike and expiry are given.
                    orderTicket.InitializeForm(PTOrderOperationType.ptBookMarketOption, Symbol, , , , target, expiry)
                    orderTicket.DisplayForm()
                Else
                    mMsgBox.Message(mStrings.GetValue("title.error"), mStrings.GetValue("error.failed.to.open.option.order"))
                End If
            Catch ex As Exception
                mMsgBox.ErrorMsg(ex)
            End Try
        End Sub

#End Region


#Region "INTERNAL FUNCTIONS"

        ''' <summary>
        ''' Checks whether the pointer is inside any pane's bounding rectangle. It calls
        ''' syncAndUpdateChart only on the move from inside a pane to outside. For example, with the
        ''' flag True and the pointer moving into the gap above the status line, InPanel is False,
        ''' so the sync runs once and the flag becomes False. Later moves in that gap find both
        ''' False and skip the sync, so the chart is not repainted over and over, as the note under
        ''' MEMBERS describes.
        ''' </summary>
        Private Sub ChartFXChart_MouseMove(sender As Object, e As ChartFX.WinForms.HitTestEventArgs) Handles ChartFXChart.MouseMove

            Dim InPanel As Boolean = False
            For Each chartPane As Pane In ChartFXChart.Panes
                If chartPane.BoundingRectangle.Contains(e.X, e.Y) Then
                    InPanel = True
                    Exit For
                End If
            Next
            ' With Boolean operands, the non-short-circuit And gives the same result as AndAlso.
            If mouseOverChartPanel And Not InPanel Then
                syncAndUpdateChart()
            End If
            ' Recorded on every move so that the next move can spot the moment the pointer leaves
            ' a pane.
            mouseOverChartPanel = InPanel

        End Sub

        ''' <summary>
        ''' Always syncs the chart's updates with its data, but repaints only when the form is
        ''' visible. A hidden form therefore stays current without paying for a refresh.
        ''' </summary>
        Private Sub syncAndUpdateChart()
            ChartFXChart.SyncUpdateswithChartData()
            If Me.Visible Then ChartFXChart.Refresh()
        End Sub


        ''' <summary>
        ''' VisibleChanged fires on both show and hide. On hide the sync still runs but the Refresh
        ''' is skipped, and on show the chart is synced and repainted straight away.
        ''' </summary>
        Private Sub PTFormChartFX_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
            syncAndUpdateChart()
        End Sub

        ''' <summary>
        ''' Leaving the control entirely never raises the in-control move event, so this covers a
        ''' pointer that goes straight from a pane out of the chart. The flag is reset so that the
        ''' next entry starts from outside.
        ''' </summary>
        Private Sub ChartFXChart_MouseLeave(sender As Object, e As EventArgs) Handles ChartFXChart.MouseLeave
            If mouseOverChartPanel Then
                syncAndUpdateChart()
            End If
            mouseOverChartPanel = False
        End Sub

#End Region

#Region "DELEGATES AND TYPES"

        ''' <summary>
        ''' Takes the account update event arguments by value.
        ''' </summary>
        Protected Delegate Sub AccountUpdateDelegate(ByVal e As accountUpdateEventArgs)

        ''' <summary>
        ''' LoadingData is 0 and NoData is 1.
        ''' </summary>
        Private Enum ChartDataStatus As Integer
            LoadingData = 0
            NoData = 1
        End Enum

        Private Delegate Sub SetChartChildrenVisibilityDelegate(ByVal visiblity As Boolean)

        ''' <summary>
        ''' The price object is passed ByRef, so a target method could replace the caller's
        ''' reference.
        ''' </summary>
        Private Delegate Sub UpdatePriceDelegate(ByRef companyPrice As ICompanyPrices)

#End Region

    End Class


    ''' <summary>
    ''' A chart grid line for an open position or pending order. It carries a balloon label that
    ''' cannot be moved, the order number and the position object it stands for.
    ''' </summary>
    Public Class OpenPosPendingOrderGridLine
        Inherits CustomGridLine

        Private mLabelBox As AnnotationBalloon
        ''' <summary>
        ''' Holds Double.NegativeInfinity when no order number was given, as in the parameterless
        ''' constructor.
        ''' </summary>
        Private mOrderNo As Double

        Private mOpenOrderOrPendingPosition As IBTOpenPosition


        ''' <summary>
        ''' Leaves the balloon text empty, keeps AllowModify at its default and sets no position.
        ''' Only moving the balloon is disabled.
        ''' </summary>
        Public Sub New()
            mLabelBox = New AnnotationBalloon
            mOrderNo = Double.NegativeInfinity
            mLabelBox.AllowMove = False
        End Sub

        ''' <summary>
        ''' The base line gets the price and description, but its own text is hidden. The
        ''' description is shown in the balloon instead, which can be neither moved nor edited.
        ''' </summary>
        Public Sub New(ByVal priceValue As Double, ByVal orderNumber As Double, ByVal description As String, ByRef position As IBTOpenPosition)
            MyBase.New(priceValue, description)
            mLabelBox = New AnnotationBalloon
            mOrderNo = Double.NegativeInfinity
            mOrderNo = orderNumber
            mLabelBox.Text = description
            mLabelBox.AllowMove = False
            mLabelBox.AllowModify = False
            OpenOrderOrPendingPosition = position
            MyBase.ShowText = False
        End Sub

        ''' <summary>
        ''' The getter reports True if either the line or the base text is shown, while the setter
        ''' changes only the line and the balloon. After the second constructor, ShowText is False,
        ''' so setting Visible to False makes the getter return False. If ShowText is turned on
        ''' elsewhere, the getter stays True even after Visible is set to False.
        ''' </summary>
        Public Property Visible() As Boolean
            Get
                Return MyBase.ShowLine = True Or MyBase.ShowText = True
            End Get
            Set(ByVal value As Boolean)
                MyBase.ShowLine = value
                mLabelBox.Visible = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the balloon held in mLabelBox, the one whose Visible flag follows this line's
        ''' Visible setter.
        ''' </summary>
        Public ReadOnly Property LableBallon() As AnnotationBalloon
            Get
                Return mLabelBox
            End Get
        End Property
        ''' <summary>
        ''' Double.NegativeInfinity here means the line was built without an order number.
        ''' </summary>
        Public ReadOnly Property OrderNo() As Double
            Get
                Return mOrderNo
            End Get
        End Property

        ''' <summary>
        ''' Stores whatever it is given without checking it. The second constructor sets it from its
        ''' position argument, and the parameterless one leaves it Nothing.
        ''' </summary>
        Public Property OpenOrderOrPendingPosition() As IBTOpenPosition
            Get
                Return mOpenOrderOrPendingPosition
            End Get
            Set(value As IBTOpenPosition)
                mOpenOrderOrPendingPosition = value
            End Set
        End Property

    End Class

End Namespace
