#Region "Imports"

Imports Models
Imports ProTrader.Config
Imports PTPresentation
Imports PTPresentation.Utilities
Imports FxBPricesInterfaces
Imports ProTrader.Controls
Imports PTStrings
Imports ProTrader.Main.Main
Imports System.Windows.Documents
Imports ChartFX.WinForms
Imports ProTrader.Utility
Imports ProTrader.workspace
Imports System.Timers
Imports System.Windows.Threading

#End Region

Namespace Forms

    Partial Public Class PTFormChartFX
        Inherits PTFormPrices

#Region "Constructors and Destructor"
        ''' <summary>
        ''' The default form is neither loaded by a workspace nor dockable.
        ''' </summary>
        Public Sub New()
            Me.New(False, False)
        End Sub

        Public Sub New(dockableWindow As Boolean)
            Me.New(False, dockableWindow)
        End Sub

        Public Sub New(LoadedByWorkspace As Boolean, dockableWindow As Boolean)
            MyBase.New(LoadedByWorkspace, dockableWindow, False)

            ' The form stays hidden while its controls are created and configured. The chart,
            ' toolbars and menu strip are also hidden below.
            Me.Visible = False

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            Category = FxbCategory.Quote

            ' This fills the list with whatever cash instruments exist at construction. It is
            ' refilled once price initialisation reports completion.
            InstrumentToolStripComboBox.Items.AddRange(Models.Instrument.CashInstrumentList.ToArray())

            ' This handler can be raised from any thread, because ReloadSymbolCombo marshals
            ' itself onto the UI thread.
            AddHandler ProTrader.Main.Main.ptApplication.OnPriceInitializationProgress, AddressOf Application_OnPriceInitializationProgress

            ChartFXChart.ToolBar.Visible = False
            ChartFXChart.ChartAnnotations.EnableUI = True
            MainMenuStrip.Visible = False
            MainToolStrip.Visible = False
            ChartFXChart.Visible = False
            ChartFXToolStripContainer.Visible = False

            Call SetLanguage()
            Call LoadIcons()

            ' VB field initializers have already run at this point, so this is Daily unless the
            ' base constructor changed it.
            Call InitializeTimeScaleMenuItems(mPriceBarDurationID)
            ' The sender and event arguments are Nothing, so the handler must not depend on them.
            ' Candlestick is the initial chart type.
            Call ChartTypeCandlestickMenuItem_Click(Nothing, Nothing)
        End Sub

        Private Sub Application_OnPriceInitializationProgress(ptStrCaption As String, progressIncrement As Integer)
            ' Only a progress value of exactly 100 counts as completion. Every other increment is
            ' ignored.
            If progressIncrement = 100 Then
                ReloadSymbolCombo()
            End If
        End Sub

        ''' <summary>
        ''' Invoke is synchronous, so the thread raising the progress event waits until the combo
        ''' has been refilled on the UI thread. Clearing before AddRange keeps repeated completion
        ''' events from duplicating entries.
        ''' </summary>
        Private Sub ReloadSymbolCombo()
            If InvokeRequired Then
                Invoke(New MethodInvoker(AddressOf ReloadSymbolCombo))
            Else
                InstrumentToolStripComboBox.Items.Clear()
                InstrumentToolStripComboBox.Items.AddRange(Models.Instrument.CashInstrumentList.ToArray())
                ' Clearing the items drops the combo's selection. When a symbol is already chosen,
                ' the menus and toolbars are initialised again; with no symbol the form is left as
                ' it is.
                If Not String.IsNullOrEmpty(mSymbol) Then
                    Me.InitializeMenusAndToolbars()
                End If
            End If
        End Sub

        'Form overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Managed components are only released on an explicit Dispose. When disposing is
            ' False, only the base class cleans up.
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

#End Region

#Region " Controls "
#End Region

        ' Chart

        'Chart/Grid 
#Region " Class Member Declarations "
        ''' <summary>
        ''' An empty symbol means no instrument is chosen yet. ReloadSymbolCombo relies on this
        ''' check.
        ''' </summary>
        Protected mSymbol As String = String.Empty

        ' Stores the end time of the bar
        ' In non-realtime mode this is the time of the last available bar
        ' In realtime mode this is the current time that the bar updates
        Protected mEndingBarDateTime As DateTime = DateTime.MinValue
        Protected mPriceBarDurationID As Models.PriceBarDurationCommandIDs = Models.PriceBarDurationCommandIDs.Daily

        ' Stores the number of bars
        ' We allow viewing of many bars. The default is a screen full.
        Protected mNofBars As Integer = DEFAULT_NUM_BARS
        Protected mMonitorLock As Object = New Object
        Protected mOpenPositions As New ArrayList

        ' Spot
        Protected mSpotOrderTextColor As Color = Color.Red
        Protected mSpotPendingOrderTextColor As Color = Color.DarkRed
        Protected mSpotLimitOrderTextColor As Color = Color.Orange
        Protected mSpotPendingLimitOrderTextColor As Color = Color.DarkOrange
        Protected mSpotStopOrderTextColor As Color = Color.Peru
        Protected mSpotPendingStopOrderTextColor As Color = Color.Brown

        ' Option
        Protected mOptionOrderTextColor As Color = Color.Green
        Protected mOptionPendingOrderTextColor As Color = Color.DarkGreen
        Protected mOptionLimitOrderTextColor As Color = Color.Blue
        Protected mOptionPendingLimitOrderTextColor As Color = Color.DarkBlue
        Protected mOptionStopOrderTextColor As Color = Color.BlueViolet
        Protected mOptionPendingStopOrderTextColor As Color = Color.DarkMagenta


        ' Flag to know if to send or not realtime updates to the chart.
        ' The chart can opt to mute updates.
        Protected viewRealtimeDataUpdates As Boolean = True

        ' Some booleans to know mouse information for the chart.
        ' If the mouse is up or down. Is it over a hotspot? it is overthe chart?
        ' The last two are in case the chart is not focused but pressed a button
        ' over something that we want him to focus it. Thna we don't let it to scroll
        Protected mouseIsDown As Boolean
        Protected mouseOverHotSpot As Boolean
        Protected mouseOverChartPanel As Boolean = False

        ' Anchor points information, so that we can scroll back and forth over the chart.
        Protected actionOnMouseDrag As PTChartFX.MouseDragDrawings = PTChartFX.MouseDragDrawings.Draging
        ''' <summary>
        ''' NegativeInfinity and Integer.MinValue mark that no mouse-down or mouse-up position has
        ''' been recorded yet.
        ''' </summary>
        Protected yValueOnMousDown As Double = Double.NegativeInfinity
        Protected yValueOnMousUp As Double = Double.NegativeInfinity
        Protected xPointOnMouseDown As Integer = Integer.MinValue
        Protected xPointOnMouseUp As Integer = Integer.MinValue

#End Region

        ' Data

#Region " Class Member Declarations "

        Protected mNoHistoryData As Boolean = True
        Protected readyForRealTimeUpdates As Boolean = False
        Protected symbolChanged As Boolean = True

#End Region

        ' Loading our form

#Region " Class Member Declarations "

        ' Stores whether the form is currently still loading
        Protected mLoading As Boolean = True
        Protected currentPriceAvailable As Boolean = False

        ' Stores whether the open positions and pending orders are currently being displayed
        Protected mOpenPositionsPendingOrdersVisible As Boolean = False

        Private mLoadingDataLocalizedText As String = "Loading Data..."
        Private mNoDataLocalizedText As String = "No Data"
        ''' <summary>
        ''' The chart starts in the loading state, paired with mLoadingDataLocalizedText.
        ''' </summary>
        Private mChartDataStatus As ChartDataStatus = ChartDataStatus.LoadingData

#End Region

    End Class

End Namespace
