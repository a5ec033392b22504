Imports System.Reflection
Imports System.Windows.Forms
Imports BridgeTraderInterfaces
Imports Models.Application
Imports ProTrader.Base
Imports ProTrader.Forms
Imports ProTrader.workspace
Imports Xunit
Imports AppMain = ProTrader.Main.Main

''' <summary>PTFormMain opened as Main.Main opens it after login (MainWindow.Open), over the signed-in fixture.</summary>
<Collection("ProTrader signed in")>
Public Class MainWindowTests
    Private ReadOnly mApp As SignedInProTrader

    Public Sub New(app As SignedInProTrader)
        mApp = app
    End Sub

    Private Shared Function Docked(tab As ProTrader.Controls.PTTabItem) As Telerik.WinControls.UI.Docking.DockWindow()
        Return CType(tab.ContentPanel.Controls(0), Telerik.WinControls.UI.Docking.RadDock).DockWindows.ToArray()
    End Function

    ''' <summary>Also the main window's bounds and a hidden toolstrip, saved with the workspace and restored when it is shown.</summary>
    <Fact>
    Public Sub SecondTabAndClosedWindowAreSavedAndRestored()
        Dim form As PTFormMain = Open()
        Dim file As String = IO.Path.GetTempFileName()
        Try
            Click(form, "menu.historical.quotes.cash")
            Click(form, "menu.new.tab")
            Click(form, "menu.historical.quotes.cash")
            Click(form, "title.alerts")
            Click(form, "menu.window.close.active.window")
            Assert.Equal(2, form.MainTabStrip.Items.Count)
            Assert.Equal(2, AppMain.workspace.mainGroup.Items.Count)

            form.Bounds = New Drawing.Rectangle(40, 30, 900, 640)
            form.SettingsToolStrip.Visible = False
            GetType(PTWorkspace).GetField("mFileName", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(AppMain.workspace, file)
            Click(form, "menu.file.save")
            form.Bounds = New Drawing.Rectangle(0, 0, 1000, 700)
            form.SettingsToolStrip.Visible = True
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
            Assert.Equal(New Drawing.Rectangle(40, 30, 900, 640), form.Bounds)
            Assert.False(form.SettingsToolStrip.Visible)
            Assert.True(form.QuotesToolStrip.Visible)
        Finally
            CloseMain()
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
        Dim form As PTFormMain = Open()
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
            ' A live row's bid (PricesDataProvider's spot price of its product's prices, asked by long name as the refresh asks) follows
            ' the price updates, which name the short name.
            ApplicationModel.FxbRemoteCurrent.Subscribe("EURUSD")
            Dim bid As Func(Of String, Double) = Function(name) ProTrader.PricesDataProvider.GetUpdatedSpotPrice(mApp.App.GetCurrentPrice(name)).Bid
            Dim first As Double = bid("EUR/USD")
            Assert.True(WaitFor(Function() bid("EUR/USD") <> first AndAlso bid("EUR/USD") = bid("EURUSD")), "EUR/USD's bid stayed " & first & ", EURUSD's is " & bid("EURUSD"))
        Finally
            CloseMain()
        End Try
    End Sub

    ''' <summary>
    ''' The status bar's server time follows OnServerTime, raised off the UI thread as the price thread raises it each second
    ''' with the prices service's time (the price thread itself subscribes PTListItem symbols, which Mono can't load).
    ''' </summary>
    <Fact>
    Public Sub ServerTimeIndicatorFollowsOnServerTime()
        Dim form As PTFormMain = Open()
        Try
            Dim raise = CType(GetType(PTApplication).GetField("OnServerTimeEvent", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(mApp.App), PTApplication.OnServerTimeEventHandler)
            Dim serverTime As Date = mApp.App.GetServerTime()
            For Each tick As Date In {serverTime, serverTime.AddSeconds(1)}
                Threading.Tasks.Task.Run(Sub() raise(tick)).Wait()
                Dim shown As String = tick.ToString("G", AppMain.currentCulture)
                Assert.True(WaitFor(Function() form.ServerTimeLabel.Text = shown), form.ServerTimeLabel.Text & " is not " & shown)
            Next
        Finally
            CloseMain()
        End Try
    End Sub

    ''' <summary>A server that sends the reply's head and then stalls in its body: the request gives up at its timeout with an empty reply.</summary>
    <Fact>
    Public Sub UrlRequestToAServerStallingInTheBodyEndsAtItsTimeout()
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Try
            listener.AcceptTcpClientAsync().ContinueWith(Sub(accepted)
                                                             Dim head As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: 100" & vbCrLf & vbCrLf & "<a>")
                                                             accepted.Result.GetStream().Write(head, 0, head.Length)
                                                         End Sub)
            Dim url As String = "http://127.0.0.1:" & CType(listener.LocalEndpoint, Net.IPEndPoint).Port & "/servlets/ProTraderUpdateRoute?sessID=1"
            Dim reply = Threading.Tasks.Task.Run(Function() New PTInternet().GetURLAsString(url, 1, True))
            Assert.True(reply.Wait(10000), "still waiting after 10 s")
            Assert.Equal("", reply.Result)
        Finally
            listener.Stop()
        End Try
    End Sub

    ''' <summary>A reached alert's notification answered with Reset: the alert fires again; Dismiss removes it.</summary>
    <Fact>
    Public Sub ResetAlertFiresAgain()
        Open()
        Try
            Dim prices As FxBPricesInterfaces.IPrices = mApp.App.GetCurrentPrice("EURUSD").Prices
            Dim ask As Double = prices.PriceData(FxBPricesInterfaces.PriceValueTypes.Ask), bid As Double = prices.PriceData(FxBPricesInterfaces.PriceValueTypes.Bid)
            ' Made while the price was a hundred pips lower; the market has since gone past the target. Added as PTFormAlerts adds it.
            Dim alert As New PTPriceAlert With {.productShortName = "EURUSD", .productLongName = "EUR/USD", .isCash = True, .isBuy = True,
                                                .price = ask - 0.005, .askWhenCreated = ask - 0.01, .bidWhenCreated = bid - 0.01}
            AppMain.workspace.priceAlerts.Add(alert)
            AppMain.ptApplication.priceAlertMger.Update(AppMain.workspace.priceAlerts.items)
            mApp.StartPrices("EURUSD")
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
            mApp.StopPrices()
            CloseMain()
        End Try
    End Sub

    ''' <summary>The status strip's activity indicator: its animation thread's frames are shown on the thread that owns the control.</summary>
    <Fact>
    Public Sub TheActivityIndicatorShowsItsFramesOnItsOwnThread()
        Using control As New FrameWatch(), images As New ImageList()
            images.Images.Add(New Drawing.Bitmap(1, 1))
            control.SetImages(images)
            Assert.NotEqual(IntPtr.Zero, control.Handle)
            control.StartAnimation()
            Dim until As Date = Date.Now.AddSeconds(10)
            While control.FrameThreads.IsEmpty AndAlso Date.Now < until
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            End While
            control.StopAnimation()
            Assert.Equal({Threading.Thread.CurrentThread.ManagedThreadId}, control.FrameThreads.Distinct())
        End Using
    End Sub

    ''' <summary>A started activity indicator disposed without StopAnimation: its animation thread, a foreground thread, ends with it.</summary>
    <Fact>
    Public Sub TheActivityIndicatorsThreadEndsWhenItIsDisposed()
        Dim control As New ProTrader.Controls.PTActivityControl()
        Using images As New ImageList()
            images.Images.Add(New Drawing.Bitmap(1, 1))
            control.SetImages(images)
            Assert.NotEqual(IntPtr.Zero, control.Handle)
            control.StartAnimation()
            Dim thread = CType(GetType(ProTrader.Controls.PTActivityControl).GetField("mThread", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(control), Threading.Thread)
            control.Dispose()
            Dim ended As Boolean = thread.Join(2000)
            ' Ends a thread left running, which would keep the test run from exiting.
            If Not ended Then thread.Abort()
            Assert.True(ended, "the animation thread still runs after the control was disposed")
        End Using
    End Sub

    Private Class FrameWatch
        Inherits ProTrader.Controls.PTActivityControl
        Public ReadOnly FrameThreads As New Concurrent.ConcurrentQueue(Of Integer)

        Protected Overrides Sub OnBackgroundImageChanged(e As EventArgs)
            FrameThreads.Enqueue(Threading.Thread.CurrentThread.ManagedThreadId)
            MyBase.OnBackgroundImageChanged(e)
        End Sub
    End Class
End Class

''' <summary>Sign-in refused and log-off, on a session of its own since log-off ends it.</summary>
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
                Dim form As PTFormMain = Open()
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
