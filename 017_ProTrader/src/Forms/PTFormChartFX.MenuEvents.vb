' Turns clicks on the chart form's main menu, toolbar and context menu into changes on the ChartFX
' chart, and keeps the check marks on those surfaces in agreement. Most toolbar buttons and
' toolbar drop-down items only call PerformClick on the matching main-menu item. That menu handler
' then changes the chart and copies the item's Checked value out to its toolbar and context-menu
' twins. Handlers treat the main-menu item's Checked value at the moment Click fires as the wanted
' state. Time-scale and chart-type items behave as exclusive groups, while studies, legend, data
' grid and zoom are independent on/off switches.
#Region " Imports "

Imports System.Drawing.Printing
Imports System.IO
Imports BridgeTraderInterfaces
Imports ChartFX.WinForms
Imports ProTrader.Utilities

#End Region

Namespace Forms
	Partial Public Class PTFormChartFX
		Inherits PTFormPrices

#Region " Methods "

#Region " Constructors "

#End Region

#Region " Event Handlers "

#Region "Timescale menus"
        ''' <summary>
        ''' Each time-scale handler runs the same three steps: call the group helper, check the
        ''' clicked item, then hand a PriceBarDurationCommandIDs value to
        ''' ProcessTimeScaleMenuCommands. The handlers differ only in the item they check and the ID
        ''' they pass, so a new time scale needs its own handler, check line and ID.
        ''' </summary>
        Private Sub EditTimeScaleOneMinuteMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditTimeScaleOneMinuteMenuItem.Click
            ' The group helper runs before the clicked item is checked, so whatever it does to the
            ' group, the clicked item ends up as the checked one.
            UncheckAllTimeScaleMenuItems()
            EditTimeScaleOneMinuteMenuItem.Checked = True
            ' The duration ID is processed only after the check marks are settled, so the menu
            ' already shows the new time scale while that work runs.
            ProcessTimeScaleMenuCommands(Models.PriceBarDurationCommandIDs.OneMinute)
        End Sub
        ''' <summary>
        ''' Same steps as the one-minute handler, with PriceBarDurationCommandIDs.TwoMinutes.
        ''' </summary>
        Private Sub EditTimeScaleTwoMinutesMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditTimeScaleTwoMinutesMenuItem.Click
            UncheckAllTimeScaleMenuItems()
            EditTimeScaleTwoMinutesMenuItem.Checked = True
            ProcessTimeScaleMenuCommands(Models.PriceBarDurationCommandIDs.TwoMinutes)
        End Sub
        ''' <summary>
        ''' Same steps as the one-minute handler, with PriceBarDurationCommandIDs.FiveMinutes.
        ''' </summary>
        Private Sub EditTimeScaleFiveMinutesMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditTimeScaleFiveMinutesMenuItem.Click
            UncheckAllTimeScaleMenuItems()
            EditTimeScaleFiveMinutesMenuItem.Checked = True
            ProcessTimeScaleMenuCommands(Models.PriceBarDurationCommandIDs.FiveMinutes)
        End Sub
        ''' <summary>
        ''' Same steps as the one-minute handler, with PriceBarDurationCommandIDs.FifteenMinutes.
        ''' </summary>
        Private Sub EditTimeScale15MinutesMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditTimeScale15MinutesMenuItem.Click
            UncheckAllTimeScaleMenuItems()
            EditTimeScale15MinutesMenuItem.Checked = True
            ProcessTimeScaleMenuCommands(Models.PriceBarDurationCommandIDs.FifteenMinutes)
        End Sub
        ''' <summary>
        ''' Same steps as the one-minute handler, with PriceBarDurationCommandIDs.ThirtyMinutes.
        ''' </summary>
        Private Sub EditTimeScale30MinutesMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditTimeScale30MinutesMenuItem.Click
            UncheckAllTimeScaleMenuItems()
            EditTimeScale30MinutesMenuItem.Checked = True
            ProcessTimeScaleMenuCommands(Models.PriceBarDurationCommandIDs.ThirtyMinutes)
        End Sub
        ''' <summary>
        ''' Same steps as the one-minute handler, with PriceBarDurationCommandIDs.SixtyMinutes.
        ''' </summary>
        Private Sub EditTimeScale60MinutesMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditTimeScale60MinutesMenuItem.Click
            UncheckAllTimeScaleMenuItems()
            EditTimeScale60MinutesMenuItem.Checked = True
            ProcessTimeScaleMenuCommands(Models.PriceBarDurationCommandIDs.SixtyMinutes)
        End Sub
        ''' <summary>
        ''' Same steps as the one-minute handler, with PriceBarDurationCommandIDs.Daily.
        ''' </summary>
        Private Sub EditTimeScaleDailyMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditTimeScaleDailyMenuItem.Click
            UncheckAllTimeScaleMenuItems()
            EditTimeScaleDailyMenuItem.Checked = True
            ProcessTimeScaleMenuCommands(Models.PriceBarDurationCommandIDs.Daily)
        End Sub
        ''' <summary>
        ''' Same steps as the one-minute handler, with PriceBarDurationCommandIDs.Monthly.
        ''' </summary>
        Private Sub EditTimeScaleMonthlyMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditTimeScaleMonthlyMenuItem.Click
            UncheckAllTimeScaleMenuItems()
            EditTimeScaleMonthlyMenuItem.Checked = True
            ProcessTimeScaleMenuCommands(Models.PriceBarDurationCommandIDs.Monthly)
        End Sub
#End Region

#Region " File Menu "

		''' <summary>
		''' Hands page setup straight to the chart's own Printer object, so the chart holds the page
		''' settings that the preview and print calls below work from.
		''' </summary>
		Private Sub FilePrintPageSetupMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilePrintPageSetupMenuItem.Click
			ChartFXChart.Printer.PageSetup()
		End Sub

		''' <summary>
		''' Shows the chart's print preview through the same Printer object, so it reflects any page
		''' setup chosen with the handler above.
		''' </summary>
		Private Sub FilePrintPreviewMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilePrintPreviewMenuItem.Click
			ChartFXChart.Printer.PrintPreview()
		End Sub

		''' <summary>
		''' The File menu goes through PrintDialog, which lets the user pick a printer and options
		''' before anything prints.
		''' </summary>
		Private Sub FilePrintMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilePrintMenuItem.Click
			ChartFXChart.Printer.PrintDialog()
		End Sub

        ''' <summary>
        ''' Unlike the File menu item, the toolbar button does not go through PerformClick. It calls
        ''' Printer.Print directly, skipping the dialog the menu path shows.
        ''' </summary>
        Private Sub PrintToolStripButton_Click(sender As Object, e As EventArgs) Handles PrintToolStripButton.Click
            ChartFXChart.Printer.Print()
        End Sub

#End Region

#Region " Edit Menu "

        ''' <summary>
        ''' One handler serves both the Edit menu item and the clipboard context-menu item through
        ''' its Handles list. Export gets only a format and no destination path.
        ''' </summary>
        Private Sub EditCopyAsBitmapMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditCopyAsBitmapMenuItem.Click, ClipboardCopyAsABitmapMenuItem.Click
            ChartFXChart.Export(ChartFX.WinForms.FileFormat.Bitmap)
        End Sub

        ''' <summary>
        ''' Shared by the Edit and clipboard context-menu items, like the bitmap handler, with the
        ''' metafile format.
        ''' </summary>
        Private Sub EditCopyAsMetafileMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditCopyAsMetafileMenuItem.Click, ClipboardCopyAsAMetafileMenuItem.Click
            ChartFXChart.Export(ChartFX.WinForms.FileFormat.Metafile)
        End Sub

        ''' <summary>
        ''' Shared by the Edit and clipboard context-menu items, with the text format. That format
        ''' exports the chart's data, not a picture.
        ''' </summary>
        Private Sub EditCopyAsTextMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditCopyAsTextMenuItem.Click, ClipboardCopyAsTextMenuItem.Click
            ChartFXChart.Export(ChartFX.WinForms.FileFormat.Text)
        End Sub

#End Region

#Region " View Menu "

        ''' <summary>
        ''' The handler does no work itself. SetLegendVisibility reads the menu item's check state,
        ''' so the same routine can be called without a click.
        ''' </summary>
        Private Sub ViewLegendBoxMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewLegendBoxMenuItem.Click
            SetLegendVisibility()
        End Sub

        ''' <summary>
        ''' ViewLegendBoxMenuItem.Checked is the only input. The legend, the toolbar button and the
        ''' context-menu item are all set from it, so the three cannot disagree after this runs. It
        ''' is Friend, so other code in the assembly can reapply the stored choice.
        ''' </summary>
        Friend Sub SetLegendVisibility()
            ' The legend's visibility is set first and the two indicator controls follow, so they
            ' always report what the chart now shows.
            ChartFXChart.LegendBox.Visible = ViewLegendBoxMenuItem.Checked
            LegendBoxToolStripButton.Checked = ViewLegendBoxMenuItem.Checked
            ContextMenuLegendBox.Checked = ViewLegendBoxMenuItem.Checked
        End Sub

        ''' <summary>
        ''' The toolbar button raises the menu item's Click instead of changing the legend itself,
        ''' so the menu item's Checked value stays the one that the other controls copy.
        ''' </summary>
        Private Sub LegendBoxToolStripButton_Click(sender As Object, e As EventArgs) Handles LegendBoxToolStripButton.Click
            ViewLegendBoxMenuItem.PerformClick()
        End Sub

        ''' <summary>
        ''' Showing or hiding open positions and pending orders is left to
        ''' SetOpenPositionsPendingOrdersVisibility. This handler keeps only the context-menu twin
        ''' in step, and no toolbar control is updated here.
        ''' </summary>
        Private Sub ViewOpenPositionsPendingOrdersMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewOpenPositionsPendingOrdersMenuItem.Click
            SetOpenPositionsPendingOrdersVisibility()
            ' The context-menu item is synced after the helper runs, taking the same Checked value
            ' the helper saw.
            ContextMenuShowOpenPositionsPendingOrders.Checked = ViewOpenPositionsPendingOrdersMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Only stores the menu choice in the form field viewRealtimeDataUpdates. Nothing on the
        ''' chart changes in this handler.
        ''' </summary>
        Private Sub ViewRealTimeDataUpdatesMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewRealTimeDataUpdatesMenuItem.Click
            viewRealtimeDataUpdates = ViewRealTimeDataUpdatesMenuItem.Checked
        End Sub
#End Region

#Region " Chart Type "

        ''' <summary>
        ''' Each chart-type handler calls the group helper, sets the chart's analytical
        ''' PriceDisplay, checks the menu item and mirrors it to the toolbar drop-down item, then
        ''' refreshes the selected icon. The four handlers differ only in the PriceDisplay value and
        ''' the items they touch.
        ''' </summary>
        Private Sub ChartTypeLineMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChartTypeLineMenuItem.Click
            UncheckAllChartTypeMenuItems()
            ' The price display is set on the financial gallery's Analytical object, so the
            ' plotted series switches to a line without the data being reloaded.
            ChartFXChart.ChartFXFinancial.Gallery.Analytical.PriceDisplay = ChartFX.WinForms.Financial.PriceDisplay.Line

            ChartTypeLineMenuItem.Checked = True
            ChartTypeLineToolbarMenuItem.Checked = ChartTypeLineMenuItem.Checked
            ' Called last, after both the menu and toolbar check marks show the new chart type.
            SetChartTypeSelectedIcon()
        End Sub

        ''' <summary>
        ''' Same steps as the line handler, with PriceDisplay.HighLowClose and the high-low-close
        ''' menu and toolbar items.
        ''' </summary>
        Private Sub ChartTypeHiLowCloseMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChartTypeHiLowCloseMenuItem.Click
            UncheckAllChartTypeMenuItems()
            ChartFXChart.ChartFXFinancial.Gallery.Analytical.PriceDisplay = ChartFX.WinForms.Financial.PriceDisplay.HighLowClose

            ChartTypeHiLowCloseMenuItem.Checked = True
            ChartTypeHiLowCloseToolbarMenuItem.Checked = ChartTypeHiLowCloseMenuItem.Checked
            SetChartTypeSelectedIcon()
        End Sub

        ''' <summary>
        ''' Same steps as the line handler, with PriceDisplay.OpenHighLowClose and the
        ''' open-high-low-close menu and toolbar items.
        ''' </summary>
        Private Sub ChartTypeOpenHiLowCloseMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChartTypeOpenHiLowCloseMenuItem.Click
            UncheckAllChartTypeMenuItems()
            ChartFXChart.ChartFXFinancial.Gallery.Analytical.PriceDisplay = ChartFX.WinForms.Financial.PriceDisplay.OpenHighLowClose

            ChartTypeOpenHiLowCloseMenuItem.Checked = True
            ChartTypeOpenHiLowCloseToolbarMenuItem.Checked = ChartTypeOpenHiLowCloseMenuItem.Checked
            SetChartTypeSelectedIcon()
        End Sub

        ''' <summary>
        ''' Same steps as the line handler, with PriceDisplay.Candlestick and the candlestick menu
        ''' and toolbar items.
        ''' </summary>
        Private Sub ChartTypeCandlestickMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChartTypeCandlestickMenuItem.Click
            UncheckAllChartTypeMenuItems()
            ChartFXChart.ChartFXFinancial.Gallery.Analytical.PriceDisplay = ChartFX.WinForms.Financial.PriceDisplay.Candlestick

            ChartTypeCandlestickMenuItem.Checked = True
            ChartTypeCandlestickToolbarMenuItem.Checked = ChartTypeCandlestickMenuItem.Checked
            SetChartTypeSelectedIcon()
        End Sub

        ''' <summary>
        ''' Each toolbar chart-type item forwards to its main-menu item. That way the chart, both
        ''' check marks and the icon are updated by one handler, whichever surface was clicked.
        ''' </summary>
        Private Sub ChartTypeLineToolbarMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChartTypeLineToolbarMenuItem.Click
            ChartTypeLineMenuItem.PerformClick()
        End Sub

        Private Sub ChartTypeHiLowCloseToolbarMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChartTypeHiLowCloseToolbarMenuItem.Click
            ChartTypeHiLowCloseMenuItem.PerformClick()
        End Sub

        Private Sub ChartTypeOpenHiLowCloseToolbarMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChartTypeOpenHiLowCloseToolbarMenuItem.Click
            ChartTypeOpenHiLowCloseMenuItem.PerformClick()
        End Sub

        Private Sub ChartTypeCandlestickToolbarMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChartTypeCandlestickToolbarMenuItem.Click
            ChartTypeCandlestickMenuItem.PerformClick()
        End Sub

#End Region

#Region " Tools "

        ''' <summary>
        ''' Shows or hides the chart's built-in data grid from the menu item's check, then copies
        ''' that check to the toolbar button and the context-menu item.
        ''' </summary>
        Private Sub ToolsDataGridMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolsDataGridMenuItem.Click
            ChartFXChart.DataGrid.Visible = ToolsDataGridMenuItem.Checked
            DataGridToolStripButton.Checked = ToolsDataGridMenuItem.Checked
            ContextMenuDataGrid.Checked = ToolsDataGridMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Zoom mode is taken from the menu item's check. While zoom is on, the drawing-features
        ''' menu and its toolbar drop-down are disabled, and they are enabled again when zoom is
        ''' turned off.
        ''' </summary>
        Private Sub ToolsZoomInMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolsZoomInMenuItem.Click
            ' ChartFXChart.Zoom takes a Boolean here, so it switches zoom mode on or off and sets
            ' no zoom level.
            ChartFXChart.Zoom = ToolsZoomInMenuItem.Checked
            ZoomInToolStripButton.Checked = ToolsZoomInMenuItem.Checked
            ZoomInToolStripButton.Checked = ToolsZoomInMenuItem.Checked
            ' Drawing features are allowed only when zoom is off. With zoom checked, Enabled
            ' becomes False for both the menu item and, on the next line, its toolbar drop-down.
            DrawingFeaturesMenuItem.Enabled = Not ToolsZoomInMenuItem.Checked
            DrawingFeaturesToolStripDropDownButton.Enabled = DrawingFeaturesMenuItem.Enabled
        End Sub

        ''' <summary>
        ''' Forwards to the Tools menu item so that zoom, the toolbar check and the drawing-feature
        ''' lock all change through one handler.
        ''' </summary>
        Private Sub ZoomInToolStripButton_Click(sender As Object, e As EventArgs) Handles ZoomInToolStripButton.Click
            ToolsZoomInMenuItem.PerformClick()
        End Sub

#End Region

#Region " Studies "

        ''' <summary>
        ''' Every study handler follows the same pattern. It looks for an existing study of its kind
        ''' with FindStudy, adds one only when the item is checked and none exists, and removes the
        ''' found one only when the item is unchecked. After that it mirrors the check to the
        ''' toolbar and context-menu twins. The simpler handlers (Bollinger, Envelope and the three
        ''' moving averages) add the study with its default formatting.
        ''' </summary>
        Private Sub StudiesBollingerBandsMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesBollingerBandsMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.BollingerBands)
            ' FindStudy returns Nothing when no study of this kind is on the chart. That result
            ' picks between the add branch and the remove branch.
            If s Is Nothing Then
                ' The add happens only when the item is checked and no such study exists, so a
                ' click that arrives when the chart already has the study cannot add a second
                ' copy.
                If StudiesBollingerBandsMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.BollingerBands)
                End If
            Else
                ' The remove happens only when the item is unchecked and the study exists. The two
                ' mixed cases (absent and unchecked, present and checked) change nothing on the
                ' chart.
                If Not StudiesBollingerBandsMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            ' The twins are synced on every click, including the no-op cases, so they end up
            ' matching the menu item even if they were out of step before.
            StudiesBollingerBandsToolbarMenuItem.Checked = StudiesBollingerBandsMenuItem.Checked
            ContextMenuStudiesBollingerBands.Checked = StudiesBollingerBandsMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same add and remove pattern as Bollinger Bands, for AnalyticalStudy.Envelope, mirrored
        ''' to the Envelope toolbar and context-menu items.
        ''' </summary>
        Private Sub StudiesEnvelopeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesEnvelopeMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.Envelope)
            If s Is Nothing Then
                If StudiesEnvelopeMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.Envelope)
                End If
            Else
                If Not StudiesEnvelopeMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesEnvelopeToolbarMenuItem.Checked = StudiesEnvelopeMenuItem.Checked
            ContextMenuStudiesEnvelope.Checked = StudiesEnvelopeMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same pattern, for AnalyticalStudy.MovingAverage. After mirroring, it also updates the
        ''' parent moving-averages item from all three moving-average children.
        ''' </summary>
        Private Sub StudiesMovingAverages10MenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesMovingAverages10MenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.MovingAverage)
            If s Is Nothing Then
                If StudiesMovingAverages10MenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.MovingAverage)
                End If
            Else
                If Not StudiesMovingAverages10MenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            ' Mirrors only this child's own check. The parent items are recomputed on the lines
            ' that follow.
            StudiesMovingAverage10ToolbarMenuItem.Checked = StudiesMovingAverages10MenuItem.Checked
            ContextMenuStudiesMovingAverage10.Checked = StudiesMovingAverages10MenuItem.Checked
            ' The parent item is checked when any of the 10, 50 or 200 items is checked. For
            ' example, with 10 checked and 50 and 200 unchecked, the parent is True, and
            ' unchecking 10 then makes it False. The toolbar and context-menu parents copy the
            ' result.
            StudiesMovingAveragesMenuItem.Checked = StudiesMovingAverages10MenuItem.Checked Or StudiesMovingAverage50MenuItem.Checked Or StudiesMovingAverage200MenuItem.Checked
            StudiesMovingAveragesToolbarMenuItem.Checked = StudiesMovingAveragesMenuItem.Checked
            ContextMenuStudiesMovingAverages.Checked = StudiesMovingAveragesMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same pattern, for AnalyticalStudy.MovingAverageMedium, followed by the same
        ''' recomputation of the parent moving-averages items.
        ''' </summary>
        Private Sub StudiesMovingAverage50MenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesMovingAverage50MenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.MovingAverageMedium)
            If s Is Nothing Then
                If StudiesMovingAverage50MenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.MovingAverageMedium)
                End If
            Else
                If Not StudiesMovingAverage50MenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesMovingAverage50ToolbarMenuItem.Checked = StudiesMovingAverage50MenuItem.Checked
            ContextMenuStudiesMovingAverage50.Checked = StudiesMovingAverage50MenuItem.Checked
            ' The same OR over all three children as in the 10 handler, so the parent's state does
            ' not depend on which child was clicked last.
            StudiesMovingAveragesMenuItem.Checked = StudiesMovingAverages10MenuItem.Checked Or StudiesMovingAverage50MenuItem.Checked Or StudiesMovingAverage200MenuItem.Checked
            StudiesMovingAveragesToolbarMenuItem.Checked = StudiesMovingAveragesMenuItem.Checked
            ContextMenuStudiesMovingAverages.Checked = StudiesMovingAveragesMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same pattern, for AnalyticalStudy.MovingAverageLong, followed by the same recomputation
        ''' of the parent moving-averages items.
        ''' </summary>
        Private Sub StudiesMovingAverage200MenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesMovingAverage200MenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.MovingAverageLong)
            If s Is Nothing Then
                If StudiesMovingAverage200MenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.MovingAverageLong)
                End If
            Else
                If Not StudiesMovingAverage200MenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesMovingAverage200ToolbarMenuItem.Checked = StudiesMovingAverage200MenuItem.Checked
            ContextMenuStudiesMovingAverage200.Checked = StudiesMovingAverage200MenuItem.Checked
            ' Repeats the three-way OR, so the parent stays checked when only the 200 item is on.
            StudiesMovingAveragesMenuItem.Checked = StudiesMovingAverages10MenuItem.Checked Or StudiesMovingAverage50MenuItem.Checked Or StudiesMovingAverage200MenuItem.Checked
            StudiesMovingAveragesToolbarMenuItem.Checked = StudiesMovingAveragesMenuItem.Checked
            ContextMenuStudiesMovingAverages.Checked = StudiesMovingAveragesMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Like the simpler studies, but the Study returned by Add is kept in s so it can be
        ''' formatted right away, and RemoveHiddenStudies runs after the new study is added. Nothing
        ''' here is reformatted or removed on the remove branch.
        ''' </summary>
        Private Sub StudiesMAConvergengeDivergenceMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesMAConvergengeDivergenceMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.MovingAverageConvergenceDivergence)
            If s Is Nothing Then
                If StudiesMAConvergengeDivergenceMenuItem.Checked Then
                    ' Add returns the new study and the code keeps it in s. The formatting lines
                    ' below would fail if that assignment were dropped, because s is Nothing in
                    ' this branch.
                    s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.MovingAverageConvergenceDivergence)
                    'set study specific formatting
                    s.AxisY.TextColor = Color.Black
                    ' Both the data format and the axis-label format are set to 4 decimals, so
                    ' values and axis labels for this study show the same precision.
                    s.AxisY.DataFormat.Decimals = 4
                    s.AxisY.LabelsFormat.Decimals = 4

                    'remove all other hidden indicators
                    RemoveHiddenStudies()
                End If
            Else
                ' Removal passes the exact Study object found earlier, so only the study of this
                ' kind goes, not any others on the chart.
                If Not StudiesMAConvergengeDivergenceMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            ' The twins are synced after either branch, so they follow the menu item whether or
            ' not the chart changed.
            StudiesMAConvergengeDivergenceToolbarMenuItem.Checked = StudiesMAConvergengeDivergenceMenuItem.Checked
            ContextMenuStudiesMAConvergenceDivergence.Checked = StudiesMAConvergengeDivergenceMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same add-format-remove pattern as MACD, for AnalyticalStudy.RelativeStrengthIndex. It
        ''' sets only the black axis text color and leaves the decimal places at their defaults.
        ''' </summary>
        Private Sub StudiesRelativeStrengthIndexMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesRelativeStrengthIndexMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.RelativeStrengthIndex)
            If s Is Nothing Then
                If StudiesRelativeStrengthIndexMenuItem.Checked Then
                    s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.RelativeStrengthIndex)
                    'set study specific formatting
                    s.AxisY.TextColor = Color.Black

                    'remove all other hidden indicators
                    RemoveHiddenStudies()
                End If
            Else
                If Not StudiesRelativeStrengthIndexMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesRelativeStrengthIndexToolbarMenuItem.Checked = StudiesRelativeStrengthIndexMenuItem.Checked
            ContextMenuStudiesRelativeStrengthIndex.Checked = StudiesRelativeStrengthIndexMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same pattern as MACD, for AnalyticalStudy.AverageTrueRange, with black axis text and 4
        ''' decimals on both the data and label formats.
        ''' </summary>
        Private Sub StudiesAverageTrueRangeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesAverageTrueRangeMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.AverageTrueRange)
            If s Is Nothing Then
                If StudiesAverageTrueRangeMenuItem.Checked Then
                    s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.AverageTrueRange)
                    'set study specific formatting
                    s.AxisY.TextColor = Color.Black
                    s.AxisY.DataFormat.Decimals = 4
                    s.AxisY.LabelsFormat.Decimals = 4

                    'remove all other hidden indicators
                    RemoveHiddenStudies()
                End If
            Else
                If Not StudiesAverageTrueRangeMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesAverageTrueRangeToolbarMenuItem.Checked = StudiesAverageTrueRangeMenuItem.Checked
            ContextMenuStudiesAverageTrueRange.Checked = StudiesAverageTrueRangeMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same pattern as MACD, for AnalyticalStudy.CommodityChannelIndex. Only the axis text
        ''' color is set here, with no decimal settings.
        ''' </summary>
        Private Sub StudiesCommodityChannelIndexMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesCommodityChannelIndexMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.CommodityChannelIndex)
            If s Is Nothing Then
                If StudiesCommodityChannelIndexMenuItem.Checked Then
                    s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.CommodityChannelIndex)
                    'set study specific formatting
                    s.AxisY.TextColor = Color.Black

                    'remove all other hidden indicators
                    RemoveHiddenStudies()
                End If
            Else
                If Not StudiesCommodityChannelIndexMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesCommodityChannelIndexToolbarMenuItem.Checked = StudiesCommodityChannelIndexMenuItem.Checked
            ContextMenuStudiesCommodityChannelIndex.Checked = StudiesCommodityChannelIndexMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same pattern as MACD, for AnalyticalStudy.DetrendedPriceOscillator, with black axis text
        ''' and 4 decimals on both formats.
        ''' </summary>
        Private Sub StudiesDetrendedPriceOscillatorMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesDetrendedPriceOscillatorMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.DetrendedPriceOscillator)
            If s Is Nothing Then
                If StudiesDetrendedPriceOscillatorMenuItem.Checked Then
                    s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.DetrendedPriceOscillator)
                    'set study specific formatting
                    s.AxisY.TextColor = Color.Black
                    s.AxisY.DataFormat.Decimals = 4
                    s.AxisY.LabelsFormat.Decimals = 4

                    'remove all other hidden indicators
                    RemoveHiddenStudies()
                End If
            Else
                If Not StudiesDetrendedPriceOscillatorMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesDetrendedPriceOscillatorToolbarMenuItem.Checked = StudiesDetrendedPriceOscillatorMenuItem.Checked
            ContextMenuStudiesDetrendedPriceOscillator.Checked = StudiesDetrendedPriceOscillatorMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same pattern as MACD, for AnalyticalStudy.MassIndex, setting only the black axis text
        ''' color.
        ''' </summary>
        Private Sub StudiesMassIndexMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesMassIndexMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.MassIndex)
            If s Is Nothing Then
                If StudiesMassIndexMenuItem.Checked Then
                    s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.MassIndex)
                    'set study specific formatting
                    s.AxisY.TextColor = Color.Black

                    'remove all other hidden indicators
                    RemoveHiddenStudies()
                End If
            Else
                If Not StudiesMassIndexMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesMassIndexToolbarMenuItem.Checked = StudiesMassIndexMenuItem.Checked
            ContextMenuStudiesMassIndex.Checked = StudiesMassIndexMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same pattern as MACD, for AnalyticalStudy.Momentum, setting only the black axis text
        ''' color.
        ''' </summary>
        Private Sub StudiesMomentumMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesMomentumMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.Momentum)
            If s Is Nothing Then
                If StudiesMomentumMenuItem.Checked Then
                    s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.Momentum)
                    'set study specific formatting
                    s.AxisY.TextColor = Color.Black

                    'remove all other hidden indicators
                    RemoveHiddenStudies()
                End If
            Else
                If Not StudiesMomentumMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesMomentumToolbarMenuItem.Checked = StudiesMomentumMenuItem.Checked
            ContextMenuStudiesMomentum.Checked = StudiesMomentumMenuItem.Checked
        End Sub

        ''' <summary>
        ''' This item maps to AnalyticalStudy.PercentualRateOfVariation. It uses the MACD pattern
        ''' with black axis text and 4 decimals on both formats.
        ''' </summary>
        Private Sub StudiesPercentualRateOfChangeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesPercentualRateOfChangeMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.PercentualRateOfVariation)
            If s Is Nothing Then
                If StudiesPercentualRateOfChangeMenuItem.Checked Then
                    s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.PercentualRateOfVariation)
                    'set study specific formatting
                    s.AxisY.TextColor = Color.Black
                    s.AxisY.DataFormat.Decimals = 4
                    s.AxisY.LabelsFormat.Decimals = 4

                    'remove all other hidden indicators
                    RemoveHiddenStudies()
                End If
            Else
                If Not StudiesPercentualRateOfChangeMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesPercentualRateOfChangeToolbarMenuItem.Checked = StudiesPercentualRateOfChangeMenuItem.Checked
            ContextMenuStudiesPercentualRateOfChange.Checked = StudiesPercentualRateOfChangeMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same pattern as MACD, for AnalyticalStudy.Performance, setting only the black axis text
        ''' color.
        ''' </summary>
        Private Sub StudiesPerformanceMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesPerformanceMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.Performance)
            If s Is Nothing Then
                If StudiesPerformanceMenuItem.Checked Then
                    s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.Performance)
                    'set study specific formatting
                    s.AxisY.TextColor = Color.Black

                    'remove all other hidden indicators
                    RemoveHiddenStudies()
                End If
            Else
                If Not StudiesPerformanceMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesPerformanceToolbarMenuItem.Checked = StudiesPerformanceMenuItem.Checked
            ContextMenuStudiesPerformance.Checked = StudiesPerformanceMenuItem.Checked
        End Sub

        ''' <summary>
        ''' This item maps to AnalyticalStudy.RateOfVariation, not the percentual kind above. It
        ''' uses the MACD pattern with black axis text and 4 decimals on both formats.
        ''' </summary>
        Private Sub StudiesRateOfChangeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesRateOfChangeMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.RateOfVariation)
            If s Is Nothing Then
                If StudiesRateOfChangeMenuItem.Checked Then
                    s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.RateOfVariation)
                    'set study specific formatting
                    s.AxisY.TextColor = Color.Black
                    s.AxisY.DataFormat.Decimals = 4
                    s.AxisY.LabelsFormat.Decimals = 4

                    'remove all other hidden indicators
                    RemoveHiddenStudies()
                End If
            Else
                If Not StudiesRateOfChangeMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesRateOfChangeToolbarMenuItem.Checked = StudiesRateOfChangeMenuItem.Checked
            ContextMenuStudiesRateOfChange.Checked = StudiesRateOfChangeMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same pattern as MACD, for AnalyticalStudy.StandardDeviation, with black axis text and 4
        ''' decimals on both formats.
        ''' </summary>
        Private Sub StudiesStandardDeviationMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesStandardDeviationMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.StandardDeviation)
            If s Is Nothing Then
                If StudiesStandardDeviationMenuItem.Checked Then
                    s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.StandardDeviation)
                    'set study specific formatting
                    s.AxisY.TextColor = Color.Black
                    s.AxisY.DataFormat.Decimals = 4
                    s.AxisY.LabelsFormat.Decimals = 4

                    'remove all other hidden indicators
                    RemoveHiddenStudies()
                End If
            Else
                If Not StudiesStandardDeviationMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesStandardDeviationToolbarMenuItem.Checked = StudiesStandardDeviationMenuItem.Checked
            ContextMenuStudiesStandardDeviation.Checked = StudiesStandardDeviationMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same pattern as MACD, for AnalyticalStudy.Stochastic, setting only the black axis text
        ''' color.
        ''' </summary>
        Private Sub StudiesStochasticsMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesStochasticsMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.Stochastic)
            If s Is Nothing Then
                If StudiesStochasticsMenuItem.Checked Then
                    s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.Stochastic)
                    'set study specific formatting
                    s.AxisY.TextColor = Color.Black

                    'remove all other hidden indicators
                    RemoveHiddenStudies()
                End If
            Else
                If Not StudiesStochasticsMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesStochasticsToolbarMenuItem.Checked = StudiesStochasticsMenuItem.Checked
            ContextMenuStudiesStochastics.Checked = StudiesStochasticsMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same pattern as MACD, for AnalyticalStudy.Trix, with black axis text and 4 decimals on
        ''' both formats.
        ''' </summary>
        Private Sub StudiesTRIXMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesTRIXMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.Trix)
            If s Is Nothing Then
                If StudiesTRIXMenuItem.Checked Then
                    s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.Trix)
                    'set study specific formatting
                    s.AxisY.TextColor = Color.Black
                    s.AxisY.DataFormat.Decimals = 4
                    s.AxisY.LabelsFormat.Decimals = 4

                    'remove all other hidden indicators
                    RemoveHiddenStudies()
                End If
            Else
                If Not StudiesTRIXMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesTRIXToolbarMenuItem.Checked = StudiesTRIXMenuItem.Checked
            ContextMenuStudiesTRIX.Checked = StudiesTRIXMenuItem.Checked
        End Sub

        ''' <summary>
        ''' Same pattern as MACD, for AnalyticalStudy.VerticalHorizontalFilter, with black axis text
        ''' and 4 decimals on both formats. Its check is then mirrored to the toolbar and
        ''' context-menu items.
        ''' </summary>
        Private Sub StudiesVerticalHorizontalFilterMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StudiesVerticalHorizontalFilterMenuItem.Click
            Dim s As ChartFX.WinForms.Financial.Study
            'check whether study has been added and remove from chart
            s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.FindStudy(ChartFX.WinForms.Financial.AnalyticalStudy.VerticalHorizontalFilter)
            If s Is Nothing Then
                If StudiesVerticalHorizontalFilterMenuItem.Checked Then
                    s = ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Add(ChartFX.WinForms.Financial.AnalyticalStudy.VerticalHorizontalFilter)
                    'set study specific formatting
                    s.AxisY.TextColor = Color.Black
                    s.AxisY.DataFormat.Decimals = 4
                    s.AxisY.LabelsFormat.Decimals = 4

                    'remove all other hidden indicators
                    RemoveHiddenStudies()
                End If
            Else
                If Not StudiesVerticalHorizontalFilterMenuItem.Checked Then
                    ChartFXChart.ChartFXFinancial.Gallery.Analytical.Studies.Remove(s)
                End If
            End If

            StudiesVerticalHorizontalFilterToolbarMenuItem.Checked = StudiesVerticalHorizontalFilterMenuItem.Checked
            ContextMenuStudiesVerticalHorizontalFilter.Checked = StudiesVerticalHorizontalFilterMenuItem.Checked
        End Sub

#End Region

#End Region

#Region " Properties "

#End Region

#End Region

    End Class
End Namespace
