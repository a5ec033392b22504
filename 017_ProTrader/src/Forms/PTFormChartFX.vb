Imports System.Drawing.Printing
Imports ChartFX.WinForms
Imports Models.PriceBar
Imports System.Timers
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports ChartFX.WinForms.Internal
Imports ChartFX.WinForms.Annotation
Imports ChartFX.WinForms.Adornments
Imports ChartFX.WinForms.Layers
Imports ProTrader.Controls
Imports ChartFX.WinForms.DataGrid
Imports ChartFX.WinForms.Financial
Imports EvtaTro.Tools.OptionCalculator.UI.DevEx

Namespace Forms

    Partial Public Class PTFormChartFX
        Inherits PTFormPrices

        ''' <summary>
        ''' Both grid lines are Nothing until created.
        ''' </summary>
        Private stopPriceLine As CustomGridLine
        ''' <summary>
        ''' Kept in a field of its own apart from stopPriceLine, so either line can exist while the
        ''' other is still Nothing; test each one on its own before using it.
        ''' </summary>
        Private limitPriceLine As CustomGridLine

#Region "Chart variables"
        ''' <summary>
        ''' Holds a ChartFX HitType value; with no initializer it starts at that enumeration's zero
        ''' value until something assigns it.
        ''' </summary>
        Private currentMouseUpHotType As ChartFX.WinForms.HitType
        ''' <summary>
        ''' Friend, so this is visible across the whole assembly, while mMaxNoOfBars (500) is
        ''' Private to this class. The default of 150 sits 350 below that value.
        ''' </summary>
        Friend Const DEFAULT_NUM_BARS As Integer = 150

        ''' <summary>
        ''' Typed as the IBTAccount interface, so any implementing object can be stored here;
        ''' reading a member through it before it is assigned throws a NullReferenceException.
        ''' </summary>
        Private mAccount As IBTAccount
        ''' <summary>
        ''' A Boolean field reads as False until code sets it.
        ''' </summary>
        Private mCanGroupTrade As Boolean

        'Spot order and position label colors

        'Option order and position label colors
        ''' <summary>
        ''' A Private Const is fixed at compile time. It is visible to every partial part of this
        ''' class but to no other type.
        ''' </summary>
        Private Const mStudiesYAxisCustomDecimalPlaces As Integer = 4

        ''' <summary>
        ''' DEFAULT_NUM_BARS is 150 / 500 = 0.3 of this value. As a constant, each use in this class
        ''' is replaced by 500 at compile time, so a new value takes effect only after a rebuild.
        ''' </summary>
        Private Const mMaxNoOfBars As Integer = 500

        ''' <summary>
        ''' Declared without WithEvents, so no Handles clause can bind to this worker. Any handlers
        ''' for its events have to be attached with AddHandler to whatever instance is assigned
        ''' here.
        ''' </summary>
        Private ChartDataBackgroundWorker As System.ComponentModel.BackgroundWorker
        ''' <summary>
        ''' Nothing until assigned.
        ''' </summary>
        Private mSelectedOpenOrderOrPendingPosition As IBTOpenPosition

#End Region

#Region "Chart future"

        ''' <summary>
        ''' Both calls and puts are Nothing until assigned.
        ''' </summary>
        Private calls As IOptionQuoteRange
        ''' <summary>
        ''' Held apart from calls, so one side can be loaded while the other is still Nothing; check
        ''' each one before reading from it.
        ''' </summary>
        Private puts As IOptionQuoteRange

#End Region

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        ''' <summary>
        ''' These are WithEvents fields. Assigning a different instance detaches every
        ''' Handles-clause handler from the old object and attaches it to the new one. Setting a
        ''' field to Nothing leaves those handlers unbound. Because the fields are Friend, any code
        ''' in the assembly can make such a swap.
        ''' </summary>
        Friend WithEvents ChartFXMenuStrip As System.Windows.Forms.MenuStrip
        ''' <summary>
        ''' A ToolStripContainer supplies top, bottom, left and right panels for docking tool
        ''' strips, with a content panel in its centre.
        ''' </summary>
        Friend WithEvents ChartFXToolStripContainer As System.Windows.Forms.ToolStripContainer
        Friend WithEvents EditMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents EditNoOfBarsMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
        ''' <summary>
        ''' ToolStripComboBox wraps a ComboBox and raises events such as SelectedIndexChanged on
        ''' itself, so a Handles clause can name this field directly.
        ''' </summary>
        Friend WithEvents InstrumentToolStripComboBox As System.Windows.Forms.ToolStripComboBox
        Friend WithEvents EditTimeScaleMenuItem As System.Windows.Forms.ToolStripMenuItem
        ''' <summary>
        ''' ToolStripMenuItem has no built-in grouping, so setting Checked on one of these
        ''' time-scale items leaves the Checked values of the others, down to the monthly item,
        ''' unchanged.
        ''' </summary>
        Friend WithEvents EditTimeScaleTicksMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents EditTimeScaleOneMinuteMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents EditTimeScaleTwoMinutesMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents EditTimeScaleFiveMinutesMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents EditTimeScale15MinutesMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents EditTimeScale30MinutesMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents EditTimeScale60MinutesMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents EditTimeScaleDailyMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents EditTimeScaleMonthlyMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents FileMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents FilePrintPageSetupMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents FilePrintPreviewMenuItem As System.Windows.Forms.ToolStripMenuItem
        ''' <summary>
        ''' FilePrintMenuItem and PrintToolStripButton are separate fields, so a Handles clause
        ''' bound to one does not fire for the other unless the clause names both.
        ''' </summary>
        Friend WithEvents FilePrintMenuItem As System.Windows.Forms.ToolStripMenuItem
        ''' <summary>
        ''' The three Edit copy items and the three ClipboardCopyAs items further down are separate
        ''' fields; a handler meant for a menu item and its toolbar counterpart must name both.
        ''' </summary>
        Friend WithEvents EditCopyAsBitmapMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents EditCopyAsMetafileMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents EditCopyAsTextMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ViewMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ViewLegendBoxMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ViewOpenPositionsPendingOrdersMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ViewRealTimeDataUpdatesMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ChartTypeMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ChartTypeLineMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ChartTypeHiLowCloseMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ChartTypeOpenHiLowCloseMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ChartTypeCandlestickMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolsMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolsDataGridMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolsZoomInMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesMenuItem As System.Windows.Forms.ToolStripMenuItem
        ''' <summary>
        ''' The toolbar counterpart of FilePrintMenuItem; its events reach only handlers that name
        ''' this field.
        ''' </summary>
        Friend WithEvents PrintToolStripButton As System.Windows.Forms.ToolStripButton
        ''' <summary>
        ''' A ToolStripDropDownButton opens its DropDownItems list when clicked rather than running
        ''' one action of its own.
        ''' </summary>
        Friend WithEvents ClipboardCopyToolStripDropDownButton As System.Windows.Forms.ToolStripDropDownButton
        Friend WithEvents ClipboardCopyAsABitmapMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ClipboardCopyAsAMetafileMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ClipboardCopyAsTextMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
        ''' <summary>
        ''' LegendBoxToolStripButton and DataGridToolStripButton are fields apart from
        ''' ViewLegendBoxMenuItem and ToolsDataGridMenuItem, and WinForms does not keep the Checked
        ''' state of two items in step by itself.
        ''' </summary>
        Friend WithEvents LegendBoxToolStripButton As System.Windows.Forms.ToolStripButton
        Friend WithEvents DataGridToolStripButton As System.Windows.Forms.ToolStripButton
        ''' <summary>
        ''' Typed as ToolStripDropDownButton, not ToolStripSplitButton, so it has no ButtonClick
        ''' event and no separate button area; a click anywhere on it opens the drop-down.
        ''' </summary>
        Friend WithEvents ChartTypeToolStripSplitButton As System.Windows.Forms.ToolStripDropDownButton
        ''' <summary>
        ''' These four toolbar items sit beside the ChartType menu items above under different field
        ''' names, so a Handles clause must name both to share one handler.
        ''' </summary>
        Friend WithEvents ChartTypeLineToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ChartTypeHiLowCloseToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ChartTypeOpenHiLowCloseToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ChartTypeCandlestickToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        ''' <summary>
        ''' Like the chart-type button, this ToolStripDropDownButton opens its list on click; each
        ''' study item below is its own field with its own events.
        ''' </summary>
        Friend WithEvents StudiesToolStripDropDownButton As System.Windows.Forms.ToolStripDropDownButton
        Friend WithEvents StudiesBollingerBandsToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesEnvelopeToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesMovingAveragesToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        ''' <summary>
        ''' The 10, 50 and 200 moving-average items are three separate fields, so each period has
        ''' its own Click event and Checked state.
        ''' </summary>
        Friend WithEvents StudiesMovingAverage10ToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesMovingAverage50ToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesMovingAverage200ToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesRelativeStrengthIndexToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesAverageTrueRangeToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesCommodityChannelIndexToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesDetrendedPriceOscillatorToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesMassIndexToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesMomentumToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesPercentualRateOfChangeToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesPerformanceToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesRateOfChangeToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesStandardDeviationToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesStochasticsToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesTRIXToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesVerticalHorizontalFilterToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesVolatilityChaikinsToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents StudiesWilliamsRToolbarMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
        ''' <summary>
        ''' The toolbar counterpart of ToolsZoomInMenuItem; a handler meant for both must list both
        ''' in its Handles clause.
        ''' </summary>
        Friend WithEvents ZoomInToolStripButton As System.Windows.Forms.ToolStripButton
        ''' <summary>
        ''' A ToolStripSeparator draws a divider line in its owning strip and cannot be selected by
        ''' the user.
        ''' </summary>
        Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator

    End Class

End Namespace
