' A quote window that hosts a WPF PricesView inside an ElementHost and drives it through a
' PricesViewModel. The view model's instruments are the cash instruments plus the available option
' instruments, sorted by name. They are built in the constructor when no price subscriptions are
' pending; otherwise the build waits until the price-initialization progress event reports 100,
' which also replays workspace entries buffered by LoadCashControls. On load, a thread-pool worker
' seeds default quotes for the chosen QuoteTypes. Each added quote view model gets a QuoteAdapter
' that is unbound on removal or close, and SaveCashControls/LoadCashControls round-trip open
' quotes as PTXmlCashControl entries.
Option Explicit On

Imports System
Imports System.Windows.Controls
Imports PTPresentation
Imports PTPresentation.Views
Imports PTPresentation.ViewModels
Imports ProTrader.Base
Imports ProTrader.Config
Imports PTDefaultQuotes
Imports ProTrader.Main
Imports ProTrader.Utilities
Imports ProTrader.Utilities.PTPresentationAdapters
Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces

Namespace Forms
Partial Public Class PTFormCashQuoteNew
    Inherits PTFormPrices

    ''' <summary>
    ''' Has the same signature as Application_OnPriceInitializationProgress; that handler treats a
    ''' progressIncrement of exactly 100 as the point where symbols are ready.
    ''' </summary>
    Public Delegate Sub Application_OnPriceInitializationProgressDelegate(ByVal ptStrCaption As String, ByVal progressIncrement As Int32)

    ''' <summary>
    ''' Picks both the default quote list seeded in InitModel and the title; CreateNew has no case
    ''' in InitModel, so such a form starts empty unless workspace entries are loaded.
    ''' </summary>
    Private quoteType As QuoteTypes = QuoteTypes.CreateNew
    ''' <summary>
    ''' Scratch value read by the FindName predicate; InitModel and LoadCashControls each set it
    ''' immediately before every List.Find call.
    ''' </summary>
    Private symbolToFind As String

    Private pricesView As PricesView
    Private pricesViewModel As PricesViewModel
    ''' <summary>
    ''' One adapter per quote view model, added on the Added event, unbound and dropped on Removed,
    ''' and all unbound and cleared when the form closes.
    ''' </summary>
    Private adapters As IDictionary(Of QuoteViewModel, QuoteAdapter) = New Dictionary(Of QuoteViewModel, QuoteAdapter)
    ''' <summary>
    ''' Holds copied workspace entries while symbols are still loading, so the progress handler can
    ''' apply them once instruments exist.
    ''' </summary>
    Private listXmlCashControls As ArrayList
    ''' <summary>
    ''' Set once the instrument list is built; LoadCashControls uses it to choose between buffering
    ''' entries and applying them at once.
    ''' </summary>
    Private bSymbolsLoaded As Boolean = False

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The shorter constructors forward to the full one, defaulting to not workspace-loaded, not
    ''' dockable and QuoteTypes.CreateNew.
    ''' </summary>
    Public Sub New()
        Me.New(False, False, QuoteTypes.CreateNew)
    End Sub

    Public Sub New(ByVal dockableWindow As Boolean)
        Me.New(false, dockableWindow, QuoteTypes.CreateNew)
    End Sub

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        Me.New(LoadedByWorkspace, dockableWindow, QuoteTypes.CreateNew)
    End Sub

    ''' <summary>
    ''' Cash instruments are copied outside the lock, but option instruments are enumerated under
    ''' SyncRoot and only those with IsAvailable are kept. Example: cash B and A plus available
    ''' option C and unavailable option D give A, B, C.
    ''' </summary>
    Private Sub SetupData()
        Dim instruments As New List(Of Models.Instrument)
        instruments.AddRange(Models.Instrument.CashInstrumentList.ToArray())
        SyncLock Models.Instrument.SyncRoot
            For Each instrument As Models.Instrument In Models.Instrument.OptionInstrumentList
                If instrument.IsAvailable Then
                    instruments.Add(instrument)
                End If
            Next
        End SyncLock

        ' Assigns a new sorted list, replacing any previous one rather than appending to it.
        pricesViewModel.Instruments = (From instrument In instruments Order By instrument.Name).ToList
    End Sub

    ''' <summary>
    ''' Builds the view model and view, wires events, and fills instruments now only if prices are
    ''' already subscribed.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean, ByVal cashQuoteType As QuoteTypes)
        MyBase.New(LoadedByWorkspace, dockableWindow, False)

        Me.quoteType = cashQuoteType
        Me.Visible = False
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        pricesViewModel = New PricesViewModel
        ' A pending subscription count above zero leaves Instruments as Nothing; InitModel then
        ' adds no defaults, and Application_OnPriceInitializationProgress fills the list later.
        If (Main.Main.ptApplication.PendingSubscribeCount = 0) Then
            bSymbolsLoaded = True
            SetupData()
        End If


        pricesViewModel.LotSizer = New LotSizerAdapter
        ' True for every trader type except CASH, which drives the group filter on the next
        ' statement.
        pricesViewModel.IsNotCashTrader = (PTUser.currentUser.traderType <> BridgeTraderTraderTypes.CASH)

        'si2905-hide non-option products from equity user
        pricesViewModel.GroupFilter = If(pricesViewModel.IsNotCashTrader, Models.InstrumentGroup.Option, Models.InstrumentGroup.None)

        ' Toggling this later raises PropertyChanged, and PricesViewModel_PropertyChanged marks
        ' the workspace as changed.
        pricesViewModel.IsExpanderExpanded = True

        pricesView = New PricesView
        pricesView.OptionNoWarningLimit = 6
        pricesView.DataContext = pricesViewModel

        AddHandler pricesViewModel.QuoteViewModels_Changed, AddressOf QuoteViewModels_CollectionChanged
        AddHandler pricesViewModel.PropertyChanged, AddressOf PricesViewModel_PropertyChanged
        AddHandler pricesView.ShowChartContextMenuClick, AddressOf QuoteShowChartContextMenuClick
        AddHandler InstrumentAdapter.InstrumentListUpdate, AddressOf InstrumentListUpdated
        ' subscribe to observar price initialization events
        AddHandler Main.Main.ptApplication.OnPriceInitializationProgress, AddressOf Application_OnPriceInitializationProgress


    End Sub

    ''' <summary>
    ''' Only the expander state marks the workspace dirty; every other property change is ignored
    ''' here.
    ''' </summary>
    Private Sub PricesViewModel_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
        If (e.PropertyName = "IsExpanderExpanded") Then
            Main.Main.workspace.changed = True
        End If
    End Sub

    ''' <summary>
    ''' Passes straight through to the view model, so the form keeps no copy of the expander state.
    ''' </summary>
    Public Property IsExpanderExpanded As Boolean
        Get
            Return pricesViewModel.IsExpanderExpanded
        End Get
        Set(value As Boolean)
            pricesViewModel.IsExpanderExpanded = value
        End Set
    End Property

    ''' <summary>
    ''' The flag is set before LoadCashControls runs, so the call takes the apply branch instead of
    ''' re-buffering. If nothing was buffered, the field is Nothing and the apply branch's null
    ''' check skips it.
    ''' </summary>
    Private Sub Application_OnPriceInitializationProgress(ByVal ptStrCaption As String, ByVal progressIncrement As Int32)
        If progressIncrement = 100 Then
            bSymbolsLoaded = True
            SetupData()
            LoadCashControls(listXmlCashControls)

        End If
    End Sub

#End Region

    ''' <summary>
    ''' Maps each quote type to a resource string key; any value not listed yields Nothing.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultTitle As String
        Get
            Select Case quoteType
                Case PTDefaultQuotes.QuoteTypes.Spot
                    Return mStrings.GetValue("title.cash.quotes.spot")
                Case PTDefaultQuotes.QuoteTypes.CFD
                    Return mStrings.GetValue("title.cash.quotes.cfd")
                Case PTDefaultQuotes.QuoteTypes.Options
                    Return mStrings.GetValue("title.cash.quotes.options")
                Case PTDefaultQuotes.QuoteTypes.CreateNew
                    Return mStrings.GetValue("title.cash.quotes")
            End Select
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Attaches the WPF view first, then seeds default quotes off the UI thread.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        ElementHost.Child = pricesView
        Threading.ThreadPool.QueueUserWorkItem(New Threading.WaitCallback(AddressOf InitModel))
    End Sub

    ''' <summary>
    ''' For each default symbol, the instrument is found by ID and a quote with amount 1 is added;
    ''' symbols with no matching instrument are skipped silently.
    ''' </summary>
    Private Sub InitModel(state As Object)

        If (pricesViewModel.Instruments IsNot Nothing) Then
            Select Case (Me.quoteType)
                Case PTDefaultQuotes.QuoteTypes.Spot
                    For Each symbolName In PTDefaultQuotes.SpotQuoteList
                        symbolToFind = symbolName
                        Dim instrument As Models.Instrument = pricesViewModel.Instruments.ToList.Find(AddressOf FindName)
                        If (instrument IsNot Nothing) Then
                            Dim quoteRequest As Models.IQuoteRequest = Models.QuoteRequestFactory.ToBuilder(1).Build(instrument)
                            pricesViewModel.Add(pricesViewModel.CreateQuoteViewModelFor(quoteRequest))
                        End If
                    Next
                Case PTDefaultQuotes.QuoteTypes.CFD
                    For Each symbolName In PTDefaultQuotes.DCFDQuoteList
                        symbolToFind = symbolName
                        Dim instrument As Models.Instrument = pricesViewModel.Instruments.ToList.Find(AddressOf FindName)
                        If (instrument IsNot Nothing) Then
                            Dim quoteRequest As Models.IQuoteRequest = Models.QuoteRequestFactory.ToBuilder(1).Build(instrument)
                            pricesViewModel.Add(pricesViewModel.CreateQuoteViewModelFor(quoteRequest))
                        End If
                    Next
                Case PTDefaultQuotes.QuoteTypes.Options
                    For Each symbolName In PTDefaultQuotes.OptionsDictionary.Keys
                        symbolToFind = symbolName
                        Dim instrument As Models.Instrument = pricesViewModel.Instruments.ToList.Find(AddressOf FindName)
                        If (instrument IsNot Nothing) Then
                            ' i2203- to load the Option default panel/request the option on the front month only. ST.
                            Dim nearestMaturity As Models.Application.ExpiryDisplay = Main.Main.ptApplication.ExpiryList(instrument.ID)(0).valueObject
                            ' The option instrument takes the underlying together with the tenor,
                            ' short title and expiry date of the first expiry entry.
                            Dim optionI As Models.Instrument = Models.OptionBuilder.ToBuilder(nearestMaturity.Tenor, nearestMaturity.ShortTitle, nearestMaturity.ExpiryDate).Build(instrument)

                            Dim quoteRequest As Models.IQuoteRequest = Models.QuoteRequestFactory.ToBuilder(1).Build(optionI)
                            pricesViewModel.Add(pricesViewModel.CreateQuoteViewModelFor(quoteRequest))
                        End If
                    Next
            End Select
        End If

        ' Adapters were created by the Added events raised during the adds above; each one is
        ' given this form as its host.
        For i As Integer = 0 To adapters.Count - 1 Step 1
            If adapters.Values.ElementAt(i) IsNot Nothing Then
                adapters.Values.ElementAt(i).hostForm = Me
            End If
        Next
    End Sub
    Private Sub QuoteAdded(sender As Object, e As EventArgs)
    End Sub

    Private Sub QuoteRemoved(sender As Object, e As EventArgs)
    End Sub

#Region " PTFormCashQuote.vb "

    ''' <summary>
    ''' Detaching the progress handler keeps a closed form from rebuilding instruments or replaying
    ''' entries on later progress events.
    ''' </summary>
    Private Sub PTFormCashQuoteNew_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        For Each adapter As QuoteAdapter In adapters.Values
            adapter.Unbind()
        Next

        adapters.Clear()
        RemoveHandler Main.Main.ptApplication.OnPriceInitializationProgress, AddressOf Application_OnPriceInitializationProgress
    End Sub

    ''' <summary>
    ''' Before symbols load, each entry is copied into a new PTXmlCashControl through CopyTo and
    ''' buffered, so later changes to the caller's list do not affect it. After loading, the
    ''' caller's list is kept as is, the view model is cleared and the quotes are rebuilt.
    ''' </summary>
    Public Sub LoadCashControls(ByRef listXmlCashControlsTemp As ArrayList)
        ' This procedure will load a collection of CashControl objects into the cash form array.

        If Not (bSymbolsLoaded) Then
            listXmlCashControls = New ArrayList ' Create a new instance of the ptFormCashControl() array.
            For Each xmlCashControl As workspace.PTXmlCashControl In listXmlCashControlsTemp
                Dim xmlCashControlNew As New workspace.PTXmlCashControl
                Dim tempObject As Object = xmlCashControlNew
                xmlCashControl.CopyTo(tempObject)
                xmlCashControlNew = CType(tempObject, workspace.PTXmlCashControl)
                listXmlCashControls.Add(xmlCashControlNew)
            Next
        Else
            listXmlCashControls = listXmlCashControlsTemp
            ' If any of the three is Nothing, nothing is cleared and the existing quotes stay.
            If pricesViewModel IsNot Nothing AndAlso listXmlCashControls IsNot Nothing AndAlso pricesViewModel.Instruments IsNot Nothing Then
                pricesViewModel.Clear()
                For Each xmlCashControl As workspace.PTXmlCashControl In listXmlCashControls
                    symbolToFind = xmlCashControl.symbol
                    Dim instrument As Models.Instrument = pricesViewModel.Instruments.ToList.Find(AddressOf FindName)
                    If (instrument IsNot Nothing) Then
                        If (Models.InstrumentHelper.IsOption(xmlCashControl.instrumentType)) Then
                            Dim instrumentO As Models.Instrument

                            'si1907-first attempt to restore sublocked option, use saved expiry
                            If (xmlCashControl.tenorPeriod IsNot Nothing AndAlso xmlCashControl.tenorPeriod <> "") Then
                                Dim exp As Date = Main.Main.ptApplication.GetCurrentPrice(symbolToFind).SettingsModels(0).PricesSettings(xmlCashControl.tenorPeriod, Main.Main.ptApplication.bridgeTrader.ServerDateTime).ExpirationDate
                                instrumentO = Models.OptionBuilder.ToBuilder(xmlCashControl.tenorPeriod, xmlCashControl.tenorPeriod, exp).Build(instrument)

                            Else
                                Dim nearestMaturity As Models.Application.ExpiryDisplay = Main.Main.ptApplication.ExpiryList(instrument.ID)(0).valueObject
                                instrumentO = Models.OptionBuilder.ToBuilder(nearestMaturity.Tenor, nearestMaturity.ShortTitle, nearestMaturity.ExpiryDate).Build(instrument)
                            End If
                            ' Uses the saved amount, unlike InitModel, which always requests 1.
                            Dim quoteRequest As Models.IQuoteRequest = Models.QuoteRequestFactory.ToBuilder(xmlCashControl.amount).Build(instrumentO)
                            pricesViewModel.Add(pricesViewModel.CreateQuoteViewModelFor(quoteRequest))
                        Else
                            Dim quoteRequest As Models.IQuoteRequest = Models.QuoteRequestFactory.ToBuilder(xmlCashControl.amount).Build(instrument)
                            pricesViewModel.Add(pricesViewModel.CreateQuoteViewModelFor(quoteRequest))
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The parameter shadows the field of the same name, so only the caller's list is changed. It
    ''' is cleared first and ends up empty when there is no view model or quote collection;
    ''' otherwise it gets one entry per quote, in view-model order.
    ''' </summary>
    Public Sub SaveCashControls(ByRef listXmlCashControls As ArrayList)
        ' This procedure will save a collection of the open cash quotes
        listXmlCashControls.Clear()
        If pricesViewModel IsNot Nothing AndAlso pricesViewModel.QuoteViewModels IsNot Nothing Then
            For Each quoteViewModel As QuoteViewModel In pricesViewModel.QuoteViewModels
                Dim xmlCashControl As New workspace.PTXmlCashControl
                xmlCashControl.SetFrom(quoteViewModel.QuoteRequest)
                listXmlCashControls.Add(xmlCashControl)
            Next
        End If
    End Sub


    Private Sub DeleteToolStripMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenu.Click
        Dim view As PricesView = pricesView
    End Sub

    Private Sub AddAlertToolStripMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddAlertToolStripMenu.Click
        Dim view As PricesView = pricesView
    End Sub

#End Region

    ''' <summary>
    ''' Cancelling stops the WinForms context menu from ever showing.
    ''' </summary>
    Private Sub CashQuoteContextMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CashQuoteContextMenu.Opening
        e.Cancel = True
        Dim view As PricesView = pricesView
    End Sub

    Private Sub PTFormCashQuoteNew_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp

    End Sub

    ''' <summary>
    ''' Adds and removals mark the workspace changed; plain updates do not. On Added, an adapter is
    ''' created even for a key that already exists, but it is stored only when the key is absent.
    ''' </summary>
    Private Sub QuoteViewModels_CollectionChanged(ByVal sender As Object, ByVal e As PTPresentation.ViewModels.PriceViewModelArgs)
        If (e.Action <> PTPresentation.ViewModels.PriceViewModelArgs.EventAction.Updated) Then
            NotifyWorkspaceChanged()
        End If

        If e.Action = PTPresentation.ViewModels.PriceViewModelArgs.EventAction.Added Then
            Dim quoteViewModel As QuoteViewModel = e.QuoteViewModel
            Dim adapter As QuoteAdapter = QuoteAdapter.NewInstance(quoteViewModel, Me)
            If (adapters.ContainsKey(e.QuoteViewModel) = False) Then
                adapters.Add(e.QuoteViewModel, adapter)
            End If
        ElseIf e.Action = PTPresentation.ViewModels.PriceViewModelArgs.EventAction.Removed Then
            Dim adapter As QuoteAdapter = adapters.Item(e.QuoteViewModel)
            If adapter IsNot Nothing Then
                adapter.Unbind()
                adapters.Remove(e.QuoteViewModel)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Opens a chart from the symbol and bar width; the option expiration argument is not passed
    ''' on.
    ''' </summary>
    Private Sub QuoteShowChartContextMenuClick(barWidth As Models.PriceBarDurationCommandIDs, symbol As String, optionExpiration As String)
        PTChartManager.LaunchChart(symbol, barWidth)
    End Sub

    ''' <summary>
    ''' Rebuilds and re-sorts the instrument list before the base class refreshes its language.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        Me.SetupData() 'sws
        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Same build as SetupData, except the cash list is also copied under SyncRoot.
    ''' </summary>
    Private Sub InstrumentListUpdated(ByVal sender As Object, ByVal e As EventArgs)
        Dim instruments As New List(Of Models.Instrument)
        SyncLock Models.Instrument.SyncRoot
            instruments.AddRange(Models.Instrument.CashInstrumentList.ToArray())
            For Each instrument As Models.Instrument In Models.Instrument.OptionInstrumentList
                If instrument.IsAvailable Then
                    instruments.Add(instrument)
                End If
            Next
        End SyncLock

        pricesViewModel.Instruments = (From instrument In instruments Order By instrument.Name).ToList
    End Sub

    Private Sub UpdateInstrumentList() 'sws
    End Sub

    ''' <summary>
    ''' Returns False for every symbol, and the OnFormUpdatePriceCore override below is empty, so
    ''' neither base-class price hook does anything on this form.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(Symbol As FxBPricesInterfaces.ISymbol) As Boolean
        Return False
    End Function

    Protected Overrides Sub OnFormUpdatePriceCore(companyPrice As ICompanyPrices)

    End Sub

    ''' <summary>
    ''' Compares the instrument ID with symbolToFind ordinally, ignoring case, so "abc" matches ID
    ''' "ABC". List.Find returns the first matching instrument.
    ''' </summary>
    Private Function FindName(instrument As Models.Instrument) As Boolean
        If instrument.ID.Equals(symbolToFind, StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If
        Return False
    End Function

End Class
End Namespace
