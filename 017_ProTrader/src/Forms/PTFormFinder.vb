' Hosts a WPF finder view inside a PTForm and gives its view model the cash and option
' instruments, sorted by name. When no subscriptions are pending at construction, the list is
' built at once. Otherwise it stays unset until the application's price initialization progress
' event reports an increment of 100. The progress handler is attached in the constructor and
' detached in FormClosed. The view is placed in the element host only when OnLoadCore runs, and
' UpdateLanguage rebuilds the list before the base class applies the language.
Imports System
Imports System.ComponentModel
Imports System.Collections.Generic

Imports System.Data
Imports System.Windows
Imports System.Windows.Forms
Imports ProTrader.Base
Imports Models
Imports PTPresentation.ViewModels
Imports PTPresentation.Views

Imports System.Linq
Imports EvtaTro.Tools.Common.UI.DevEx

Namespace Forms
Public Class PTFormFinder
    Inherits PTForm
    Private finderView As FinderView
    Private finderViewModel As FinderViewModel

    Private bSymbolsLoaded As Boolean = False


    Public Sub New()
        Me.New(False, False)
    End Sub
    Public Sub New(ByVal dockableWindow As Boolean)
        Me.New(False, dockableWindow)
    End Sub


    ''' <summary>
    ''' Copies both instrument lists while holding Instrument.SyncRoot, so neither list changes
    ''' halfway through the copy. The sort by Name happens after the lock is released. Each call
    ''' replaces Instruments with a new list, so repeated calls never duplicate entries.
    ''' </summary>
    Private Sub SetupData()
        Dim mInstruments As New List(Of Models.Instrument)
        SyncLock Models.Instrument.SyncRoot
            mInstruments.AddRange(Instrument.CashInstrumentList.ToArray)
            mInstruments.AddRange(Instrument.OptionInstrumentList.ToArray)
        End SyncLock

        finderViewModel.Instruments = mInstruments.OrderBy(Function(x) x.Name).ToList()
    End Sub


    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        Me.Visible = False
        InitializeComponent()

        Dim createdByTemplateLoad As Boolean = Not createdByWorkspaceLoad Or createdByTemplateLoad

        finderViewModel = New FinderViewModel()

        ' With nothing pending, the instrument lists are treated as ready now; otherwise loading
        ' waits for Application_OnPriceInitializationProgress.
        If Main.ptApplication.PendingSubscribeCount = 0 Then
            bSymbolsLoaded = True
            SetupData()
        End If

        finderViewModel.IsNotCashTrader = PTUser.currentUser.traderType <> BridgeTraderInterfaces.BridgeTraderTraderTypes.Cash

        ' Traders whose type is not Cash start with the Fx group selected; cash traders start with
        ' All.
        If finderViewModel.IsNotCashTrader Then
            finderViewModel.GroupFilter = Models.InstrumentGroup.Fx
        Else
            finderViewModel.GroupFilter = Models.InstrumentGroup.All
        End If

        finderView = New FinderView
        finderView.DataContext = finderViewModel

        ' The application holds this handler until FormClosed removes it, so the form stays
        ' referenced for as long as it is attached.
        AddHandler Main.ptApplication.OnPriceInitializationProgress, AddressOf Application_OnPriceInitializationProgress

    End Sub
    ''' <summary>
    ''' Only an increment of exactly 100 loads the list; all other progress reports are ignored.
    ''' </summary>
    Private Sub Application_OnPriceInitializationProgress(ByVal ptStrCaption As String, ByVal progressIncrement As Integer)
        If progressIncrement = 100 Then
            bSymbolsLoaded = True
            SetupData()
        End If
    End Sub

    ''' <summary>
    ''' The view becomes the host's child here rather than in the constructor.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        Me.ElementHost.Child = finderView
    End Sub

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.instrument.finder")
        End Get
    End Property

    Private Sub PTFormFinder_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not Me.finderView Is Nothing Then
        End If
    End Sub

    Private Sub PTFormFinder_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        RemoveHandler Main.ptApplication.OnPriceInitializationProgress, AddressOf Application_OnPriceInitializationProgress
    End Sub

    ''' <summary>
    ''' The instrument list is rebuilt before the base class handles the language change.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        Me.SetupData()
        MyBase.UpdateLanguage()
    End Sub
End Class
End Namespace
