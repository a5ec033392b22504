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
''' PTFormMain opened as Main.Main opens it after login, over a signed-in fixture. Mono can't run some steps before and in
''' it, so those go through their calls: PTApplication's field initialisers (its constructor is left out by the fixture);
''' Login's user and configuration steps; SetLanguage but the expiry lists; the workspace unconstructed with each style
''' section reset (its constructor and Reset push the styles into WPF); and the window's load (MonoMainForm).
''' </summary>
Friend Module MainWindow
    Private Sub Init(app As PTApplication, field As String, value As Object)
        Dim f As FieldInfo = GetType(PTApplication).GetField(field, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        If f.GetValue(app) Is Nothing Then f.SetValue(app, value)
    End Sub

    Friend Function Open(signedIn As SignedInProTrader) As PTFormMain
        Dim app As PTApplication = signedIn.App
        AppMain.config = New ProTrader.config.PTConfiguration With {.userFolder = IO.Path.Combine(IO.Path.GetTempPath(), "ptmain-" & Guid.NewGuid().ToString("N")) & IO.Path.DirectorySeparatorChar}
        Init(app, "m_hashSubscribeTimes", New Hashtable)
        Init(app, "m_hashSymbolsToRaise", New Hashtable)
        Init(app, "m_hashExpiries", New Dictionary(Of String, List(Of Models.PTListItem(Of ExpiryDisplay))))
        Init(app, "m_show_tools", New Dictionary(Of PTFormFXTools.FXToolTypes, Boolean))
        Init(app, "reportsInfo", New PTReports(app))
        Init(app, "priceAlertMger", New PTPriceAlertManager(app))
        Init(app, "transactionListing", New PTTransactionListing(app))
        AppMain.currentCulture = New Globalization.CultureInfo("en-US")
        AppMain.Strings = New CybeBex.Strings.PTStrings(AppMain.config.parameters.language)
        ApplicationModel.ResourceStrings = AppMain.Strings
        AppMain.workspace = BlankWorkspace()
        PTUser.currentUser.SetFrom(app.bridgeTrader, False)
        GetType(PTApplication).GetProperty("m_BTRemotingClient", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(app, app.bridgeTrader.RemotingClient)
        app.SetApplicationConfigs()
        ' No one answers a modal box here: with an exit mode set, PTMsgBox logs errors (the trader chat's failed login, no chat
        ' server runs) instead of showing them.
        ApplicationModel.ExitMode = ApplicationModel.ApplicationExitModes.ApplicationExit
        AppMain.mainForm = New MonoMainForm()
        AppMain.mainForm.Show()
        Application.DoEvents()
        Return AppMain.mainForm
    End Function

    Friend Function BlankWorkspace() As PTWorkspace
        Dim ws As PTWorkspace = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(PTWorkspace)), PTWorkspace)
        Dim content As New PTWorkspace.PersistentWorkspace With {.version = 2, .revision = 1, .mainGroup = New PTWorkspaceWindowGroup,
            .styles = New PTWorkspaceStyles, .preferencesForm = New PTWorkspaceWindow,
            .priceAlert = New PTWorkspacePriceAlerts, .workspaceDockLayout = New PTWorkspaceDockLayout}
        For Each section As FieldInfo In GetType(PTWorkspaceStyles).GetFields().Where(Function(f) GetType(IPTStyle).IsAssignableFrom(f.FieldType))
            section.SetValue(content.styles, Activator.CreateInstance(section.FieldType))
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
        Dim strips As ToolStrip() = {form.FileToolStrip, form.QuotesToolStrip, form.SettingsToolStrip, form.HistoryToolStrip}
        strips.SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)()).First(Function(i) Equals(i.Tag, key)).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Pumps the UI thread until the condition holds (or 30 s pass).</summary>
    Friend Function WaitFor(condition As Func(Of Boolean)) As Boolean
        Dim deadline As Date = Date.UtcNow.AddSeconds(30)
        Do Until condition() OrElse Date.UtcNow > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Return condition()
    End Function

    ''' <summary>The application's price updates, wired as Login's InitializePricesRemote and BeginPriceUpdate do; the symbol subscribed as the price thread subscribes it.</summary>
    Friend Sub StartPrices(signedIn As SignedInProTrader, symbol As String)
        ApplicationModel.FxbRemoteCurrent.Subscribe(symbol)
        signedIn.SetField("mProcessing", True)
        AddHandler ApplicationModel.FxbRemoteCurrent.ReceivedUpdate, AddressOf signedIn.App.OnReceivedUpdate
    End Sub

    Friend Sub StopPrices(signedIn As SignedInProTrader, form As PTFormMain)
        RemoveHandler ApplicationModel.FxbRemoteCurrent.ReceivedUpdate, AddressOf signedIn.App.OnReceivedUpdate
        form.Close()
        Application.DoEvents()
    End Sub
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
    End Sub
End Class

<Collection("ProTrader signed in")>
Public Class MainWindowTests
    Private ReadOnly mApp As SignedInProTrader

    Public Sub New(app As SignedInProTrader)
        mApp = app
    End Sub

    Private Shared Function Docked(tab As ProTrader.Controls.PTTabItem) As Telerik.WinControls.UI.Docking.DockWindow()
        Return CType(tab.ContentPanel.Controls(0), Telerik.WinControls.UI.Docking.RadDock).DockWindows.ToArray()
    End Function

    <Fact>
    Public Sub SecondTabAndClosedWindowAreSavedAndRestored()
        Dim form As PTFormMain = MainWindow.Open(mApp)
        Dim file As String = IO.Path.GetTempFileName()
        Try
            Click(form, "menu.historical.quotes.cash")
            Click(form, "menu.new.tab")
            Click(form, "menu.historical.quotes.cash")
            Click(form, "title.alerts")
            Click(form, "menu.window.close.active.window")
            Assert.Equal(2, form.MainTabStrip.Items.Count)
            Assert.Equal(2, AppMain.workspace.mainGroup.Items.Count)

            GetType(PTWorkspace).GetField("mFileName", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(AppMain.workspace, file)
            Click(form, "menu.file.save")
            ' Open's calls but the style push (Load and ApplyStyles reach WPF): the file read as Load reads it, then shown.
            Using fs As New IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.Read)
                Workspace(AppMain.workspace) = CType(New Xml.Serialization.XmlSerializer(GetType(PTWorkspace.PersistentWorkspace)).Deserialize(fs), PTWorkspace.PersistentWorkspace)
            End Using
            AppMain.workspace.mainGroup.Show(ApplicationModel.GetBenchmarker())
            Application.DoEvents()

            Dim tabs = form.MainTabStrip.Items.Cast(Of ProTrader.Controls.PTTabItem)().ToArray()
            Assert.Equal(2, tabs.Length)
            Assert.IsType(Of PTFormHistoricalCashQuote)(Assert.Single(Docked(tabs(0))).Controls(0))
            Assert.IsType(Of PTFormHistoricalCashQuote)(Assert.Single(Docked(tabs(1))).Controls(0))
        Finally
            form.Close()
            IO.File.Delete(file)
        End Try
    End Sub

    ''' <summary>
    ''' Load fills the instrument list before any window opens: a quote grid opened from the main window lists its products, and
    ''' each is priced as PTFormCashQuoteExp's refresh asks for a row's product. (PTFormCashQuoteExp itself can't be built under Mono:
    ''' its default rows read the company's PTListItem list; the historical quote grid shares the product column.)
    ''' </summary>
    <Fact>
    Public Sub QuoteGridsListTheProductsLoadFilledAndTheyArePriced()
        Dim form As PTFormMain = MainWindow.Open(mApp)
        Try
            Click(form, "menu.historical.quotes.cash")
            Dim grid As PTFormHistoricalCashQuote = CType(AppMain.workspace.mainGroup.Items.Cast(Of PTWorkspaceWindow)().Last().Form, PTFormHistoricalCashQuote)
            Dim view As Object = GetType(PTFormCashQuoteGrid).GetProperty("PTQuoteGridView", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(grid)
            Dim products As New List(Of String)
            For Each item As Object In view.Columns("col.cross.rate").ColumnEdit.Items
                products.Add(CStr(item))
            Next
            Dim expected As New List(Of String)
            For i As Integer = 1 To ApplicationModel.SymbolsCompany.Count
                expected.Add(ApplicationModel.SymbolsCompany.Item(i).SymbolLongName)
            Next
            Assert.NotEmpty(products)
            Assert.Equal(expected, products)
            For Each product As String In products
                Dim prices As FxBPricesInterfaces.IPrices = mApp.App.GetCurrentPrice(product).Prices
                Assert.Equal(product, prices.SymbolLongName)
                Assert.InRange(prices.PriceData(FxBPricesInterfaces.PriceValueTypes.Bid), 0.0000001, prices.PriceData(FxBPricesInterfaces.PriceValueTypes.Ask))
            Next
        Finally
            form.Close()
        End Try
    End Sub

    ''' <summary>A reached alert's notification answered with Reset: the alert fires again; Dismiss removes it.</summary>
    <Fact>
    Public Sub ResetAlertFiresAgain()
        Dim form As PTFormMain = MainWindow.Open(mApp)
        Try
            Dim prices As FxBPricesInterfaces.IPrices = mApp.App.GetCurrentPrice("EURUSD").Prices
            Dim ask As Double = prices.PriceData(FxBPricesInterfaces.PriceValueTypes.Ask), bid As Double = prices.PriceData(FxBPricesInterfaces.PriceValueTypes.Bid)
            ' Made while the price was a hundred pips lower; the market has since gone past the target. Added as PTFormAlerts adds it.
            Dim alert As New PTPriceAlert With {.productShortName = "EURUSD", .productLongName = "EUR/USD", .isCash = True, .isBuy = True,
                                                .price = ask - 0.005, .askWhenCreated = ask - 0.01, .bidWhenCreated = bid - 0.01}
            AppMain.workspace.priceAlerts.Add(alert)
            AppMain.ptApplication.priceAlertMger.Update(AppMain.workspace.priceAlerts.items)
            StartPrices(mApp, "EURUSD")
            Dim shown As Func(Of PTFormAlertNotification) = Function() Application.OpenForms.OfType(Of PTFormAlertNotification)().FirstOrDefault()
            Assert.True(WaitFor(Function() shown() IsNot Nothing), "no notification")
            Dim first As PTFormAlertNotification = shown()
            Assert.Same(alert, first.alert)
            first.ButtonReset.PerformClick()
            Assert.True(WaitFor(Function() shown() IsNot Nothing AndAlso shown() IsNot first), "the reset alert did not fire again")
            shown().ButtonDismiss.PerformClick()
            Application.DoEvents()
            Assert.Empty(AppMain.workspace.priceAlerts.items)
        Finally
            StopPrices(mApp, form)
        End Try
    End Sub
End Class

''' <summary>Sign-in refused and log-off (job 1), on a session of its own since log-off ends it.</summary>
Public Class SignInAndLogOffTests
    <Fact>
    Public Sub WrongPasswordReadsAsInvalidAndLogOffEndsTheSession()
        Dim signedIn As New SignedInProTrader
        Try
            ' PTFormLogin's worker calls PTApplication.Login, which calls the session's Login (PTApplication.Login holds a PTListItem,
            ' whose WPF field Mono can't load); PTFormLogin (WPF) shows error.invalid.user.name.password for "invalidsession".
            Dim refused As IBridgeTrader = New CBridgeTrader(New FxBPrices.CFXCalendar(False, IO.Path.GetTempPath()))
            Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() refused.Login(signedIn.Server.SiteUrl, "customer", "wrong"))
            Assert.Contains("invalidsession", ex.Message.ToLower())

            Dim person As String = signedIn.Server.SiteUrl & "/t6?person&ssid=" & signedIn.App.bridgeTrader.SessionID & "&p0=1001"
            Using web As New Net.WebClient
                Assert.DoesNotContain("ERROR", web.DownloadString(person))
                Dim form As PTFormMain = MainWindow.Open(signedIn)
                Click(form, "menu.file.logout")
                Assert.Equal(DialogResult.Retry, form.DialogResult)
                Assert.Equal(ApplicationModel.ApplicationExitModes.Restart, ApplicationModel.ExitMode)
                ' Main.Main's next step once the main window has closed.
                signedIn.App.Dispose()
                Assert.Equal("ERROR: session expired", web.DownloadString(person))
            End Using
        Finally
            ApplicationModel.ExitMode = ApplicationModel.ApplicationExitModes.None
            signedIn.Server.Dispose()
        End Try
    End Sub
End Class
