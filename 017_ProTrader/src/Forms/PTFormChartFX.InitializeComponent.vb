#Region " Imports "

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms

Imports ChartFX.WinForms

Imports EvtaTro.Tools.Common
Imports EvtaTro.Tools.Common.UI
Imports BridgeTraderInterfaces

Imports ProTrader.Utilities
Imports ProTrader.Custom
Imports ProTrader.BridgeTrader.Classes
Imports ProTrader.Dialog


#End Region

Namespace Forms
	Partial Public Class PTFormChartFX
		Inherits PTFormPrices

#Region " Controls "

#End Region

		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
			Me.components = New System.ComponentModel.Container()
			Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PTFormChartFX))
			Me.ChartFXMenuStrip = New System.Windows.Forms.MenuStrip()
			Me.FileMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.FilePrintPageSetupMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.FilePrintPreviewMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.FilePrintMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.EditMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.EditNoOfBarsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.EditTimeScaleMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.EditTimeScaleTicksMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.EditTimeScaleOneMinuteMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.EditTimeScaleTwoMinutesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.EditTimeScaleFiveMinutesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.EditTimeScale15MinutesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.EditTimeScale30MinutesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.EditTimeScale60MinutesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.EditTimeScaleDailyMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.EditTimeScaleMonthlyMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.EditCopyAsBitmapMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.EditCopyAsMetafileMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.EditCopyAsTextMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ViewMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ViewLegendBoxMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ViewOpenPositionsPendingOrdersMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ViewRealTimeDataUpdatesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ChartTypeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ChartTypeLineMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ChartTypeHiLowCloseMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ChartTypeOpenHiLowCloseMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ChartTypeCandlestickMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolsDataGridMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolsZoomInMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesBollingerBandsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesEnvelopeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesMovingAveragesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesMovingAverages10MenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesMovingAverage50MenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesMovingAverage200MenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesMAConvergengeDivergenceMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesRelativeStrengthIndexMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesAverageTrueRangeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesCommodityChannelIndexMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesDetrendedPriceOscillatorMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesMassIndexMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesMomentumMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesPercentualRateOfChangeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesPerformanceMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesRateOfChangeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesStandardDeviationMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesStochasticsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesTRIXMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesVerticalHorizontalFilterMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesVolatilityChaikinsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesWilliamsRMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.DrawingFeaturesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.DrawingFeaturesGannFanMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.DrawingFeaturesFibonacciArcsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.DrawingFeaturesFibonacciFanMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.DrawingFeaturesFibonacciRetracementsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.DrawingFeaturesFibonacciTimeZonesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
			Me.DrawingFeaturesMidpointTironeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.DrawingFeaturesMeanTironeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
			Me.DrawingFeaturesSpeedResistanceLinesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.DrawingFeaturesQuadrantLinesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.DrawingFeaturesTrendLineMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
			Me.DrawingFeaturesRemoveAllMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ChartFXToolStripContainer = New System.Windows.Forms.ToolStripContainer()
			Me.ChartFXChart = New ProTrader.Controls.PTChartFX()
			Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
			Me.InstrumentToolStripComboBox = New System.Windows.Forms.ToolStripComboBox()
			Me.PrintToolStripButton = New System.Windows.Forms.ToolStripButton()
			Me.ClipboardCopyToolStripDropDownButton = New System.Windows.Forms.ToolStripDropDownButton()
			Me.ClipboardCopyAsABitmapMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ClipboardCopyAsAMetafileMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ClipboardCopyAsTextMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
			Me.DataGridToolStripButton = New System.Windows.Forms.ToolStripButton()
			Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
			Me.LegendBoxToolStripButton = New System.Windows.Forms.ToolStripButton()
			Me.ChartTypeToolStripSplitButton = New System.Windows.Forms.ToolStripDropDownButton()
			Me.ChartTypeLineToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ChartTypeHiLowCloseToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ChartTypeOpenHiLowCloseToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ChartTypeCandlestickToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesToolStripDropDownButton = New System.Windows.Forms.ToolStripDropDownButton()
			Me.StudiesBollingerBandsToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesEnvelopeToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesMovingAveragesToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesMovingAverage10ToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesMovingAverage50ToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesMovingAverage200ToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesMAConvergengeDivergenceToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesRelativeStrengthIndexToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesAverageTrueRangeToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesCommodityChannelIndexToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesDetrendedPriceOscillatorToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesMassIndexToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesMomentumToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesPercentualRateOfChangeToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesPerformanceToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesRateOfChangeToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesStandardDeviationToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesStochasticsToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesTRIXToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesVerticalHorizontalFilterToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesVolatilityChaikinsToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.StudiesWilliamsRToolbarMenuItem = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
			Me.ZoomInToolStripButton = New System.Windows.Forms.ToolStripButton()
			Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
			Me.DrawingFeaturesToolStripDropDownButton = New System.Windows.Forms.ToolStripDropDownButton()
			Me.ToolbarDrawingFeaturesGannFanMenu = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolbarDrawingFeaturesFibonacciArcsMenu = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolbarDrawingFeaturesFibonacciFanMenu = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolbarDrawingFeaturesFibonacciRetracementsMenu = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolbarDrawingFeaturesFibonacciTimeZonesMenu = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
			Me.ToolbarDrawingFeaturesMidpointTironeMenu = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolbarDrawingFeaturesMeanTironeMenu = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
			Me.ToolbarDrawingFeaturesSpeedResistanceLinesMenu = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolbarDrawingFeaturesQuadrantLinesMenu = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolbarDrawingFeaturesTrendLineMenu = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
			Me.ToolbarDrawingFeaturesRemoveAllMenu = New System.Windows.Forms.ToolStripMenuItem()
			Me.PTChartFXContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
			Me.ContextMenuPlaceSpotMarketOrder = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuPlaceSpotLimitOrder = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuPlaceOptionOrder = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuLegendBox = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuShowOpenPositionsPendingOrders = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuDataGrid = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudies = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesBollingerBands = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesEnvelope = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesMovingAverages = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesMovingAverage10 = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesMovingAverage50 = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesMovingAverage200 = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesMAConvergenceDivergence = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesRelativeStrengthIndex = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesAverageTrueRange = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesCommodityChannelIndex = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesDetrendedPriceOscillator = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesMassIndex = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesMomentum = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesPercentualRateOfChange = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesPerformance = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesRateOfChange = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesStandardDeviation = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesStochastics = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesTRIX = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesVerticalHorizontalFilter = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesVolatilityChaikins = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuStudiesWilliamsR = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuDrawingFeatures = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuDrawingFeaturesGannFan = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuDrawingFeaturesFibonacciArcs = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuDrawingFeaturesFibonacciFan = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuDrawingFeaturesFibonacciRetracements = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuDrawingFeaturesFibonacciTimeZones = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
			Me.ContextMenuDrawingFeaturesMidpointTirone = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuDrawingFeaturesMeanTirone = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
			Me.ContextMenuDrawingFeaturesSpeedResistanceLines = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuDrawingFeaturesQuadrantLines = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuDrawingFeaturesTrendLine = New System.Windows.Forms.ToolStripMenuItem()
			Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
			Me.ContextMenuDrawingFeaturesRemoveAll = New System.Windows.Forms.ToolStripMenuItem()
			Me.PTChartFXCustomGridlineContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
			Me.ContextMenuCloseOpenposition = New System.Windows.Forms.ToolStripMenuItem()
			Me.ContextMenuChangePendingPosition = New System.Windows.Forms.ToolStripMenuItem()
			Me.ChartFXMenuStrip.SuspendLayout()
			Me.ChartFXToolStripContainer.ContentPanel.SuspendLayout()
			Me.ChartFXToolStripContainer.TopToolStripPanel.SuspendLayout()
			Me.ChartFXToolStripContainer.SuspendLayout()
			CType(Me.ChartFXChart, System.ComponentModel.ISupportInitialize).BeginInit()
			Me.MainToolStrip.SuspendLayout()
			Me.PTChartFXContextMenuStrip.SuspendLayout()
			Me.PTChartFXCustomGridlineContextMenuStrip.SuspendLayout()
			Me.SuspendLayout()
			'
			'ChartFXMenuStrip
			'
			Me.ChartFXMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenuItem, Me.EditMenuItem, Me.ViewMenuItem, Me.ChartTypeMenuItem, Me.ToolsMenuItem, Me.StudiesMenuItem, Me.DrawingFeaturesMenuItem})
			Me.ChartFXMenuStrip.Location = New System.Drawing.Point(0, 0)
			Me.ChartFXMenuStrip.Name = "ChartFXMenuStrip"
			Me.ChartFXMenuStrip.Size = New System.Drawing.Size(527, 24)
			Me.ChartFXMenuStrip.TabIndex = 1
			Me.ChartFXMenuStrip.Text = "MenuStrip1"
			'
			'FileMenuItem
			'
			Me.FileMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FilePrintPageSetupMenuItem, Me.FilePrintPreviewMenuItem, Me.FilePrintMenuItem})
			Me.FileMenuItem.Name = "FileMenuItem"
			Me.FileMenuItem.Size = New System.Drawing.Size(35, 20)
			Me.FileMenuItem.Text = "File"
			'
			'FilePrintPageSetupMenuItem
			'
			Me.FilePrintPageSetupMenuItem.Name = "FilePrintPageSetupMenuItem"
			Me.FilePrintPageSetupMenuItem.Size = New System.Drawing.Size(152, 22)
			Me.FilePrintPageSetupMenuItem.Text = "Page Setup..."
			'
			'FilePrintPreviewMenuItem
			'
			Me.FilePrintPreviewMenuItem.Name = "FilePrintPreviewMenuItem"
			Me.FilePrintPreviewMenuItem.Size = New System.Drawing.Size(152, 22)
			Me.FilePrintPreviewMenuItem.Text = "Print Preview"
			'
			'FilePrintMenuItem
			'
			Me.FilePrintMenuItem.Name = "FilePrintMenuItem"
			Me.FilePrintMenuItem.Size = New System.Drawing.Size(152, 22)
			Me.FilePrintMenuItem.Text = "Print"
			'
			'EditMenuItem
			'
			Me.EditMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditNoOfBarsMenuItem, Me.EditTimeScaleMenuItem, Me.EditCopyAsBitmapMenuItem, Me.EditCopyAsMetafileMenuItem, Me.EditCopyAsTextMenuItem})
			Me.EditMenuItem.Name = "EditMenuItem"
			Me.EditMenuItem.Size = New System.Drawing.Size(37, 20)
			Me.EditMenuItem.Text = "Edit"
			'
			'EditNoOfBarsMenuItem
			'
			Me.EditNoOfBarsMenuItem.Name = "EditNoOfBarsMenuItem"
			Me.EditNoOfBarsMenuItem.Size = New System.Drawing.Size(203, 22)
			Me.EditNoOfBarsMenuItem.Text = "No of Bars"
			'
			'EditTimeScaleMenuItem
			'
			Me.EditTimeScaleMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditTimeScaleTicksMenuItem, Me.EditTimeScaleOneMinuteMenuItem, Me.EditTimeScaleTwoMinutesMenuItem, Me.EditTimeScaleFiveMinutesMenuItem, Me.EditTimeScale15MinutesMenuItem, Me.EditTimeScale30MinutesMenuItem, Me.EditTimeScale60MinutesMenuItem, Me.EditTimeScaleDailyMenuItem, Me.EditTimeScaleMonthlyMenuItem})
			Me.EditTimeScaleMenuItem.Name = "EditTimeScaleMenuItem"
			Me.EditTimeScaleMenuItem.Size = New System.Drawing.Size(203, 22)
			Me.EditTimeScaleMenuItem.Text = "Time Scale"
			'
			'EditTimeScaleTicksMenuItem
			'
			Me.EditTimeScaleTicksMenuItem.Name = "EditTimeScaleTicksMenuItem"
			Me.EditTimeScaleTicksMenuItem.Size = New System.Drawing.Size(145, 22)
			Me.EditTimeScaleTicksMenuItem.Text = "Ticks"
			'
			'EditTimeScaleOneMinuteMenuItem
			'
			Me.EditTimeScaleOneMinuteMenuItem.Name = "EditTimeScaleOneMinuteMenuItem"
			Me.EditTimeScaleOneMinuteMenuItem.Size = New System.Drawing.Size(145, 22)
			Me.EditTimeScaleOneMinuteMenuItem.Text = "One Minute"
			'
			'EditTimeScaleTwoMinutesMenuItem
			'
			Me.EditTimeScaleTwoMinutesMenuItem.Name = "EditTimeScaleTwoMinutesMenuItem"
			Me.EditTimeScaleTwoMinutesMenuItem.Size = New System.Drawing.Size(145, 22)
			Me.EditTimeScaleTwoMinutesMenuItem.Text = "Two Minutes"
			'
			'EditTimeScaleFiveMinutesMenuItem
			'
			Me.EditTimeScaleFiveMinutesMenuItem.Name = "EditTimeScaleFiveMinutesMenuItem"
			Me.EditTimeScaleFiveMinutesMenuItem.Size = New System.Drawing.Size(145, 22)
			Me.EditTimeScaleFiveMinutesMenuItem.Text = "Five Minutes"
			'
			'EditTimeScale15MinutesMenuItem
			'
			Me.EditTimeScale15MinutesMenuItem.Name = "EditTimeScale15MinutesMenuItem"
			Me.EditTimeScale15MinutesMenuItem.Size = New System.Drawing.Size(145, 22)
			Me.EditTimeScale15MinutesMenuItem.Text = "15 Minutes"
			'
			'EditTimeScale30MinutesMenuItem
			'
			Me.EditTimeScale30MinutesMenuItem.Name = "EditTimeScale30MinutesMenuItem"
			Me.EditTimeScale30MinutesMenuItem.Size = New System.Drawing.Size(145, 22)
			Me.EditTimeScale30MinutesMenuItem.Text = "30 Minutes"
			'
			'EditTimeScale60MinutesMenuItem
			'
			Me.EditTimeScale60MinutesMenuItem.Name = "EditTimeScale60MinutesMenuItem"
			Me.EditTimeScale60MinutesMenuItem.Size = New System.Drawing.Size(145, 22)
			Me.EditTimeScale60MinutesMenuItem.Text = "60 Minutes"
			'
			'EditTimeScaleDailyMenuItem
			'
			Me.EditTimeScaleDailyMenuItem.Name = "EditTimeScaleDailyMenuItem"
			Me.EditTimeScaleDailyMenuItem.Size = New System.Drawing.Size(145, 22)
			Me.EditTimeScaleDailyMenuItem.Text = "Daily"
			'
			'EditTimeScaleMonthlyMenuItem
			'
			Me.EditTimeScaleMonthlyMenuItem.Name = "EditTimeScaleMonthlyMenuItem"
			Me.EditTimeScaleMonthlyMenuItem.Size = New System.Drawing.Size(145, 22)
			Me.EditTimeScaleMonthlyMenuItem.Text = "Monthly"
			'
			'EditCopyAsBitmapMenuItem
			'
			Me.EditCopyAsBitmapMenuItem.Name = "EditCopyAsBitmapMenuItem"
			Me.EditCopyAsBitmapMenuItem.Size = New System.Drawing.Size(203, 22)
			Me.EditCopyAsBitmapMenuItem.Text = "Copy As a Bitmap"
			'
			'EditCopyAsMetafileMenuItem
			'
			Me.EditCopyAsMetafileMenuItem.Name = "EditCopyAsMetafileMenuItem"
			Me.EditCopyAsMetafileMenuItem.Size = New System.Drawing.Size(203, 22)
			Me.EditCopyAsMetafileMenuItem.Text = "Copy As a Metafile"
			'
			'EditCopyAsTextMenuItem
			'
			Me.EditCopyAsTextMenuItem.Name = "EditCopyAsTextMenuItem"
			Me.EditCopyAsTextMenuItem.Size = New System.Drawing.Size(203, 22)
			Me.EditCopyAsTextMenuItem.Text = "Copy As Text(data only)"
			'
			'ViewMenuItem
			'
			Me.ViewMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewLegendBoxMenuItem, Me.ViewOpenPositionsPendingOrdersMenuItem, Me.ViewRealTimeDataUpdatesMenuItem})
			Me.ViewMenuItem.Name = "ViewMenuItem"
			Me.ViewMenuItem.Size = New System.Drawing.Size(41, 20)
			Me.ViewMenuItem.Text = "View"
			'
			'ViewLegendBoxMenuItem
			'
			Me.ViewLegendBoxMenuItem.CheckOnClick = True
			Me.ViewLegendBoxMenuItem.Name = "ViewLegendBoxMenuItem"
			Me.ViewLegendBoxMenuItem.Size = New System.Drawing.Size(234, 22)
			Me.ViewLegendBoxMenuItem.Text = "Legend Box"
			'
			'ViewOpenPositionsPendingOrdersMenuItem
			'
			Me.ViewOpenPositionsPendingOrdersMenuItem.CheckOnClick = True
			Me.ViewOpenPositionsPendingOrdersMenuItem.Name = "ViewOpenPositionsPendingOrdersMenuItem"
			Me.ViewOpenPositionsPendingOrdersMenuItem.Size = New System.Drawing.Size(234, 22)
			Me.ViewOpenPositionsPendingOrdersMenuItem.Text = "Open Positions/Pending Orders"
			'
			'ViewRealTimeDataUpdatesMenuItem
			'
			Me.ViewRealTimeDataUpdatesMenuItem.CheckOnClick = True
			Me.ViewRealTimeDataUpdatesMenuItem.Name = "ViewRealTimeDataUpdatesMenuItem"
			Me.ViewRealTimeDataUpdatesMenuItem.Size = New System.Drawing.Size(234, 22)
			Me.ViewRealTimeDataUpdatesMenuItem.Text = "Real Time Data Updates"
			'
			'ChartTypeMenuItem
			'
			Me.ChartTypeMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ChartTypeLineMenuItem, Me.ChartTypeHiLowCloseMenuItem, Me.ChartTypeOpenHiLowCloseMenuItem, Me.ChartTypeCandlestickMenuItem})
			Me.ChartTypeMenuItem.Name = "ChartTypeMenuItem"
			Me.ChartTypeMenuItem.Size = New System.Drawing.Size(73, 20)
			Me.ChartTypeMenuItem.Text = "Chart Type"
			'
			'ChartTypeLineMenuItem
			'
			Me.ChartTypeLineMenuItem.CheckOnClick = True
			Me.ChartTypeLineMenuItem.Name = "ChartTypeLineMenuItem"
			Me.ChartTypeLineMenuItem.Size = New System.Drawing.Size(177, 22)
			Me.ChartTypeLineMenuItem.Text = "Line"
			'
			'ChartTypeHiLowCloseMenuItem
			'
			Me.ChartTypeHiLowCloseMenuItem.CheckOnClick = True
			Me.ChartTypeHiLowCloseMenuItem.Name = "ChartTypeHiLowCloseMenuItem"
			Me.ChartTypeHiLowCloseMenuItem.Size = New System.Drawing.Size(177, 22)
			Me.ChartTypeHiLowCloseMenuItem.Text = "Hi-Low-Close"
			'
			'ChartTypeOpenHiLowCloseMenuItem
			'
			Me.ChartTypeOpenHiLowCloseMenuItem.CheckOnClick = True
			Me.ChartTypeOpenHiLowCloseMenuItem.Name = "ChartTypeOpenHiLowCloseMenuItem"
			Me.ChartTypeOpenHiLowCloseMenuItem.Size = New System.Drawing.Size(177, 22)
			Me.ChartTypeOpenHiLowCloseMenuItem.Text = "Open-Hi-Low-Close"
			'
			'ChartTypeCandlestickMenuItem
			'
			Me.ChartTypeCandlestickMenuItem.CheckOnClick = True
			Me.ChartTypeCandlestickMenuItem.Name = "ChartTypeCandlestickMenuItem"
			Me.ChartTypeCandlestickMenuItem.Size = New System.Drawing.Size(177, 22)
			Me.ChartTypeCandlestickMenuItem.Text = "Candlestick"
			'
			'ToolsMenuItem
			'
			Me.ToolsMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolsDataGridMenuItem, Me.ToolsZoomInMenuItem})
			Me.ToolsMenuItem.Name = "ToolsMenuItem"
			Me.ToolsMenuItem.Size = New System.Drawing.Size(44, 20)
			Me.ToolsMenuItem.Text = "Tools"
			'
			'ToolsDataGridMenuItem
			'
			Me.ToolsDataGridMenuItem.CheckOnClick = True
			Me.ToolsDataGridMenuItem.Name = "ToolsDataGridMenuItem"
			Me.ToolsDataGridMenuItem.Size = New System.Drawing.Size(130, 22)
			Me.ToolsDataGridMenuItem.Text = "Data Grid"
			'
			'ToolsZoomInMenuItem
			'
			Me.ToolsZoomInMenuItem.CheckOnClick = True
			Me.ToolsZoomInMenuItem.Name = "ToolsZoomInMenuItem"
			Me.ToolsZoomInMenuItem.Size = New System.Drawing.Size(130, 22)
			Me.ToolsZoomInMenuItem.Text = "Zoom In"
			'
			'StudiesMenuItem
			'
			Me.StudiesMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StudiesBollingerBandsMenuItem, Me.StudiesEnvelopeMenuItem, Me.StudiesMovingAveragesMenuItem, Me.StudiesMAConvergengeDivergenceMenuItem, Me.StudiesRelativeStrengthIndexMenuItem, Me.StudiesAverageTrueRangeMenuItem, Me.StudiesCommodityChannelIndexMenuItem, Me.StudiesDetrendedPriceOscillatorMenuItem, Me.StudiesMassIndexMenuItem, Me.StudiesMomentumMenuItem, Me.StudiesPercentualRateOfChangeMenuItem, Me.StudiesPerformanceMenuItem, Me.StudiesRateOfChangeMenuItem, Me.StudiesStandardDeviationMenuItem, Me.StudiesStochasticsMenuItem, Me.StudiesTRIXMenuItem, Me.StudiesVerticalHorizontalFilterMenuItem, Me.StudiesVolatilityChaikinsMenuItem, Me.StudiesWilliamsRMenuItem})
			Me.StudiesMenuItem.Name = "StudiesMenuItem"
			Me.StudiesMenuItem.Size = New System.Drawing.Size(54, 20)
			Me.StudiesMenuItem.Text = "Studies"
			'
			'StudiesBollingerBandsMenuItem
			'
			Me.StudiesBollingerBandsMenuItem.CheckOnClick = True
			Me.StudiesBollingerBandsMenuItem.Name = "StudiesBollingerBandsMenuItem"
			Me.StudiesBollingerBandsMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesBollingerBandsMenuItem.Text = "Bollinger Bands"
			'
			'StudiesEnvelopeMenuItem
			'
			Me.StudiesEnvelopeMenuItem.CheckOnClick = True
			Me.StudiesEnvelopeMenuItem.Name = "StudiesEnvelopeMenuItem"
			Me.StudiesEnvelopeMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesEnvelopeMenuItem.Text = "Envelope(Trading Band)"
			'
			'StudiesMovingAveragesMenuItem
			'
			Me.StudiesMovingAveragesMenuItem.CheckOnClick = False
			Me.StudiesMovingAveragesMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StudiesMovingAverages10MenuItem, Me.StudiesMovingAverage50MenuItem, Me.StudiesMovingAverage200MenuItem})
			Me.StudiesMovingAveragesMenuItem.Name = "StudiesMovingAveragesMenuItem"
			Me.StudiesMovingAveragesMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesMovingAveragesMenuItem.Text = "MovingAverages"
			'
			'StudiesMovingAverages10MenuItem
			'
			Me.StudiesMovingAverages10MenuItem.CheckOnClick = True
			Me.StudiesMovingAverages10MenuItem.Name = "StudiesMovingAverages10MenuItem"
			Me.StudiesMovingAverages10MenuItem.Size = New System.Drawing.Size(224, 22)
			Me.StudiesMovingAverages10MenuItem.Text = "Simple Moving Average - 10"
			'
			'StudiesMovingAverage50MenuItem
			'
			Me.StudiesMovingAverage50MenuItem.CheckOnClick = True
			Me.StudiesMovingAverage50MenuItem.Name = "StudiesMovingAverage50MenuItem"
			Me.StudiesMovingAverage50MenuItem.Size = New System.Drawing.Size(224, 22)
			Me.StudiesMovingAverage50MenuItem.Text = "Simple Moving Average - 50"
			'
			'StudiesMovingAverage200MenuItem
			'
			Me.StudiesMovingAverage200MenuItem.CheckOnClick = True
			Me.StudiesMovingAverage200MenuItem.Name = "StudiesMovingAverage200MenuItem"
			Me.StudiesMovingAverage200MenuItem.Size = New System.Drawing.Size(224, 22)
			Me.StudiesMovingAverage200MenuItem.Text = "Simple Moving Average - 200"
			'
			'StudiesMAConvergengeDivergenceMenuItem
			'
			Me.StudiesMAConvergengeDivergenceMenuItem.CheckOnClick = True
			Me.StudiesMAConvergengeDivergenceMenuItem.Name = "StudiesMAConvergengeDivergenceMenuItem"
			Me.StudiesMAConvergengeDivergenceMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesMAConvergengeDivergenceMenuItem.Text = "M.A. Convergence/Divergence"
			'
			'StudiesRelativeStrengthIndexMenuItem
			'
			Me.StudiesRelativeStrengthIndexMenuItem.CheckOnClick = True
			Me.StudiesRelativeStrengthIndexMenuItem.Name = "StudiesRelativeStrengthIndexMenuItem"
			Me.StudiesRelativeStrengthIndexMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesRelativeStrengthIndexMenuItem.Text = "Relative Strength Index"
			'
			'StudiesAverageTrueRangeMenuItem
			'
			Me.StudiesAverageTrueRangeMenuItem.CheckOnClick = True
			Me.StudiesAverageTrueRangeMenuItem.Name = "StudiesAverageTrueRangeMenuItem"
			Me.StudiesAverageTrueRangeMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesAverageTrueRangeMenuItem.Text = "Average True Range"
			'
			'StudiesCommodityChannelIndexMenuItem
			'
			Me.StudiesCommodityChannelIndexMenuItem.CheckOnClick = True
			Me.StudiesCommodityChannelIndexMenuItem.Name = "StudiesCommodityChannelIndexMenuItem"
			Me.StudiesCommodityChannelIndexMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesCommodityChannelIndexMenuItem.Text = "Commodity Channel Index"
			'
			'StudiesDetrendedPriceOscillatorMenuItem
			'
			Me.StudiesDetrendedPriceOscillatorMenuItem.CheckOnClick = True
			Me.StudiesDetrendedPriceOscillatorMenuItem.Name = "StudiesDetrendedPriceOscillatorMenuItem"
			Me.StudiesDetrendedPriceOscillatorMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesDetrendedPriceOscillatorMenuItem.Text = "Detrended Price Oscillator"
			'
			'StudiesMassIndexMenuItem
			'
			Me.StudiesMassIndexMenuItem.CheckOnClick = True
			Me.StudiesMassIndexMenuItem.Name = "StudiesMassIndexMenuItem"
			Me.StudiesMassIndexMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesMassIndexMenuItem.Text = "Mass Index"
			'
			'StudiesMomentumMenuItem
			'
			Me.StudiesMomentumMenuItem.CheckOnClick = True
			Me.StudiesMomentumMenuItem.Name = "StudiesMomentumMenuItem"
			Me.StudiesMomentumMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesMomentumMenuItem.Text = "Momentum"
			'
			'StudiesPercentualRateOfChangeMenuItem
			'
			Me.StudiesPercentualRateOfChangeMenuItem.CheckOnClick = True
			Me.StudiesPercentualRateOfChangeMenuItem.Name = "StudiesPercentualRateOfChangeMenuItem"
			Me.StudiesPercentualRateOfChangeMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesPercentualRateOfChangeMenuItem.Text = "Percentual Rate Of Change"
			'
			'StudiesPerformanceMenuItem
			'
			Me.StudiesPerformanceMenuItem.CheckOnClick = True
			Me.StudiesPerformanceMenuItem.Name = "StudiesPerformanceMenuItem"
			Me.StudiesPerformanceMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesPerformanceMenuItem.Text = "Performance"
			'
			'StudiesRateOfChangeMenuItem
			'
			Me.StudiesRateOfChangeMenuItem.CheckOnClick = True
			Me.StudiesRateOfChangeMenuItem.Name = "StudiesRateOfChangeMenuItem"
			Me.StudiesRateOfChangeMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesRateOfChangeMenuItem.Text = "Rate Of Change"
			'
			'StudiesStandardDeviationMenuItem
			'
			Me.StudiesStandardDeviationMenuItem.CheckOnClick = True
			Me.StudiesStandardDeviationMenuItem.Name = "StudiesStandardDeviationMenuItem"
			Me.StudiesStandardDeviationMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesStandardDeviationMenuItem.Text = "Standard Deviation"
			'
			'StudiesStochasticsMenuItem
			'
			Me.StudiesStochasticsMenuItem.CheckOnClick = True
			Me.StudiesStochasticsMenuItem.Name = "StudiesStochasticsMenuItem"
			Me.StudiesStochasticsMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesStochasticsMenuItem.Text = "Stochastics"
			'
			'StudiesTRIXMenuItem
			'
			Me.StudiesTRIXMenuItem.CheckOnClick = True
			Me.StudiesTRIXMenuItem.Name = "StudiesTRIXMenuItem"
			Me.StudiesTRIXMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesTRIXMenuItem.Text = "TRIX"
			'
			'StudiesVerticalHorizontalFilterMenuItem
			'
			Me.StudiesVerticalHorizontalFilterMenuItem.CheckOnClick = True
			Me.StudiesVerticalHorizontalFilterMenuItem.Name = "StudiesVerticalHorizontalFilterMenuItem"
			Me.StudiesVerticalHorizontalFilterMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesVerticalHorizontalFilterMenuItem.Text = "Vertical Horizontal Filter"
			'
			'StudiesVolatilityChaikinsMenuItem
			'
			Me.StudiesVolatilityChaikinsMenuItem.CheckOnClick = True
			Me.StudiesVolatilityChaikinsMenuItem.Name = "StudiesVolatilityChaikinsMenuItem"
			Me.StudiesVolatilityChaikinsMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesVolatilityChaikinsMenuItem.Text = "Volatility Chaikins"
			'
			'StudiesWilliamsRMenuItem
			'
			Me.StudiesWilliamsRMenuItem.CheckOnClick = True
			Me.StudiesWilliamsRMenuItem.Name = "StudiesWilliamsRMenuItem"
			Me.StudiesWilliamsRMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesWilliamsRMenuItem.Text = "Williams R"
			'
			'DrawingFeaturesMenuItem
			'
			Me.DrawingFeaturesMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DrawingFeaturesGannFanMenuItem, Me.DrawingFeaturesFibonacciArcsMenuItem, Me.DrawingFeaturesFibonacciFanMenuItem, Me.DrawingFeaturesFibonacciRetracementsMenuItem, Me.DrawingFeaturesFibonacciTimeZonesMenuItem, Me.ToolStripSeparator1, Me.DrawingFeaturesMidpointTironeMenuItem, Me.DrawingFeaturesMeanTironeMenuItem, Me.ToolStripSeparator2, Me.DrawingFeaturesSpeedResistanceLinesMenuItem, Me.DrawingFeaturesQuadrantLinesMenuItem, Me.DrawingFeaturesTrendLineMenuItem, Me.ToolStripSeparator3, Me.DrawingFeaturesRemoveAllMenuItem})
			Me.DrawingFeaturesMenuItem.Name = "DrawingFeaturesMenuItem"
			Me.DrawingFeaturesMenuItem.Size = New System.Drawing.Size(104, 20)
			Me.DrawingFeaturesMenuItem.Text = "Drawing Features"
			'
			'DrawingFeaturesGannFanMenuItem
			'
			Me.DrawingFeaturesGannFanMenuItem.Name = "DrawingFeaturesGannFanMenuItem"
			Me.DrawingFeaturesGannFanMenuItem.Size = New System.Drawing.Size(199, 22)
			Me.DrawingFeaturesGannFanMenuItem.Text = "Gann Fan"
			'
			'DrawingFeaturesFibonacciArcsMenuItem
			'
			Me.DrawingFeaturesFibonacciArcsMenuItem.Name = "DrawingFeaturesFibonacciArcsMenuItem"
			Me.DrawingFeaturesFibonacciArcsMenuItem.Size = New System.Drawing.Size(199, 22)
			Me.DrawingFeaturesFibonacciArcsMenuItem.Text = "Fibonacci Arcs"
			'
			'DrawingFeaturesFibonacciFanMenuItem
			'
			Me.DrawingFeaturesFibonacciFanMenuItem.Name = "DrawingFeaturesFibonacciFanMenuItem"
			Me.DrawingFeaturesFibonacciFanMenuItem.Size = New System.Drawing.Size(199, 22)
			Me.DrawingFeaturesFibonacciFanMenuItem.Text = "Fibonacci Fan"
			'
			'DrawingFeaturesFibonacciRetracementsMenuItem
			'
			Me.DrawingFeaturesFibonacciRetracementsMenuItem.Name = "DrawingFeaturesFibonacciRetracementsMenuItem"
			Me.DrawingFeaturesFibonacciRetracementsMenuItem.Size = New System.Drawing.Size(199, 22)
			Me.DrawingFeaturesFibonacciRetracementsMenuItem.Text = "Fibonacci Retracements"
			'
			'DrawingFeaturesFibonacciTimeZonesMenuItem
			'
			Me.DrawingFeaturesFibonacciTimeZonesMenuItem.Name = "DrawingFeaturesFibonacciTimeZonesMenuItem"
			Me.DrawingFeaturesFibonacciTimeZonesMenuItem.Size = New System.Drawing.Size(199, 22)
			Me.DrawingFeaturesFibonacciTimeZonesMenuItem.Text = "Fibonacci Time Zones"
			'
			'ToolStripSeparator1
			'
			Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
			Me.ToolStripSeparator1.Size = New System.Drawing.Size(196, 6)
			'
			'DrawingFeaturesMidpointTironeMenuItem
			'
			Me.DrawingFeaturesMidpointTironeMenuItem.Name = "DrawingFeaturesMidpointTironeMenuItem"
			Me.DrawingFeaturesMidpointTironeMenuItem.Size = New System.Drawing.Size(199, 22)
			Me.DrawingFeaturesMidpointTironeMenuItem.Text = "Midpoint Tirone"
			'
			'DrawingFeaturesMeanTironeMenuItem
			'
			Me.DrawingFeaturesMeanTironeMenuItem.Name = "DrawingFeaturesMeanTironeMenuItem"
			Me.DrawingFeaturesMeanTironeMenuItem.Size = New System.Drawing.Size(199, 22)
			Me.DrawingFeaturesMeanTironeMenuItem.Text = "Mean Tirone"
			'
			'ToolStripSeparator2
			'
			Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
			Me.ToolStripSeparator2.Size = New System.Drawing.Size(196, 6)
			'
			'DrawingFeaturesSpeedResistanceLinesMenuItem
			'
			Me.DrawingFeaturesSpeedResistanceLinesMenuItem.Name = "DrawingFeaturesSpeedResistanceLinesMenuItem"
			Me.DrawingFeaturesSpeedResistanceLinesMenuItem.Size = New System.Drawing.Size(199, 22)
			Me.DrawingFeaturesSpeedResistanceLinesMenuItem.Text = "Speed Resistance Lines"
			'
			'DrawingFeaturesQuadrantLinesMenuItem
			'
			Me.DrawingFeaturesQuadrantLinesMenuItem.Name = "DrawingFeaturesQuadrantLinesMenuItem"
			Me.DrawingFeaturesQuadrantLinesMenuItem.Size = New System.Drawing.Size(199, 22)
			Me.DrawingFeaturesQuadrantLinesMenuItem.Text = "Quadrant Lines"
			'
			'DrawingFeaturesTrendLineMenuItem
			'
			Me.DrawingFeaturesTrendLineMenuItem.Name = "DrawingFeaturesTrendLineMenuItem"
			Me.DrawingFeaturesTrendLineMenuItem.Size = New System.Drawing.Size(199, 22)
			Me.DrawingFeaturesTrendLineMenuItem.Text = "Trend Line"
			'
			'ToolStripSeparator3
			'
			Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
			Me.ToolStripSeparator3.Size = New System.Drawing.Size(196, 6)
			'
			'DrawingFeaturesRemoveAllMenuItem
			'
			Me.DrawingFeaturesRemoveAllMenuItem.Name = "DrawingFeaturesRemoveAllMenuItem"
			Me.DrawingFeaturesRemoveAllMenuItem.Size = New System.Drawing.Size(199, 22)
			Me.DrawingFeaturesRemoveAllMenuItem.Text = "Remove All"
			'
			'ChartFXToolStripContainer
			'
			Me.ChartFXToolStripContainer.BottomToolStripPanelVisible = False
			'
			'ChartFXToolStripContainer.ContentPanel
			'
			Me.ChartFXToolStripContainer.ContentPanel.Controls.Add(Me.ChartFXChart)
			Me.ChartFXToolStripContainer.ContentPanel.Size = New System.Drawing.Size(527, 294)
			Me.ChartFXToolStripContainer.Dock = System.Windows.Forms.DockStyle.Fill
			Me.ChartFXToolStripContainer.LeftToolStripPanelVisible = False
			Me.ChartFXToolStripContainer.Location = New System.Drawing.Point(0, 24)
			Me.ChartFXToolStripContainer.Name = "ChartFXToolStripContainer"
			Me.ChartFXToolStripContainer.RightToolStripPanelVisible = False
			Me.ChartFXToolStripContainer.Size = New System.Drawing.Size(527, 319)
			Me.ChartFXToolStripContainer.TabIndex = 2
			Me.ChartFXToolStripContainer.Text = "ToolStripContainer1"
			'
			'ChartFXToolStripContainer.TopToolStripPanel
			'
			Me.ChartFXToolStripContainer.TopToolStripPanel.Controls.Add(Me.MainToolStrip)
			'
			'ChartFXChart
			'
			Me.ChartFXChart.AllSeries.MarkerShape = ChartFX.WinForms.MarkerShape.None
			Me.ChartFXChart.AxisX.LabelsFormat.Format = CType(5, ChartFX.WinForms.AxisFormat)
			Me.ChartFXChart.AxisY.ForceZero = False
			Me.ChartFXChart.Dock = System.Windows.Forms.DockStyle.Fill
			Me.ChartFXChart.Location = New System.Drawing.Point(0, 0)
			Me.ChartFXChart.MainPane.Proportion = 40.0R
			Me.ChartFXChart.Name = "ChartFXChart"
			Me.ChartFXChart.Palette = "ChartFX.WinForms.Financial|ChartFX.WinForms.Financial.Palettes|Default.pal|Business"
			Me.ChartFXChart.RandomData.Points = 1
			Me.ChartFXChart.RandomData.Series = 5
			Me.ChartFXChart.Size = New System.Drawing.Size(527, 294)
			Me.ChartFXChart.TabIndex = 0
			'
			'MainToolStrip
			'
			Me.MainToolStrip.Dock = System.Windows.Forms.DockStyle.None
			Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InstrumentToolStripComboBox, Me.PrintToolStripButton, Me.ClipboardCopyToolStripDropDownButton, Me.ToolStripSeparator4, Me.DataGridToolStripButton, Me.ToolStripSeparator10, Me.LegendBoxToolStripButton, Me.ChartTypeToolStripSplitButton, Me.StudiesToolStripDropDownButton, Me.ToolStripSeparator5, Me.ZoomInToolStripButton, Me.ToolStripSeparator6, Me.DrawingFeaturesToolStripDropDownButton})
			Me.MainToolStrip.Location = New System.Drawing.Point(3, 0)
			Me.MainToolStrip.Name = "MainToolStrip"
			Me.MainToolStrip.Size = New System.Drawing.Size(367, 25)
			Me.MainToolStrip.TabIndex = 0
			'
			'InstrumentToolStripComboBox
			'
			Me.InstrumentToolStripComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.InstrumentToolStripComboBox.Name = "InstrumentToolStripComboBox"
			Me.InstrumentToolStripComboBox.Size = New System.Drawing.Size(121, 25)
			'
			'PrintToolStripButton
			'
			Me.PrintToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
			Me.PrintToolStripButton.Image = CType(resources.GetObject("PrintToolStripButton.Image"), System.Drawing.Image)
			Me.PrintToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
			Me.PrintToolStripButton.Name = "PrintToolStripButton"
			Me.PrintToolStripButton.Size = New System.Drawing.Size(23, 22)
			Me.PrintToolStripButton.Text = "Print"
			'
			'ClipboardCopyToolStripDropDownButton
			'
			Me.ClipboardCopyToolStripDropDownButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
			Me.ClipboardCopyToolStripDropDownButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ClipboardCopyAsABitmapMenuItem, Me.ClipboardCopyAsAMetafileMenuItem, Me.ClipboardCopyAsTextMenuItem})
			Me.ClipboardCopyToolStripDropDownButton.Image = CType(resources.GetObject("ClipboardCopyToolStripDropDownButton.Image"), System.Drawing.Image)
			Me.ClipboardCopyToolStripDropDownButton.ImageTransparentColor = System.Drawing.Color.Magenta
			Me.ClipboardCopyToolStripDropDownButton.Name = "ClipboardCopyToolStripDropDownButton"
			Me.ClipboardCopyToolStripDropDownButton.Size = New System.Drawing.Size(29, 22)
			Me.ClipboardCopyToolStripDropDownButton.Text = "Copy to clipboard"
			'
			'ClipboardCopyAsABitmapMenuItem
			'
			Me.ClipboardCopyAsABitmapMenuItem.Name = "ClipboardCopyAsABitmapMenuItem"
			Me.ClipboardCopyAsABitmapMenuItem.Size = New System.Drawing.Size(203, 22)
			Me.ClipboardCopyAsABitmapMenuItem.Text = "Copy As a Bitmap"
			'
			'ClipboardCopyAsAMetafileMenuItem
			'
			Me.ClipboardCopyAsAMetafileMenuItem.Name = "ClipboardCopyAsAMetafileMenuItem"
			Me.ClipboardCopyAsAMetafileMenuItem.Size = New System.Drawing.Size(203, 22)
			Me.ClipboardCopyAsAMetafileMenuItem.Text = "Copy As a Metafile"
			'
			'ClipboardCopyAsTextMenuItem
			'
			Me.ClipboardCopyAsTextMenuItem.Name = "ClipboardCopyAsTextMenuItem"
			Me.ClipboardCopyAsTextMenuItem.Size = New System.Drawing.Size(203, 22)
			Me.ClipboardCopyAsTextMenuItem.Text = "Copy As Text(data only)"
			'
			'ToolStripSeparator4
			'
			Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
			Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
			'
			'DataGridToolStripButton
			'
			Me.DataGridToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
			Me.DataGridToolStripButton.Image = CType(resources.GetObject("DataGridToolStripButton.Image"), System.Drawing.Image)
			Me.DataGridToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
			Me.DataGridToolStripButton.Name = "DataGridToolStripButton"
			Me.DataGridToolStripButton.Size = New System.Drawing.Size(23, 22)
			Me.DataGridToolStripButton.Text = "Data Grid"
			'
			'ToolStripSeparator10
			'
			Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
			Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 25)
			'
			'LegendBoxToolStripButton
			'
			Me.LegendBoxToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
			Me.LegendBoxToolStripButton.Image = CType(resources.GetObject("LegendBoxToolStripButton.Image"), System.Drawing.Image)
			Me.LegendBoxToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
			Me.LegendBoxToolStripButton.Name = "LegendBoxToolStripButton"
			Me.LegendBoxToolStripButton.Size = New System.Drawing.Size(23, 22)
			Me.LegendBoxToolStripButton.Text = "Legend Box"
			'
			'ChartTypeToolStripSplitButton
			'
			Me.ChartTypeToolStripSplitButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
			Me.ChartTypeToolStripSplitButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ChartTypeLineToolbarMenuItem, Me.ChartTypeHiLowCloseToolbarMenuItem, Me.ChartTypeOpenHiLowCloseToolbarMenuItem, Me.ChartTypeCandlestickToolbarMenuItem})
			Me.ChartTypeToolStripSplitButton.Image = CType(resources.GetObject("ChartTypeToolStripSplitButton.Image"), System.Drawing.Image)
			Me.ChartTypeToolStripSplitButton.ImageTransparentColor = System.Drawing.Color.Magenta
			Me.ChartTypeToolStripSplitButton.Name = "ChartTypeToolStripSplitButton"
			Me.ChartTypeToolStripSplitButton.Size = New System.Drawing.Size(29, 22)
			Me.ChartTypeToolStripSplitButton.Text = "Chart Type"
			'
			'ChartTypeLineToolbarMenuItem
			'
			Me.ChartTypeLineToolbarMenuItem.Name = "ChartTypeLineToolbarMenuItem"
			Me.ChartTypeLineToolbarMenuItem.Size = New System.Drawing.Size(177, 22)
			Me.ChartTypeLineToolbarMenuItem.Text = "Line"
			'
			'ChartTypeHiLowCloseToolbarMenuItem
			'
			Me.ChartTypeHiLowCloseToolbarMenuItem.Name = "ChartTypeHiLowCloseToolbarMenuItem"
			Me.ChartTypeHiLowCloseToolbarMenuItem.Size = New System.Drawing.Size(177, 22)
			Me.ChartTypeHiLowCloseToolbarMenuItem.Text = "Hi-Low-Close"
			'
			'ChartTypeOpenHiLowCloseToolbarMenuItem
			'
			Me.ChartTypeOpenHiLowCloseToolbarMenuItem.Name = "ChartTypeOpenHiLowCloseToolbarMenuItem"
			Me.ChartTypeOpenHiLowCloseToolbarMenuItem.Size = New System.Drawing.Size(177, 22)
			Me.ChartTypeOpenHiLowCloseToolbarMenuItem.Text = "Open-Hi-Low-Close"
			'
			'ChartTypeCandlestickToolbarMenuItem
			'
			Me.ChartTypeCandlestickToolbarMenuItem.Name = "ChartTypeCandlestickToolbarMenuItem"
			Me.ChartTypeCandlestickToolbarMenuItem.Size = New System.Drawing.Size(177, 22)
			Me.ChartTypeCandlestickToolbarMenuItem.Text = "Candlestick"
			'
			'StudiesToolStripDropDownButton
			'
			Me.StudiesToolStripDropDownButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
			Me.StudiesToolStripDropDownButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StudiesBollingerBandsToolbarMenuItem, Me.StudiesEnvelopeToolbarMenuItem, Me.StudiesMovingAveragesToolbarMenuItem, Me.StudiesMAConvergengeDivergenceToolbarMenuItem, Me.StudiesRelativeStrengthIndexToolbarMenuItem, Me.StudiesAverageTrueRangeToolbarMenuItem, Me.StudiesCommodityChannelIndexToolbarMenuItem, Me.StudiesDetrendedPriceOscillatorToolbarMenuItem, Me.StudiesMassIndexToolbarMenuItem, Me.StudiesMomentumToolbarMenuItem, Me.StudiesPercentualRateOfChangeToolbarMenuItem, Me.StudiesPerformanceToolbarMenuItem, Me.StudiesRateOfChangeToolbarMenuItem, Me.StudiesStandardDeviationToolbarMenuItem, Me.StudiesStochasticsToolbarMenuItem, Me.StudiesTRIXToolbarMenuItem, Me.StudiesVerticalHorizontalFilterToolbarMenuItem, Me.StudiesVolatilityChaikinsToolbarMenuItem, Me.StudiesWilliamsRToolbarMenuItem})
			Me.StudiesToolStripDropDownButton.Image = CType(resources.GetObject("StudiesToolStripDropDownButton.Image"), System.Drawing.Image)
			Me.StudiesToolStripDropDownButton.ImageTransparentColor = System.Drawing.Color.Magenta
			Me.StudiesToolStripDropDownButton.Name = "StudiesToolStripDropDownButton"
			Me.StudiesToolStripDropDownButton.Size = New System.Drawing.Size(29, 22)
			Me.StudiesToolStripDropDownButton.Text = "Studies"
			'
			'StudiesBollingerBandsToolbarMenuItem
			'
			Me.StudiesBollingerBandsToolbarMenuItem.Name = "StudiesBollingerBandsToolbarMenuItem"
			Me.StudiesBollingerBandsToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesBollingerBandsToolbarMenuItem.Text = "Bollinger Bands"
			'
			'StudiesEnvelopeToolbarMenuItem
			'
			Me.StudiesEnvelopeToolbarMenuItem.Name = "StudiesEnvelopeToolbarMenuItem"
			Me.StudiesEnvelopeToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesEnvelopeToolbarMenuItem.Text = "Envelope(Trading Band)"
			'
			'StudiesMovingAveragesToolbarMenuItem
			'
			Me.StudiesMovingAveragesToolbarMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StudiesMovingAverage10ToolbarMenuItem, Me.StudiesMovingAverage50ToolbarMenuItem, Me.StudiesMovingAverage200ToolbarMenuItem})
			Me.StudiesMovingAveragesToolbarMenuItem.Name = "StudiesMovingAveragesToolbarMenuItem"
			Me.StudiesMovingAveragesToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesMovingAveragesToolbarMenuItem.Text = "MovingAverages"
			'
			'StudiesMovingAverage10ToolbarMenuItem
			'
			Me.StudiesMovingAverage10ToolbarMenuItem.Name = "StudiesMovingAverage10ToolbarMenuItem"
			Me.StudiesMovingAverage10ToolbarMenuItem.Size = New System.Drawing.Size(224, 22)
			Me.StudiesMovingAverage10ToolbarMenuItem.Text = "Simple Moving Average - 10"
			'
			'StudiesMovingAverage50ToolbarMenuItem
			'
			Me.StudiesMovingAverage50ToolbarMenuItem.Name = "StudiesMovingAverage50ToolbarMenuItem"
			Me.StudiesMovingAverage50ToolbarMenuItem.Size = New System.Drawing.Size(224, 22)
			Me.StudiesMovingAverage50ToolbarMenuItem.Text = "Simple Moving Average - 50"
			'
			'StudiesMovingAverage200ToolbarMenuItem
			'
			Me.StudiesMovingAverage200ToolbarMenuItem.Name = "StudiesMovingAverage200ToolbarMenuItem"
			Me.StudiesMovingAverage200ToolbarMenuItem.Size = New System.Drawing.Size(224, 22)
			Me.StudiesMovingAverage200ToolbarMenuItem.Text = "Simple Moving Average - 200"
			'
			'StudiesMAConvergengeDivergenceToolbarMenuItem
			'
			Me.StudiesMAConvergengeDivergenceToolbarMenuItem.Name = "StudiesMAConvergengeDivergenceToolbarMenuItem"
			Me.StudiesMAConvergengeDivergenceToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesMAConvergengeDivergenceToolbarMenuItem.Text = "M.A. Convergence/Divergence"
			'
			'StudiesRelativeStrengthIndexToolbarMenuItem
			'
			Me.StudiesRelativeStrengthIndexToolbarMenuItem.Name = "StudiesRelativeStrengthIndexToolbarMenuItem"
			Me.StudiesRelativeStrengthIndexToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesRelativeStrengthIndexToolbarMenuItem.Text = "Relative Strength Index"
			'
			'StudiesAverageTrueRangeToolbarMenuItem
			'
			Me.StudiesAverageTrueRangeToolbarMenuItem.Name = "StudiesAverageTrueRangeToolbarMenuItem"
			Me.StudiesAverageTrueRangeToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesAverageTrueRangeToolbarMenuItem.Text = "Average True Range"
			'
			'StudiesCommodityChannelIndexToolbarMenuItem
			'
			Me.StudiesCommodityChannelIndexToolbarMenuItem.Name = "StudiesCommodityChannelIndexToolbarMenuItem"
			Me.StudiesCommodityChannelIndexToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesCommodityChannelIndexToolbarMenuItem.Text = "Commodity Channel Index"
			'
			'StudiesDetrendedPriceOscillatorToolbarMenuItem
			'
			Me.StudiesDetrendedPriceOscillatorToolbarMenuItem.Name = "StudiesDetrendedPriceOscillatorToolbarMenuItem"
			Me.StudiesDetrendedPriceOscillatorToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesDetrendedPriceOscillatorToolbarMenuItem.Text = "Detrended Price Oscillator"
			'
			'StudiesMassIndexToolbarMenuItem
			'
			Me.StudiesMassIndexToolbarMenuItem.Name = "StudiesMassIndexToolbarMenuItem"
			Me.StudiesMassIndexToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesMassIndexToolbarMenuItem.Text = "Mass Index"
			'
			'StudiesMomentumToolbarMenuItem
			'
			Me.StudiesMomentumToolbarMenuItem.Name = "StudiesMomentumToolbarMenuItem"
			Me.StudiesMomentumToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesMomentumToolbarMenuItem.Text = "Momentum"
			'
			'StudiesPercentualRateOfChangeToolbarMenuItem
			'
			Me.StudiesPercentualRateOfChangeToolbarMenuItem.Name = "StudiesPercentualRateOfChangeToolbarMenuItem"
			Me.StudiesPercentualRateOfChangeToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesPercentualRateOfChangeToolbarMenuItem.Text = "Percentual Rate Of Change"
			'
			'StudiesPerformanceToolbarMenuItem
			'
			Me.StudiesPerformanceToolbarMenuItem.Name = "StudiesPerformanceToolbarMenuItem"
			Me.StudiesPerformanceToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesPerformanceToolbarMenuItem.Text = "Performance"
			'
			'StudiesRateOfChangeToolbarMenuItem
			'
			Me.StudiesRateOfChangeToolbarMenuItem.Name = "StudiesRateOfChangeToolbarMenuItem"
			Me.StudiesRateOfChangeToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesRateOfChangeToolbarMenuItem.Text = "Rate Of Change"
			'
			'StudiesStandardDeviationToolbarMenuItem
			'
			Me.StudiesStandardDeviationToolbarMenuItem.Name = "StudiesStandardDeviationToolbarMenuItem"
			Me.StudiesStandardDeviationToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesStandardDeviationToolbarMenuItem.Text = "Standard Deviation"
			'
			'StudiesStochasticsToolbarMenuItem
			'
			Me.StudiesStochasticsToolbarMenuItem.Name = "StudiesStochasticsToolbarMenuItem"
			Me.StudiesStochasticsToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesStochasticsToolbarMenuItem.Text = "Stochastics"
			'
			'StudiesTRIXToolbarMenuItem
			'
			Me.StudiesTRIXToolbarMenuItem.Name = "StudiesTRIXToolbarMenuItem"
			Me.StudiesTRIXToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesTRIXToolbarMenuItem.Text = "TRIX"
			'
			'StudiesVerticalHorizontalFilterToolbarMenuItem
			'
			Me.StudiesVerticalHorizontalFilterToolbarMenuItem.Name = "StudiesVerticalHorizontalFilterToolbarMenuItem"
			Me.StudiesVerticalHorizontalFilterToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesVerticalHorizontalFilterToolbarMenuItem.Text = "Vertical Horizontal Filter"
			'
			'StudiesVolatilityChaikinsToolbarMenuItem
			'
			Me.StudiesVolatilityChaikinsToolbarMenuItem.Name = "StudiesVolatilityChaikinsToolbarMenuItem"
			Me.StudiesVolatilityChaikinsToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesVolatilityChaikinsToolbarMenuItem.Text = "Volatility Chaikins"
			'
			'StudiesWilliamsRToolbarMenuItem
			'
			Me.StudiesWilliamsRToolbarMenuItem.Name = "StudiesWilliamsRToolbarMenuItem"
			Me.StudiesWilliamsRToolbarMenuItem.Size = New System.Drawing.Size(233, 22)
			Me.StudiesWilliamsRToolbarMenuItem.Text = "Williams R"
			'
			'ToolStripSeparator5
			'
			Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
			Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
			'
			'ZoomInToolStripButton
			'
			Me.ZoomInToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
			Me.ZoomInToolStripButton.Image = CType(resources.GetObject("ZoomInToolStripButton.Image"), System.Drawing.Image)
			Me.ZoomInToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
			Me.ZoomInToolStripButton.Name = "ZoomInToolStripButton"
			Me.ZoomInToolStripButton.Size = New System.Drawing.Size(23, 22)
			Me.ZoomInToolStripButton.Text = "Zoom"
			'
			'ToolStripSeparator6
			'
			Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
			Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
			'
			'DrawingFeaturesToolStripDropDownButton
			'
			Me.DrawingFeaturesToolStripDropDownButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
			Me.DrawingFeaturesToolStripDropDownButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolbarDrawingFeaturesGannFanMenu, Me.ToolbarDrawingFeaturesFibonacciArcsMenu, Me.ToolbarDrawingFeaturesFibonacciFanMenu, Me.ToolbarDrawingFeaturesFibonacciRetracementsMenu, Me.ToolbarDrawingFeaturesFibonacciTimeZonesMenu, Me.ToolStripSeparator7, Me.ToolbarDrawingFeaturesMidpointTironeMenu, Me.ToolbarDrawingFeaturesMeanTironeMenu, Me.ToolStripSeparator8, Me.ToolbarDrawingFeaturesSpeedResistanceLinesMenu, Me.ToolbarDrawingFeaturesQuadrantLinesMenu, Me.ToolbarDrawingFeaturesTrendLineMenu, Me.ToolStripSeparator9, Me.ToolbarDrawingFeaturesRemoveAllMenu})
			Me.DrawingFeaturesToolStripDropDownButton.Image = CType(resources.GetObject("DrawingFeaturesToolStripDropDownButton.Image"), System.Drawing.Image)
			Me.DrawingFeaturesToolStripDropDownButton.ImageTransparentColor = System.Drawing.Color.Magenta
			Me.DrawingFeaturesToolStripDropDownButton.Name = "DrawingFeaturesToolStripDropDownButton"
			Me.DrawingFeaturesToolStripDropDownButton.Size = New System.Drawing.Size(29, 22)
			Me.DrawingFeaturesToolStripDropDownButton.Text = "Drawing Features"
			'
			'ToolbarDrawingFeaturesGannFanMenu
			'
			Me.ToolbarDrawingFeaturesGannFanMenu.Name = "ToolbarDrawingFeaturesGannFanMenu"
			Me.ToolbarDrawingFeaturesGannFanMenu.Size = New System.Drawing.Size(199, 22)
			Me.ToolbarDrawingFeaturesGannFanMenu.Text = "Gann Fan"
			'
			'ToolbarDrawingFeaturesFibonacciArcsMenu
			'
			Me.ToolbarDrawingFeaturesFibonacciArcsMenu.Name = "ToolbarDrawingFeaturesFibonacciArcsMenu"
			Me.ToolbarDrawingFeaturesFibonacciArcsMenu.Size = New System.Drawing.Size(199, 22)
			Me.ToolbarDrawingFeaturesFibonacciArcsMenu.Text = "Fibonacci Arcs"
			'
			'ToolbarDrawingFeaturesFibonacciFanMenu
			'
			Me.ToolbarDrawingFeaturesFibonacciFanMenu.Name = "ToolbarDrawingFeaturesFibonacciFanMenu"
			Me.ToolbarDrawingFeaturesFibonacciFanMenu.Size = New System.Drawing.Size(199, 22)
			Me.ToolbarDrawingFeaturesFibonacciFanMenu.Text = "Fibonacci Fan"
			'
			'ToolbarDrawingFeaturesFibonacciRetracementsMenu
			'
			Me.ToolbarDrawingFeaturesFibonacciRetracementsMenu.Name = "ToolbarDrawingFeaturesFibonacciRetracementsMenu"
			Me.ToolbarDrawingFeaturesFibonacciRetracementsMenu.Size = New System.Drawing.Size(199, 22)
			Me.ToolbarDrawingFeaturesFibonacciRetracementsMenu.Text = "Fibonacci Retracements"
			'
			'ToolbarDrawingFeaturesFibonacciTimeZonesMenu
			'
			Me.ToolbarDrawingFeaturesFibonacciTimeZonesMenu.Name = "ToolbarDrawingFeaturesFibonacciTimeZonesMenu"
			Me.ToolbarDrawingFeaturesFibonacciTimeZonesMenu.Size = New System.Drawing.Size(199, 22)
			Me.ToolbarDrawingFeaturesFibonacciTimeZonesMenu.Text = "Fibonacci Time Zones"
			'
			'ToolStripSeparator7
			'
			Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
			Me.ToolStripSeparator7.Size = New System.Drawing.Size(196, 6)
			'
			'ToolbarDrawingFeaturesMidpointTironeMenu
			'
			Me.ToolbarDrawingFeaturesMidpointTironeMenu.Name = "ToolbarDrawingFeaturesMidpointTironeMenu"
			Me.ToolbarDrawingFeaturesMidpointTironeMenu.Size = New System.Drawing.Size(199, 22)
			Me.ToolbarDrawingFeaturesMidpointTironeMenu.Text = "Midpoint Tirone"
			'
			'ToolbarDrawingFeaturesMeanTironeMenu
			'
			Me.ToolbarDrawingFeaturesMeanTironeMenu.Name = "ToolbarDrawingFeaturesMeanTironeMenu"
			Me.ToolbarDrawingFeaturesMeanTironeMenu.Size = New System.Drawing.Size(199, 22)
			Me.ToolbarDrawingFeaturesMeanTironeMenu.Text = "Mean Tirone"
			'
			'ToolStripSeparator8
			'
			Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
			Me.ToolStripSeparator8.Size = New System.Drawing.Size(196, 6)
			'
			'ToolbarDrawingFeaturesSpeedResistanceLinesMenu
			'
			Me.ToolbarDrawingFeaturesSpeedResistanceLinesMenu.Name = "ToolbarDrawingFeaturesSpeedResistanceLinesMenu"
			Me.ToolbarDrawingFeaturesSpeedResistanceLinesMenu.Size = New System.Drawing.Size(199, 22)
			Me.ToolbarDrawingFeaturesSpeedResistanceLinesMenu.Text = "Speed Resistance Lines"
			'
			'ToolbarDrawingFeaturesQuadrantLinesMenu
			'
			Me.ToolbarDrawingFeaturesQuadrantLinesMenu.Name = "ToolbarDrawingFeaturesQuadrantLinesMenu"
			Me.ToolbarDrawingFeaturesQuadrantLinesMenu.Size = New System.Drawing.Size(199, 22)
			Me.ToolbarDrawingFeaturesQuadrantLinesMenu.Text = "Quadrant Lines"
			'
			'ToolbarDrawingFeaturesTrendLineMenu
			'
			Me.ToolbarDrawingFeaturesTrendLineMenu.Name = "ToolbarDrawingFeaturesTrendLineMenu"
			Me.ToolbarDrawingFeaturesTrendLineMenu.Size = New System.Drawing.Size(199, 22)
			Me.ToolbarDrawingFeaturesTrendLineMenu.Text = "Trend Line"
			'
			'ToolStripSeparator9
			'
			Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
			Me.ToolStripSeparator9.Size = New System.Drawing.Size(196, 6)
			'
			'ToolbarDrawingFeaturesRemoveAllMenu
			'
			Me.ToolbarDrawingFeaturesRemoveAllMenu.Name = "ToolbarDrawingFeaturesRemoveAllMenu"
			Me.ToolbarDrawingFeaturesRemoveAllMenu.Size = New System.Drawing.Size(199, 22)
			Me.ToolbarDrawingFeaturesRemoveAllMenu.Text = "Remove All"
			'
			'PTChartFXContextMenuStrip
			'
			Me.PTChartFXContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextMenuPlaceSpotMarketOrder, Me.ContextMenuPlaceSpotLimitOrder, Me.ContextMenuPlaceOptionOrder, Me.ContextMenuLegendBox, Me.ContextMenuShowOpenPositionsPendingOrders, Me.ContextMenuDataGrid, Me.ContextMenuStudies, Me.ContextMenuDrawingFeatures})
			Me.PTChartFXContextMenuStrip.Name = "PTChartFXContextMenuStrip"
			Me.PTChartFXContextMenuStrip.Size = New System.Drawing.Size(264, 202)
			'
			'ContextMenuPlaceSpotMarketOrder
			'
			Me.ContextMenuPlaceSpotMarketOrder.Name = "ContextMenuPlaceSpotMarketOrder"
			Me.ContextMenuPlaceSpotMarketOrder.Size = New System.Drawing.Size(263, 22)
			Me.ContextMenuPlaceSpotMarketOrder.Text = "Place Spot Market Order"
			'
			'ContextMenuPlaceSpotLimitOrder
			'
			Me.ContextMenuPlaceSpotLimitOrder.Name = "ContextMenuPlaceSpotLimitOrder"
			Me.ContextMenuPlaceSpotLimitOrder.Size = New System.Drawing.Size(263, 22)
			Me.ContextMenuPlaceSpotLimitOrder.Text = "Place Spot Limit Order"
			'
			'ContextMenuPlaceOptionOrder
			'
			Me.ContextMenuPlaceOptionOrder.Name = "ContextMenuPlaceOptionOrder"
			Me.ContextMenuPlaceOptionOrder.Size = New System.Drawing.Size(263, 22)
			Me.ContextMenuPlaceOptionOrder.Text = "Place Option Order"
			'
			'ContextMenuLegendBox
			'
			Me.ContextMenuLegendBox.Name = "ContextMenuLegendBox"
			Me.ContextMenuLegendBox.Size = New System.Drawing.Size(263, 22)
			Me.ContextMenuLegendBox.Text = "Legend Box"
			'
			'ContextMenuShowOpenPositionsPendingOrders
			'
			Me.ContextMenuShowOpenPositionsPendingOrders.Name = "ContextMenuShowOpenPositionsPendingOrders"
			Me.ContextMenuShowOpenPositionsPendingOrders.Size = New System.Drawing.Size(263, 22)
			Me.ContextMenuShowOpenPositionsPendingOrders.Text = "Show Open Positions/Pending Orders"
			'
			'ContextMenuDataGrid
			'
			Me.ContextMenuDataGrid.Name = "ContextMenuDataGrid"
			Me.ContextMenuDataGrid.Size = New System.Drawing.Size(263, 22)
			Me.ContextMenuDataGrid.Text = "Data Grid"
			'
			'ContextMenuStudies
			'
			Me.ContextMenuStudies.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextMenuStudiesBollingerBands, Me.ContextMenuStudiesEnvelope, Me.ContextMenuStudiesMovingAverages, Me.ContextMenuStudiesMAConvergenceDivergence, Me.ContextMenuStudiesRelativeStrengthIndex, Me.ContextMenuStudiesAverageTrueRange, Me.ContextMenuStudiesCommodityChannelIndex, Me.ContextMenuStudiesDetrendedPriceOscillator, Me.ContextMenuStudiesMassIndex, Me.ContextMenuStudiesMomentum, Me.ContextMenuStudiesPercentualRateOfChange, Me.ContextMenuStudiesPerformance, Me.ContextMenuStudiesRateOfChange, Me.ContextMenuStudiesStandardDeviation, Me.ContextMenuStudiesStochastics, Me.ContextMenuStudiesTRIX, Me.ContextMenuStudiesVerticalHorizontalFilter, Me.ContextMenuStudiesVolatilityChaikins, Me.ContextMenuStudiesWilliamsR})
			Me.ContextMenuStudies.Name = "ContextMenuStudies"
			Me.ContextMenuStudies.Size = New System.Drawing.Size(263, 22)
			Me.ContextMenuStudies.Text = "Studies"
			'
			'ContextMenuStudiesBollingerBands
			'
			Me.ContextMenuStudiesBollingerBands.Name = "ContextMenuStudiesBollingerBands"
			Me.ContextMenuStudiesBollingerBands.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesBollingerBands.Text = "Bollinger Bands"
			'
			'ContextMenuStudiesEnvelope
			'
			Me.ContextMenuStudiesEnvelope.Name = "ContextMenuStudiesEnvelope"
			Me.ContextMenuStudiesEnvelope.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesEnvelope.Text = "Envelope(Trading Band)"
			'
			'ContextMenuStudiesMovingAverages
			'
			Me.ContextMenuStudiesMovingAverages.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextMenuStudiesMovingAverage10, Me.ContextMenuStudiesMovingAverage50, Me.ContextMenuStudiesMovingAverage200})
			Me.ContextMenuStudiesMovingAverages.Name = "ContextMenuStudiesMovingAverages"
			Me.ContextMenuStudiesMovingAverages.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesMovingAverages.Text = "Moving Averages"
			'
			'ContextMenuStudiesMovingAverage10
			'
			Me.ContextMenuStudiesMovingAverage10.Name = "ContextMenuStudiesMovingAverage10"
			Me.ContextMenuStudiesMovingAverage10.Size = New System.Drawing.Size(224, 22)
			Me.ContextMenuStudiesMovingAverage10.Text = "Simple Moving Average - 10"
			'
			'ContextMenuStudiesMovingAverage50
			'
			Me.ContextMenuStudiesMovingAverage50.Name = "ContextMenuStudiesMovingAverage50"
			Me.ContextMenuStudiesMovingAverage50.Size = New System.Drawing.Size(224, 22)
			Me.ContextMenuStudiesMovingAverage50.Text = "Simple Moving Average - 50"
			'
			'ContextMenuStudiesMovingAverage200
			'
			Me.ContextMenuStudiesMovingAverage200.Name = "ContextMenuStudiesMovingAverage200"
			Me.ContextMenuStudiesMovingAverage200.Size = New System.Drawing.Size(224, 22)
			Me.ContextMenuStudiesMovingAverage200.Text = "Simple Moving Average - 200"
			'
			'ContextMenuStudiesMAConvergenceDivergence
			'
			Me.ContextMenuStudiesMAConvergenceDivergence.Name = "ContextMenuStudiesMAConvergenceDivergence"
			Me.ContextMenuStudiesMAConvergenceDivergence.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesMAConvergenceDivergence.Text = "M.A. Convergence/Divergence"
			'
			'ContextMenuStudiesRelativeStrengthIndex
			'
			Me.ContextMenuStudiesRelativeStrengthIndex.Name = "ContextMenuStudiesRelativeStrengthIndex"
			Me.ContextMenuStudiesRelativeStrengthIndex.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesRelativeStrengthIndex.Text = "Relative Strength Index"
			'
			'ContextMenuStudiesAverageTrueRange
			'
			Me.ContextMenuStudiesAverageTrueRange.Name = "ContextMenuStudiesAverageTrueRange"
			Me.ContextMenuStudiesAverageTrueRange.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesAverageTrueRange.Text = "Average True Range"
			'
			'ContextMenuStudiesCommodityChannelIndex
			'
			Me.ContextMenuStudiesCommodityChannelIndex.Name = "ContextMenuStudiesCommodityChannelIndex"
			Me.ContextMenuStudiesCommodityChannelIndex.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesCommodityChannelIndex.Text = "Commodity Channel Index"
			'
			'ContextMenuStudiesDetrendedPriceOscillator
			'
			Me.ContextMenuStudiesDetrendedPriceOscillator.Name = "ContextMenuStudiesDetrendedPriceOscillator"
			Me.ContextMenuStudiesDetrendedPriceOscillator.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesDetrendedPriceOscillator.Text = "Detrended Price Oscillator"
			'
			'ContextMenuStudiesMassIndex
			'
			Me.ContextMenuStudiesMassIndex.Name = "ContextMenuStudiesMassIndex"
			Me.ContextMenuStudiesMassIndex.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesMassIndex.Text = "Mass Index"
			'
			'ContextMenuStudiesMomentum
			'
			Me.ContextMenuStudiesMomentum.Name = "ContextMenuStudiesMomentum"
			Me.ContextMenuStudiesMomentum.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesMomentum.Text = "Momentum"
			'
			'ContextMenuStudiesPercentualRateOfChange
			'
			Me.ContextMenuStudiesPercentualRateOfChange.Name = "ContextMenuStudiesPercentualRateOfChange"
			Me.ContextMenuStudiesPercentualRateOfChange.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesPercentualRateOfChange.Text = "Percentual Rate Of Change"
			'
			'ContextMenuStudiesPerformance
			'
			Me.ContextMenuStudiesPerformance.Name = "ContextMenuStudiesPerformance"
			Me.ContextMenuStudiesPerformance.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesPerformance.Text = "Performance"
			'
			'ContextMenuStudiesRateOfChange
			'
			Me.ContextMenuStudiesRateOfChange.Name = "ContextMenuStudiesRateOfChange"
			Me.ContextMenuStudiesRateOfChange.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesRateOfChange.Text = "Rate Of Change"
			'
			'ContextMenuStudiesStandardDeviation
			'
			Me.ContextMenuStudiesStandardDeviation.Name = "ContextMenuStudiesStandardDeviation"
			Me.ContextMenuStudiesStandardDeviation.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesStandardDeviation.Text = "Standard Deviation"
			'
			'ContextMenuStudiesStochastics
			'
			Me.ContextMenuStudiesStochastics.Name = "ContextMenuStudiesStochastics"
			Me.ContextMenuStudiesStochastics.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesStochastics.Text = "Stochastics"
			'
			'ContextMenuStudiesTRIX
			'
			Me.ContextMenuStudiesTRIX.Name = "ContextMenuStudiesTRIX"
			Me.ContextMenuStudiesTRIX.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesTRIX.Text = "TRIX"
			'
			'ContextMenuStudiesVerticalHorizontalFilter
			'
			Me.ContextMenuStudiesVerticalHorizontalFilter.Name = "ContextMenuStudiesVerticalHorizontalFilter"
			Me.ContextMenuStudiesVerticalHorizontalFilter.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesVerticalHorizontalFilter.Text = "Vertical Horizontal Filter"
			'
			'ContextMenuStudiesVolatilityChaikins
			'
			Me.ContextMenuStudiesVolatilityChaikins.Name = "ContextMenuStudiesVolatilityChaikins"
			Me.ContextMenuStudiesVolatilityChaikins.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesVolatilityChaikins.Text = "Volatility Chaikins"
			'
			'ContextMenuStudiesWilliamsR
			'
			Me.ContextMenuStudiesWilliamsR.Name = "ContextMenuStudiesWilliamsR"
			Me.ContextMenuStudiesWilliamsR.Size = New System.Drawing.Size(233, 22)
			Me.ContextMenuStudiesWilliamsR.Text = "Williams R"
			'
			'ContextMenuDrawingFeatures
			'
			Me.ContextMenuDrawingFeatures.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextMenuDrawingFeaturesGannFan, Me.ContextMenuDrawingFeaturesFibonacciArcs, Me.ContextMenuDrawingFeaturesFibonacciFan, Me.ContextMenuDrawingFeaturesFibonacciRetracements, Me.ContextMenuDrawingFeaturesFibonacciTimeZones, Me.ToolStripSeparator11, Me.ContextMenuDrawingFeaturesMidpointTirone, Me.ContextMenuDrawingFeaturesMeanTirone, Me.ToolStripSeparator12, Me.ContextMenuDrawingFeaturesSpeedResistanceLines, Me.ContextMenuDrawingFeaturesQuadrantLines, Me.ContextMenuDrawingFeaturesTrendLine, Me.ToolStripSeparator13, Me.ContextMenuDrawingFeaturesRemoveAll})
			Me.ContextMenuDrawingFeatures.Name = "ContextMenuDrawingFeatures"
			Me.ContextMenuDrawingFeatures.Size = New System.Drawing.Size(263, 22)
			Me.ContextMenuDrawingFeatures.Text = "Drawing Features"
			'
			'ContextMenuDrawingFeaturesGannFan
			'
			Me.ContextMenuDrawingFeaturesGannFan.Name = "ContextMenuDrawingFeaturesGannFan"
			Me.ContextMenuDrawingFeaturesGannFan.Size = New System.Drawing.Size(199, 22)
			Me.ContextMenuDrawingFeaturesGannFan.Text = "Gann Fan"
			'
			'ContextMenuDrawingFeaturesFibonacciArcs
			'
			Me.ContextMenuDrawingFeaturesFibonacciArcs.Name = "ContextMenuDrawingFeaturesFibonacciArcs"
			Me.ContextMenuDrawingFeaturesFibonacciArcs.Size = New System.Drawing.Size(199, 22)
			Me.ContextMenuDrawingFeaturesFibonacciArcs.Text = "Fibonacci Arcs"
			'
			'ContextMenuDrawingFeaturesFibonacciFan
			'
			Me.ContextMenuDrawingFeaturesFibonacciFan.Name = "ContextMenuDrawingFeaturesFibonacciFan"
			Me.ContextMenuDrawingFeaturesFibonacciFan.Size = New System.Drawing.Size(199, 22)
			Me.ContextMenuDrawingFeaturesFibonacciFan.Text = "Fibonacci Fan"
			'
			'ContextMenuDrawingFeaturesFibonacciRetracements
			'
			Me.ContextMenuDrawingFeaturesFibonacciRetracements.Name = "ContextMenuDrawingFeaturesFibonacciRetracements"
			Me.ContextMenuDrawingFeaturesFibonacciRetracements.Size = New System.Drawing.Size(199, 22)
			Me.ContextMenuDrawingFeaturesFibonacciRetracements.Text = "Fibonacci Retracements"
			'
			'ContextMenuDrawingFeaturesFibonacciTimeZones
			'
			Me.ContextMenuDrawingFeaturesFibonacciTimeZones.Name = "ContextMenuDrawingFeaturesFibonacciTimeZones"
			Me.ContextMenuDrawingFeaturesFibonacciTimeZones.Size = New System.Drawing.Size(199, 22)
			Me.ContextMenuDrawingFeaturesFibonacciTimeZones.Text = "Fibonacci Time Zones"
			'
			'ToolStripSeparator11
			'
			Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
			Me.ToolStripSeparator11.Size = New System.Drawing.Size(196, 6)
			'
			'ContextMenuDrawingFeaturesMidpointTirone
			'
			Me.ContextMenuDrawingFeaturesMidpointTirone.Name = "ContextMenuDrawingFeaturesMidpointTirone"
			Me.ContextMenuDrawingFeaturesMidpointTirone.Size = New System.Drawing.Size(199, 22)
			Me.ContextMenuDrawingFeaturesMidpointTirone.Text = "Midpoint Tirone"
			'
			'ContextMenuDrawingFeaturesMeanTirone
			'
			Me.ContextMenuDrawingFeaturesMeanTirone.Name = "ContextMenuDrawingFeaturesMeanTirone"
			Me.ContextMenuDrawingFeaturesMeanTirone.Size = New System.Drawing.Size(199, 22)
			Me.ContextMenuDrawingFeaturesMeanTirone.Text = "Mean Tirone"
			'
			'ToolStripSeparator12
			'
			Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
			Me.ToolStripSeparator12.Size = New System.Drawing.Size(196, 6)
			'
			'ContextMenuDrawingFeaturesSpeedResistanceLines
			'
			Me.ContextMenuDrawingFeaturesSpeedResistanceLines.Name = "ContextMenuDrawingFeaturesSpeedResistanceLines"
			Me.ContextMenuDrawingFeaturesSpeedResistanceLines.Size = New System.Drawing.Size(199, 22)
			Me.ContextMenuDrawingFeaturesSpeedResistanceLines.Text = "Speed Resistance Lines"
			'
			'ContextMenuDrawingFeaturesQuadrantLines
			'
			Me.ContextMenuDrawingFeaturesQuadrantLines.Name = "ContextMenuDrawingFeaturesQuadrantLines"
			Me.ContextMenuDrawingFeaturesQuadrantLines.Size = New System.Drawing.Size(199, 22)
			Me.ContextMenuDrawingFeaturesQuadrantLines.Text = "Quadrant Lines"
			'
			'ContextMenuDrawingFeaturesTrendLine
			'
			Me.ContextMenuDrawingFeaturesTrendLine.Name = "ContextMenuDrawingFeaturesTrendLine"
			Me.ContextMenuDrawingFeaturesTrendLine.Size = New System.Drawing.Size(199, 22)
			Me.ContextMenuDrawingFeaturesTrendLine.Text = "Trend Line"
			'
			'ToolStripSeparator13
			'
			Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
			Me.ToolStripSeparator13.Size = New System.Drawing.Size(196, 6)
			'
			'ContextMenuDrawingFeaturesRemoveAll
			'
			Me.ContextMenuDrawingFeaturesRemoveAll.Name = "ContextMenuDrawingFeaturesRemoveAll"
			Me.ContextMenuDrawingFeaturesRemoveAll.Size = New System.Drawing.Size(199, 22)
			Me.ContextMenuDrawingFeaturesRemoveAll.Text = "Remove All"
			'
			'PTChartFXCustomGridlineContextMenuStrip
			'
			Me.PTChartFXCustomGridlineContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextMenuCloseOpenposition, Me.ContextMenuChangePendingPosition})
			Me.PTChartFXCustomGridlineContextMenuStrip.Name = "PTChartFXCustomGridlineContextMenuStrip"
			Me.PTChartFXCustomGridlineContextMenuStrip.Size = New System.Drawing.Size(123, 48)
			'
			'ContextMenuCloseOpenposition
			'
			Me.ContextMenuCloseOpenposition.Name = "ContextMenuCloseOpenposition"
			Me.ContextMenuCloseOpenposition.Size = New System.Drawing.Size(122, 22)
			Me.ContextMenuCloseOpenposition.Text = "Close"
			'
			'ContextMenuChangePendingPosition
			'
			Me.ContextMenuChangePendingPosition.Name = "ContextMenuChangePendingPosition"
			Me.ContextMenuChangePendingPosition.Size = New System.Drawing.Size(122, 22)
			Me.ContextMenuChangePendingPosition.Text = "Change"
			'
			'PTFormChartFX
			'
			Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
			Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
			Me.ClientSize = New System.Drawing.Size(527, 343)
			Me.Controls.Add(Me.ChartFXToolStripContainer)
			Me.Controls.Add(Me.ChartFXMenuStrip)
			Me.MainMenuStrip = Me.ChartFXMenuStrip
			Me.Name = "PTFormChartFX"
			Me.Text = "PTFormChartFX"
			Me.ChartFXMenuStrip.ResumeLayout(False)
			Me.ChartFXMenuStrip.PerformLayout()
			Me.ChartFXToolStripContainer.ContentPanel.ResumeLayout(False)
			Me.ChartFXToolStripContainer.ContentPanel.PerformLayout()
			Me.ChartFXToolStripContainer.TopToolStripPanel.ResumeLayout(False)
			Me.ChartFXToolStripContainer.TopToolStripPanel.PerformLayout()
			Me.ChartFXToolStripContainer.ResumeLayout(False)
			Me.ChartFXToolStripContainer.PerformLayout()
			CType(Me.ChartFXChart, System.ComponentModel.ISupportInitialize).EndInit()
			Me.MainToolStrip.ResumeLayout(False)
			Me.MainToolStrip.PerformLayout()
			Me.PTChartFXContextMenuStrip.ResumeLayout(False)
			Me.PTChartFXCustomGridlineContextMenuStrip.ResumeLayout(False)
			Me.ResumeLayout(False)
			Me.PerformLayout()

		End Sub

	End Class
End Namespace
