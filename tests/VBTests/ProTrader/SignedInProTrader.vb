Imports System.Reflection
Imports System.Windows.Forms
Imports BridgeTraderInterfaces
Imports Models.Application
Imports ProTrader.Base
Imports ProTrader.Forms
Imports ProTrader.workspace
Imports Xunit
Imports AppMain = ProTrader.Main.Main

''' <summary>
''' The program as Main.Main and PTApplication.Login leave it signed in to the server stand-in. Mono can't run
''' PTApplication's constructor (WPF list items, WebView2), PTWorkspace's (it pushes the styles into WPF views) nor what
''' loads Models.PTListItem (a WPF TextAlignment field), so those steps go through their calls: the application is left
''' unconstructed and given the field initialisers and constructor values the windows read, the signed-in CBridgeTrader
''' CreateBridgeTraderObject makes with the subscriptions the tests need, and Login's steps; Main's configuration (the
''' installed files beside ProTrader.exe), strings and culture as SetLanguage sets them but the expiry lists and the WPF
''' command texts; the workspace unconstructed with a blank content. There is no main window (MainWindow.Open shows one).
''' </summary>
Public Class SignedInProTrader
    Implements IDisposable

    Public ReadOnly Server As New ServerStandIn
    Public ReadOnly App As PTApplication

    Public Sub New()
        Me.New("customer", "customer1")
    End Sub

    Protected Sub New(user As String, password As String)
        Try
            ApplicationModel.CreateLogger("ProTraderTests")
            AppMain.config = New ProTrader.config.PTConfiguration With {.installedFilesFolder = IO.Path.GetDirectoryName(GetType(PTApplication).Assembly.Location) & IO.Path.DirectorySeparatorChar,
                .userFolder = IO.Path.Combine(IO.Path.GetTempPath(), "ptmain-" & Guid.NewGuid().ToString("N")) & IO.Path.DirectorySeparatorChar}
            ' The application: its field initialisers and constructor, CreateBridgeTraderObject's subscriptions the tests need.
            App = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(PTApplication)), PTApplication)
            AppMain.ptApplication = App
            ' A program starts with PricesDataProvider's caches empty.
            For Each cache As FieldInfo In GetType(ProTrader.PricesDataProvider).GetFields(BindingFlags.Static Or BindingFlags.NonPublic).Where(Function(f) GetType(IDictionary).IsAssignableFrom(f.FieldType))
                CType(cache.GetValue(Nothing), IDictionary).Clear()
            Next
            SetField("m_hashSubscribeTimes", New Hashtable)
            SetField("m_hashSymbolsToRaise", New Hashtable)
            SetField("m_hashExpiries", New Dictionary(Of String, List(Of Models.PTListItem(Of ExpiryDisplay))))
            SetField("m_show_tools", New Dictionary(Of PTFormFXTools.FXToolTypes, Boolean))
            App.priceAlertMger = New PTPriceAlertManager(App)
            App.transactionListing = New PTTransactionListing(App)
            SetField("m_dtCOD", New DateTime(2001, 8, 29, 16, 10, 0))
            Dim bt As IBridgeTrader = New CBridgeTrader(New FxBPrices.CFXCalendar(False, IO.Path.GetTempPath()))
            SetField("m_objBridgeTrader", bt)
            AddHandler bt.RemotingClient.DealCreated, AddressOf App.transactionListing.DealCreated
            AddHandler bt.RemotingClient.LPConfigurationEvent, CType([Delegate].CreateDelegate(GetType(LPConfigurationEventHandler), App, "OnLPConfigurationEvent"), LPConfigurationEventHandler)
            AddHandler bt.RemotingClient.ConfigurationEvent, CType([Delegate].CreateDelegate(GetType(ConfigurationEventHandler), App, "OnConfigurationEvent"), ConfigurationEventHandler)
            App.reportsInfo = New PTReports(App)
            AppMain.workspace = MainWindow.BlankWorkspace()
            AppMain.mainForm = Nothing
            ApplicationModel.CreateMsgBox(False)
            ' SetLanguage.
            AppMain.currentCulture = New Globalization.CultureInfo(AppMain.config.parameters.language, False)
            AppMain.Strings = New CybeBex.Strings.PTStrings(AppMain.config.parameters.language)
            ApplicationModel.ResourceStrings = AppMain.Strings
            Models.MainReferences.Strings = AppMain.Strings
            ' Login.
            GetType(PTApplication).GetProperty("m_BTRemotingClient", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(App, bt.RemotingClient)
            bt.Login(Server.SiteUrl, user, password)
            ApplicationModel.BridgeTraderInstance = bt
            SetField("m_strSessionID", bt.SessionID)
            SetField("m_strAppURL", bt.SiteURL)
            PTUser.currentUser.SetFrom(bt, False)
            ApplicationModel.DisposePricesRemote()
            ApplicationModel.SetPricesRemote(bt.ConfigureFxBRemote())
            App.transactionListing.StartDealFlow()
            ApplicationModel.InitializeSymbols()
            App.SetApplicationConfigs()
            ' No one answers a modal box here: with an exit mode set, PTMsgBox logs errors (the trader chat's failed login
            ' when a main window opens: no chat server runs) instead of showing them.
            ApplicationModel.ExitMode = ApplicationModel.ApplicationExitModes.ApplicationExit
        Catch
            Server.Dispose()
            Throw
        End Try
    End Sub

    Public Sub SetField(name As String, value As Object)
        GetType(PTApplication).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(App, value)
    End Sub

    ''' <summary>The application's price updates, wired as Login's InitializePricesRemote and BeginPriceUpdate do; the symbols subscribed as the price thread subscribes them.</summary>
    Public Sub StartPrices(ParamArray symbols As String())
        Array.ForEach(symbols, AddressOf ApplicationModel.FxbRemoteCurrent.Subscribe)
        SetField("mProcessing", True)
        AddHandler ApplicationModel.FxbRemoteCurrent.ReceivedUpdate, AddressOf App.OnReceivedUpdate
    End Sub

    Public Sub StopPrices()
        RemoveHandler ApplicationModel.FxbRemoteCurrent.ReceivedUpdate, AddressOf App.OnReceivedUpdate
        SetField("mProcessing", False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            App.bridgeTrader.Logout()
        Finally
            Server.Dispose()
        End Try
    End Sub
End Class

<CollectionDefinition("ProTrader signed in")>
Public Class SignedInProTraderCollection
    Implements ICollectionFixture(Of SignedInProTrader)
End Class

''' <summary>The same, signed in as the stand-in's dealer (person 2001, type 8), who sees every account.</summary>
Public Class SignedInDealer
    Inherits SignedInProTrader

    Public Sub New()
        MyBase.New("dealer", "dealer1")
    End Sub
End Class

<CollectionDefinition("ProTrader dealer signed in")>
Public Class SignedInDealerCollection
    Implements ICollectionFixture(Of SignedInDealer)
End Class

''' <summary>The steps the tests share: the main window, the blank workspace, pumping, orders and account reloads.</summary>
Friend Module MainWindow
    ''' <summary>PTFormMain opened as Main.Main opens it after login (a MonoMainForm), over a blank workspace.</summary>
    Friend Function Open() As PTFormMain
        AppMain.workspace = BlankWorkspace()
        AppMain.mainForm = New MonoMainForm()
        AppMain.mainForm.Show()
        Application.DoEvents()
        Return AppMain.mainForm
    End Function

    ''' <summary>Closes the main window; Main is left as before it opened, the application's alert manager let go by the window.</summary>
    Friend Sub CloseMain()
        GetType(PTFormMain).GetProperty("mAlertManager", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(AppMain.mainForm, Nothing)
        AppMain.mainForm.Close()
        Application.DoEvents()
        AppMain.mainForm = Nothing
        AppMain.workspace = BlankWorkspace()
    End Sub

    ''' <summary>The workspace Main.Main makes, unconstructed and given an empty content with each style section reset.</summary>
    Friend Function BlankWorkspace() As PTWorkspace
        Dim ws As PTWorkspace = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(PTWorkspace)), PTWorkspace)
        Dim content As New PTWorkspace.PersistentWorkspace With {.version = 2, .revision = 1, .mainGroup = New PTWorkspaceWindowGroup,
            .styles = New PTWorkspaceStyles, .preferencesForm = New PTWorkspaceWindow,
            .priceAlert = New PTWorkspacePriceAlerts, .workspaceDockLayout = New PTWorkspaceDockLayout}
        For Each section As FieldInfo In GetType(PTWorkspaceStyles).GetFields().Where(Function(f) GetType(IPTStyle).IsAssignableFrom(f.FieldType))
            If section.GetValue(content.styles) Is Nothing Then section.SetValue(content.styles, Activator.CreateInstance(section.FieldType))
            CType(section.GetValue(content.styles), IPTStyle).Reset()
        Next
        Workspace(ws) = content
        Return ws
    End Function

    Friend Property Workspace(ws As PTWorkspace) As PTWorkspace.PersistentWorkspace
        Get
            Return CType(GetType(PTWorkspace).GetField("mPersistentWorkSpace", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(ws), PTWorkspace.PersistentWorkspace)
        End Get
        Set(value As PTWorkspace.PersistentWorkspace)
            GetType(PTWorkspace).GetField("mPersistentWorkSpace", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(ws, value)
        End Set
    End Property

    ''' <summary>Clicks the main window's toolstrip item with that string key.</summary>
    Friend Sub Click(form As PTFormMain, key As String)
        Dim strips As ToolStrip() = {form.FileToolStrip, form.QuotesToolStrip, form.SettingsToolStrip, form.HistoryToolStrip, form.ToolsToolStrip}
        strips.SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)()).First(Function(i) Equals(i.Tag, key)).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>A member a window keeps to itself (a property or field), read by reflection.</summary>
    Friend Function Member(owner As Object, name As String) As Object
        Const members As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim t As Type = owner.GetType()
        Dim p As PropertyInfo = t.GetProperty(name, members)
        Return If(p IsNot Nothing, p.GetValue(owner), t.GetField(name, members).GetValue(owner))
    End Function

    ''' <summary>Calls a window's private method (a shared one when the target is its type).</summary>
    Friend Function Run(target As Object, name As String, ParamArray args As Object()) As Object
        Dim type As Type = If(TryCast(target, Type), target.GetType())
        Return type.GetMethod(name, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic).Invoke(If(TypeOf target Is Type, Nothing, target), args)
    End Function

    ''' <summary>Pumps the UI thread until the condition holds (or the time is up).</summary>
    Friend Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        Dim deadline As Date = Date.UtcNow.AddSeconds(seconds)
        Do Until condition() OrElse Date.UtcNow > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return condition()
    End Function

    ''' <summary>The date, a weekend moved to Monday.</summary>
    Friend Function Weekday(d As Date) As Date
        Do While d.DayOfWeek = DayOfWeek.Saturday OrElse d.DayOfWeek = DayOfWeek.Sunday
            d = d.AddDays(1)
        Loop
        Return d
    End Function

    ''' <summary>Runs one of PTOrder's calls as the order windows make it and returns the status it raises, which names no error.</summary>
    Friend Function Placed(app As PTApplication, send As Action(Of PTOrder)) As PTOrder.BTLPlaceOrderStatusEventArgs
        Dim status As PTOrder.BTLPlaceOrderStatusEventArgs = Nothing
        Using order As New PTOrder(app)
            AddHandler order.BTLPlaceOrderStatus, Sub(s, e) status = e
            send(order)
            Assert.True(WaitFor(Function() status IsNot Nothing), "no order status")
        End Using
        Assert.True(String.IsNullOrEmpty(status.ExceptionMessage), status.ExceptionMessage)
        Return status
    End Function

    ''' <summary>
    ''' A market buy of EURUSD lots for the account (spot, or an option at the strike expiring a month out), placed as the
    ''' spot ticket places it; its one result, a success. The order is passed to placing as it is sent.
    ''' </summary>
    Friend Function Buy(app As PTApplication, account As Long, lots As Long, Optional putOrCall As BridgeTraderOptionType = BridgeTraderOptionType.otSpot,
                        Optional strike As Double = 0, Optional placing As Action(Of PTOrder) = Nothing) As IOrderResult
        Dim status = Placed(app, Sub(o)
                                     placing?.Invoke(o)
                                     o.OpenOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.Market, BridgeTraderTimeInForce.Day, "EURUSD", 0, lots, account, strike, putOrCall,
                                                 Weekday(Date.Today.AddDays(30)), -1, New PTOrder.extraDataParams(PTOrder.orderMethods.spot_ticket),
                                                 FxBPricesInterfaces.HedgeType.NOT_USED, PTApplication.ASYNC_ORDER_PROCESSING)
                                 End Sub)
        Dim result As IOrderResult = Assert.Single(status.Orders.Cast(Of IOrder)).ExecutionResult
        Assert.True(result.Success, result.ExceptionMessage)
        Return result
    End Function

    ''' <summary>
    ''' The account reloaded as the account windows' Update button reloads it (a full reload), once that reload's
    ''' AccountUpdate came: it is given a reason of its own, as a reload the server's pushes queued may have read the
    ''' positions before the last order.
    ''' </summary>
    Friend Function Reloaded(app As PTApplication, accountNumber As String) As IBTAccount
        Dim account As IBTAccount = app.bridgeTrader.Accounts.GetAccount(accountNumber)
        Dim reason As String = Guid.NewGuid().ToString("N"), updated As Boolean = False
        Dim handler As AccountUpdateHandler = Sub(e) updated = updated OrElse e.ReloadReason = reason
        AddHandler account.AccountUpdate, handler
        Try
            GetType(CBTAccount).GetMethod("Reload", BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GetType(Boolean), GetType(String)}, Nothing).Invoke(account, {True, reason})
            Assert.True(WaitFor(Function() updated), "no account update")
        Finally
            RemoveHandler account.AccountUpdate, handler
        End Try
        Return account
    End Function

    ''' <summary>
    ''' The account's closed and cancelled positions, as PTFormClosedCancelledPositions reads them. A reload that a push queued
    ''' may clear the cached report between its download and its lookup (CBTAccount.ClosedCancelledPositions): that read fails,
    ''' and is made again, as the window reads again at the account's next update.
    ''' </summary>
    Friend Function ClosedPositions(account As IBTAccount, requestDate As Date, coverage As BridgeTraderReportCoverages) As IEnumerable(Of IBTPosition)
        Dim rows As ArrayList = Nothing
        Assert.True(WaitFor(Function()
                                Try
                                    rows = account.ClosedCancelledPositions(requestDate, coverage)
                                Catch ex As ArgumentNullException
                                End Try
                                Return rows IsNot Nothing
                            End Function), "no closed positions")
        Return rows.Cast(Of IBTPosition)()
    End Function

    ''' <summary>The account reloaded until it holds these open positions.</summary>
    Friend Function Holding(app As PTApplication, accountNumber As String, ParamArray txns As Long()) As IBTAccount
        Dim account As IBTAccount = Nothing
        Assert.True(WaitFor(Function()
                                account = Reloaded(app, accountNumber)
                                Return txns.All(Function(t) account.OpenPosition(t) IsNot Nothing)
                            End Function), "not all open: " & String.Join(", ", txns))
        Return account
    End Function
End Module

''' <summary>
''' PTFormMain whose load makes OnLoad's calls but the product list: Models.Products holds PTListItem, whose WPF
''' TextAlignment field Mono can't load, and a load that throws leaves the window disposed under Mono.
''' </summary>
Friend Class MonoMainForm
    Inherits PTFormMain

    Protected Overrides Sub OnLoad(e As EventArgs)
        Dim t As Type = GetType(PTFormMain), flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        t.GetProperty("mApplication", flags).SetValue(Me, AppMain.ptApplication)
        t.GetMethod("UpdateToolStrips", flags).Invoke(Me, Nothing)
        t.GetProperty("mAlertManager", flags).SetValue(Me, AppMain.ptApplication.priceAlertMger)
        AppMain.ptApplication.priceAlertMger.Update(AppMain.workspace.priceAlerts.items)
        Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(ProTrader.Utilities.PTPresentationAdapters.InstrumentAdapter).TypeHandle)
        normalWindowRect = Bounds
        AppMain.workspace.mainGroup.Show(ApplicationModel.GetBenchmarker())
        UpdateStyle()
        CType(t.GetProperty("DaysToExpiryTimer", flags).GetValue(Me), Timer).Start()
        t.GetMethod("StartStatusStrip", flags).Invoke(Me, Nothing)
    End Sub
End Class
